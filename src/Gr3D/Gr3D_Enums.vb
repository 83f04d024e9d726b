Namespace Gr3D
    ''' <summary>
    ''' The kind of entity a mesh is built from. Every triangle spelling gives the same value, so
    ''' each mesher builds triangles for them all; Wireframe builds quads or nothing.
    ''' </summary>
    Public Enum eMeshEnitityTypes
        Triangles = 0
        GMTRIANGLE = 0
        GMTRIANGLEMT = 0
        Surface = 0
        Wireframe = 1
    End Enum
    Public Enum eAxisDirections
        Undefined = 0
        X = 1
        Y = 2
        Z = 3
        X_Neg = 4
    End Enum
    Public Enum eGeomEntityTypes
        Point = 1
        Line = 2
        Path = 3
        Area = 4
        DimLine = 5
        Triangle = 6
        TriangleMesh = 7
        Model = 8
        Text = 9
    End Enum
    ''' <summary>
    ''' An axis names the plane normal to it (X about the Y-Z plane, Y about X-Z, Z about X-Y), so
    ''' the global spellings of one plane share a value. Local planes, the _Neg planes and the
    ''' general Plane stay apart.
    ''' </summary>
    Public Enum eMirrorPlaneTypes
        XAxis = 1
        PlaneX = 1
        YZ = 1
        GlobalYZ = 1
        GlobalX_IE_YZ_Plane = 1
        YZ_ABOUTXAXIS = 1
        YAxis = 2
        PlaneY = 2
        XZ = 2
        GlobalXZ = 2
        GlobalY_IE_XZ_Plane = 2
        XZ_ABOUTYAXIS = 2
        ZAxis = 3
        PlaneZ = 3
        XY = 3
        GlobalXY = 3
        GlobalZ_IE_XY_Plane = 3
        XY_ABOUTZAXIS = 3
        PlaneX_Neg = 4
        PlaneY_Neg = 5
        PlaneZ_Neg = 6
        LocalX = 7
        LocalYZ = 7
        LocalY = 8
        LocalXZ = 8
        LocalZ = 9
        LocalXY = 9
        Plane = 10
    End Enum
    Public Enum MeshLevels
        VeryCoarse = 0
        Coarse = 1
        Fine = 2
        VeryFine = 3
        Finest = 4
    End Enum
    Public Enum eZENLELIXObjectTypes
        None = 0
    End Enum
    Public Enum eZENLELIXLineSectionTypes
        Rectangular = 0
    End Enum
    Public Enum eObjectDiscretizationTypes
        ParametricObjects = 0
    End Enum
    Public Enum eObjectRepresentationTypes
        SolidSurface = 0
    End Enum
    Public Enum DOFDirections
        DirR2 = 5
    End Enum
    Public Enum ModelViewTypes
        Rendered = 0
    End Enum
    Public Enum ResultDisplayTypes
        None = 0
    End Enum
    Public Enum ViewDisplayItemTypes
        None = 0
        ObjectType = 1
    End Enum
    Public Enum ViewSelectionOptions
        All = 0
    End Enum
End Namespace
