' Defines a base 3D model whose mesh is one sGMEntities collection, plus the matrix,
' mesh-preference, display-option and file-reader types used with it. GetGeometicMesh returns the
' stored mesh as is, and ComputeBounds3D measures it. The display, mouse, selection, tree and snap
' hooks either do nothing, return a fixed value, or return new empty collections, so a derived
' model supplies the real behaviour by overriding them. sMatrix wraps a SharpDX.Matrix and builds
' transforms by right-multiplying, so each step applies after those already held. Its shared
' builders return rotations, scalings, mirrors and frames that relate global Z to a given
' direction.
Option Compare Text
Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.CSICOmmon.Utils
Imports ZENLELIX.LorvoLix.Common.xApp
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Gr3D


    ''' <summary>
    ''' Graphic model that keeps its geometry in myGMEnts. The type converter orders its properties
    ''' through PropertyNameSorter, which supplies an empty SortOrder.
    ''' </summary>
    <cClassIDAttribute("60cf2ae5-4167-4524-a474-37d37e85937a")> _
    <TypeConverterAttribute(GetType(cGeometricModel.PropertyNameSorter))> _
    Public Class cGeometricModel
        Inherits cGraphicModel

        ''' <summary>
        ''' Protected, so mouse handlers in derived classes can read and update it. Starts at zero.
        ''' </summary>
        Protected myMouseClickCount As Integer = 0
        ''' <summary>
        ''' Last mouse position in model units. Each constructor resets it to zero before any
        ''' initialisation runs.
        ''' </summary>
        Protected myCurrentMouseX, myCurrentMouseY As Double
        ''' <summary>
        ''' Mesh read by GMEntities, GetGeometicMesh and ComputeBounds3D. Only InitializeMeFrom and
        ''' the GMEntities setter assign it here.
        ''' </summary>
        Protected myGMEnts As sGMEntities
        Public Sub New()
            Me.New(True)
        End Sub
        ''' <summary>
        ''' Calls the base with False and runs Initialize only when DoInitialize is True. With
        ''' False, the mesh stays unassigned until InitializeMeFrom or the GMEntities setter sets
        ''' it.
        ''' </summary>
        Public Sub New(ByVal DoInitialize As Boolean)
            MyBase.New(False)
            myCurrentMouseX = 0
            myCurrentMouseY = 0
            If DoInitialize Then Me.Initialize()
        End Sub
        ''' <summary>
        ''' Builds from another model through InitializeMeFrom rather than Initialize, so the mesh
        ''' follows that method's rule and is not taken from value.
        ''' </summary>
        Public Sub New(ByVal value As cGeometricModel)
            MyBase.New(False)
            myCurrentMouseX = 0
            myCurrentMouseY = 0
            InitializeMeFrom(value)
        End Sub
        ''' <summary>
        ''' After the base copy, this gives the model a new empty mesh unless value is a cColumn; a
        ''' Nothing value also gets an empty mesh. For a cColumn the field is left as it was. The
        ''' source's mesh entities are never copied by this method.
        ''' </summary>
        Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
            MyBase.InitializeMeFrom(value)
            Dim tDoInit As Boolean = True
            If Not value Is Nothing Then
                Dim tCol As cColumn
                tCol = TryCast(value, cColumn)
                If Not tCol Is Nothing Then
                    tDoInit = False
                End If
            End If
            If tDoInit Then
                myGMEnts = New sGMEntities(0)
            End If
        End Sub
        ''' <summary>
        ''' Goes through the copy constructor, so the clone starts with an empty mesh unless the
        ''' source is a cColumn.
        ''' </summary>
        Public Overrides Function Clone() As cModelBase
            Return New cGeometricModel(Me)
        End Function
        ''' <summary>
        ''' Hidden from property grids. ShouldSerializeGMEntities returning False also keeps
        ''' designer serialization from persisting it.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
Public Property GMEntities() As sGMEntities
            Get
                Return myGMEnts
            End Get
            Set(ByVal value As sGMEntities)
                myGMEnts = value
            End Set
        End Property
        Private Function ShouldSerializeGMEntities() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Ignores the display settings and hands back the stored collection itself, not a copy
        ''' made here. An override can build the mesh from inDispSetting instead.
        ''' </summary>
        Public Overridable Function GetGeometicMesh(ByVal inDispSetting As cDisplaySettings) As sGMEntities
            Return myGMEnts
        End Function
        Public Sub SetDraftingPlane(ByVal inDx As Object)
        End Sub
        ''' <summary>
        ''' Returns True without drawing anything. Drawing happens only in an override.
        ''' </summary>
        Public Overridable Function UpdateDisplay3D(ByVal inDx As Object, ByVal inDispSetting As cDisplaySettings, Optional ByVal UseTrianglesForRendering As Boolean = False) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' These handlers have no Return statement, so each yields False, the Boolean default,
        ''' unless it is overridden.
        ''' </summary>
        Public Overridable Function HandleMouseEnter(ByVal Dx As Object, ByVal inPic As PictureBox, ByVal e As System.EventArgs) As Boolean
        End Function
        Public Overridable Function HandleMouseDown(ByVal inDx As Object, ByVal inPic As PictureBox, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        End Function
        Public Overridable Function HandleMouseMove(ByVal inDx As Object, ByVal inPic As PictureBox, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        End Function
        Public Overridable Function HandleMouseUp(ByVal inDx As Object, ByVal inPic As PictureBox, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        End Function

        Protected Sub AddAxisToView(ByVal inDx As Object, ByVal inDispSetting As cDisplaySettings)

        End Sub
        Public Overridable Sub SetSelected(ByVal inDx As Object, ByVal inNames As String(), ByVal inValue As Boolean, ByVal inDispSetting As cDisplaySettings)

        End Sub
        ''' <summary>
        ''' With no Return, this yields False.
        ''' </summary>
        Public Overridable Function SetHighlighted(ByVal inVal As Boolean) As Boolean

        End Function

        Public Overridable Sub UpdateTreeView(ByVal inNode As TreeNode, Optional ByVal inAddChildren As Boolean = True)

        End Sub
        ''' <summary>
        ''' Starts from sBounds3D(0.0) and lets the mesh widen it through UpdateBounds. If the
        ''' diagonal comes out above the threshold, a fixed box from 0 to 100 on every axis is
        ''' returned instead.
        ''' </summary>
        Public Overridable Function ComputeBounds3D() As sBounds3D
            Dim tBnds As New sBounds3D(0.0)
            myGMEnts.UpdateBounds(tBnds)
            If tBnds.DiagonalLength() > 1.7014117331926443E+38 Then
                tBnds = New sBounds3D(0, 0, 0, 100, 100, 100)
            Else

            End If
            Return tBnds
        End Function

        ''' <summary>
        ''' Each call returns a new, empty collection. The line variant below does the same.
        ''' </summary>
        Public Overridable Function GetPointsForSnap() As sGMEntities
            Dim tPts As New sGMEntities(0)
            Return tPts
        End Function
        Public Overridable Function GetLinesForSnap() As sGMEntities
            Dim tLins As New sGMEntities(0)
            Return tLins
        End Function
        Public Overridable Sub UpdateSnapEntities(ByVal inDx As Object)

        End Sub
        ''' <summary>
        ''' Sorter used by the class's TypeConverter attribute. It sets SortOrder to an empty array.
        ''' </summary>
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase

            Public Sub New()
                SortOrder = New String() {}
            End Sub

        End Class
        ''' <summary>
        ''' This and the three attribute classes after it forward their text to the shared base and
        ''' report cGeometricModel through MyType.
        ''' </summary>
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase

            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGeometricModel)
                End Get
            End Property

        End Class
        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase

            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGeometricModel)
                End Get
            End Property

        End Class
        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase

            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGeometricModel)
                End Get
            End Property

        End Class
        Public Class cUserTableAttribute
            Inherits cUserTableAttributeBase
            Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGeometricModel)
                End Get
            End Property
        End Class
    End Class
    ''' <summary>
    ''' Mutable wrapper around a SharpDX.Matrix. Only the upper-left 3x3 and the translation row
    ''' M41–M43 are exposed; the fourth column keeps whatever the wrapped matrix holds.
    ''' </summary>
    <cClassIDAttribute("44ea4273-5332-4f9b-81c5-a22508e1c3d5")> _
    Public Class sMatrix


        ''' <summary>
        ''' SharpDX.Matrix is a structure, so assigning MatDx elsewhere copies the values rather
        ''' than sharing them.
        ''' </summary>
        Public MatDx As SharpDX.Matrix

        ''' <summary>
        ''' Starts as the identity, so setting only some M properties leaves the others at identity
        ''' values.
        ''' </summary>
        Public Sub New()
            Me.New(SharpDX.Matrix.Identity)
        End Sub
        Public Sub New(ByVal inMatDx As SharpDX.Matrix)
            MatDx = inMatDx
        End Sub
        ''' <summary>
        ''' Each M property widens the matrix's Single to Double on read. On write it narrows the
        ''' Double to Single, so precision beyond single is lost.
        ''' </summary>
        Public Property M11() As Double
            Get
                Return MatDx.M11
            End Get
            Set(ByVal Value As Double)
                MatDx.M11 = Value
            End Set
        End Property
        Public Property M12() As Double
            Get
                Return MatDx.M12
            End Get
            Set(ByVal Value As Double)
                MatDx.M12 = Value
            End Set
        End Property
        Public Property M13() As Double
            Get
                Return MatDx.M13
            End Get
            Set(ByVal Value As Double)
                MatDx.M13 = Value
            End Set
        End Property
        Public Property M21() As Double
            Get
                Return MatDx.M21
            End Get
            Set(ByVal Value As Double)
                MatDx.M21 = Value
            End Set
        End Property
        Public Property M22() As Double
            Get
                Return MatDx.M22
            End Get
            Set(ByVal Value As Double)
                MatDx.M22 = Value
            End Set
        End Property
        Public Property M23() As Double
            Get
                Return MatDx.M23
            End Get
            Set(ByVal Value As Double)
                MatDx.M23 = Value
            End Set
        End Property
        Public Property M31() As Double
            Get
                Return MatDx.M31
            End Get
            Set(ByVal Value As Double)
                MatDx.M31 = Value
            End Set
        End Property
        Public Property M32() As Double
            Get
                Return MatDx.M32
            End Get
            Set(ByVal Value As Double)
                MatDx.M32 = Value
            End Set
        End Property
        Public Property M33() As Double
            Get
                Return MatDx.M33
            End Get
            Set(ByVal Value As Double)
                MatDx.M33 = Value
            End Set
        End Property
        Public Property M41() As Double
            Get
                Return MatDx.M41
            End Get
            Set(ByVal Value As Double)
                MatDx.M41 = Value
            End Set
        End Property
        Public Property M42() As Double
            Get
                Return MatDx.M42
            End Get
            Set(ByVal Value As Double)
                MatDx.M42 = Value
            End Set
        End Property
        Public Property M43() As Double
            Get
                Return MatDx.M43
            End Get
            Set(ByVal Value As Double)
                MatDx.M43 = Value
            End Set
        End Property

        ''' <summary>
        ''' Scale and the Rotate and Translate methods below set MatDx to MatDx times the new step.
        ''' Under SharpDX's row-vector convention, the new step therefore applies after the existing
        ''' transform. Angles are in radians, and Double inputs are rounded to Single.
        ''' </summary>
        Public Sub Scale(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
            MatDx = SharpDX.Matrix.Multiply(MatDx, SharpDX.Matrix.Scaling(CSng(inX), CSng(inY), CSng(inZ)))
        End Sub
        Public Sub RotateX(ByVal inAng As Double)
            MatDx = SharpDX.Matrix.Multiply(MatDx, SharpDX.Matrix.RotationX(CSng(inAng)))
        End Sub
        Public Sub RotateZ(ByVal inAng As Double)
            MatDx = SharpDX.Matrix.Multiply(MatDx, SharpDX.Matrix.RotationZ(CSng(inAng)))
        End Sub
        Public Sub RotateY(ByVal inAng As Double)
            MatDx = SharpDX.Matrix.Multiply(MatDx, SharpDX.Matrix.RotationY(CSng(inAng)))
        End Sub
        Public Sub Translate(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
            MatDx = SharpDX.Matrix.Multiply(MatDx, SharpDX.Matrix.Translation(CSng(inX), CSng(inY), CSng(inZ)))
        End Sub

        ''' <summary>
        ''' Add and Subtract use only their two arguments and return a new sMatrix. The instance
        ''' they are called on is left unchanged.
        ''' </summary>
        Public Function Add(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.Add(inMat1.MatDx, inMat2.MatDx))
            Return tMat
        End Function
        Public Function Subtract(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.Subtract(inMat1.MatDx, inMat2.MatDx))
            Return tMat
        End Function
        ''' <summary>
        ''' Returns a fresh instance on each call, so changing one result never affects another.
        ''' </summary>
        Public Shared Function Identity() As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.Identity)
            Return tMat
        End Function
        Public Shared Function Translation(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.Translation(CSng(inX), CSng(inY), CSng(inZ)))
            Return tMat
        End Function
        Public Shared Function Scaling(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.Scaling(CSng(inX), CSng(inY), CSng(inZ)))
            Return tMat
        End Function
        ''' <summary>
        ''' Mirrors by negating the axis normal to the plane: XZ flips Y, YZ flips X, and XY flips
        ''' Z. Any other enum value gives the identity.
        ''' </summary>
        Public Shared Function Mirroring(ByVal inPlane As eMirrorPlaneTypes) As sMatrix
            Dim tMat As sMatrix
            Select Case inPlane
                Case eMirrorPlaneTypes.XZ
                    tMat = New sMatrix(SharpDX.Matrix.Scaling(1.0!, -1.0!, 1.0!))
                Case eMirrorPlaneTypes.YZ
                    tMat = New sMatrix(SharpDX.Matrix.Scaling(-1.0!, 1.0!, 1.0!))
                Case eMirrorPlaneTypes.XY
                    tMat = New sMatrix(SharpDX.Matrix.Scaling(1.0!, 1.0!, -1.0!))
                Case Else
                    tMat = Identity()
            End Select
            Return tMat
        End Function
        ''' <summary>
        ''' Example: Multiply(Translation(5,0,0), Scaling(2,2,2)) sends the origin to (10,0,0),
        ''' while the reverse order sends it to (5,0,0).
        ''' </summary>
        Public Shared Function Multiply(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
            'MUST MULTIPLY IN ORDER TRANSFORM1 *  TRANSFORM2
            Dim tMat1 As sMatrix = New sMatrix(SharpDX.Matrix.Multiply(inMat1.MatDx, inMat2.MatDx))
            Return tMat1
        End Function
        Public Shared Function RotationX(ByVal inAng As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.RotationX(CSng(inAng)))
            Return tMat
        End Function
        Public Shared Function RotationY(ByVal inAng As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.RotationY(CSng(inAng)))
            Return tMat
        End Function
        Public Shared Function RotationZ(ByVal inAng As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.RotationZ(CSng(inAng)))
            Return tMat
        End Function
        Public Shared Function RotationAboutAxis(ByVal inVector As sVector3, ByVal inAng As Double) As sMatrix
            Dim tMat As New sMatrix(SharpDX.Matrix.RotationAxis(inVector.DxV3, CSng(inAng)))
            Return tMat
        End Function
        ''' <summary>
        ''' Transposes in place on the passed instance's matrix. For an orthonormal rotation part,
        ''' the transpose is also its inverse.
        ''' </summary>
        Public Shared Sub Transpose(ByRef inMat As sMatrix)
            inMat.MatDx = SharpDX.Matrix.Transpose(inMat.MatDx)
        End Sub
        ''' <summary>
        ''' Transposes the frame built by GetMatrixForGlobalZToVector. When inVec has unit length,
        ''' that frame is orthonormal, so the result is its inverse.
        ''' </summary>
        Public Shared Function GetMatrixForVectorToGlobalZ(ByVal inVec As sVector3) As sMatrix
            Dim tMat As sMatrix = GetMatrixForGlobalZToVector(inVec)
            Transpose(tMat)
            Return tMat
        End Function
        ''' <summary>
        ''' Builds a frame from inVec. X' is Z cross inVec, and Y' is inVec cross X', both
        ''' normalized. These become rows one to three together with inVec, which is used as given
        ''' and not normalized; the matrix is then transposed. Example: for inVec (1,0,0), X' is
        ''' (0,1,0), Y' is (0,0,1), and the rows before Transpose are (0,1,0), (0,0,1), (1,0,0).
        ''' </summary>
        Public Shared Function GetMatrixForGlobalZToVector(ByVal inVec As sVector3) As sMatrix
            Dim tMat As New sMatrix
            Dim tX As New sVector3(0.0!, 0.0!, 1.0!)
            Dim tY As sVector3

            ' A direction within 0.0001 of the Z axis makes the cross product degenerate. Such a
            ' direction takes a fixed matrix instead: the identity when pointing up, or
            ' diag(-1,1,-1), a half turn about Y, when pointing down.
            If IsEqual(inVec.X, 0, 0.0001) And IsEqual(inVec.Y, 0, 0.0001) Then
                If inVec.Z >= 0 Then
                    With tMat
                        .M11 = 1.0
                        .M22 = 1.0
                        .M33 = 1.0
                    End With
                Else
                    With tMat
                        .M11 = -1.0
                        .M22 = 1.0
                        .M33 = -1.0
                    End With
                End If
            Else
                tX = sVector3.Cross(tX, inVec)
                tX.Normalize()
                tY = sVector3.Cross(inVec, tX)
                tY.Normalize()
                With tMat
                    .M11 = tX.X
                    .M12 = tX.Y
                    .M13 = tX.Z
                    .M21 = tY.X
                    .M22 = tY.Y
                    .M23 = tY.Z
                    .M31 = inVec.X
                    .M32 = inVec.Y
                    .M33 = inVec.Z
                End With
                Transpose(tMat)
            End If
            Return tMat
        End Function
        ''' <summary>
        ''' Example: for inVec (1,0,0), K is (0,1,0), C is 0 and the factor is 1. The rows before
        ''' Transpose are then (0,0,-1), (0,1,0), (1,0,0), the last one equal to inVec.
        ''' </summary>
        Public Shared Function GetMatrixForGlobalZToVectorJaldavo(ByVal inVec As sVector3) As sMatrix

            Dim tMat As New sMatrix
            Dim tZ As New sVector3(0.0!, 0.0!, 1.0!)


            inVec.Normalize()
            ' Rodrigues' rotation of Z onto inVec about K = Z x inVec, written transposed:
            ' C I - [K]x + K K' / (1 + C), with C = Z . inVec. A direction along Z, where straight
            ' down has no single axis, takes the turn that GetMatrixForGlobalZToVector gives.
            If IsEqual(inVec.X, 0, 0.0001) And IsEqual(inVec.Y, 0, 0.0001) Then Return GetMatrixForGlobalZToVector(inVec)
            Dim tK As sVector3 = sVector3.Cross(tZ, inVec)
            Dim tC As Double = sVector3.Dot(tZ, inVec)
            ' For a normalized direction that passed the vertical test, C is above -1, so 1 + C
            ' stays positive; straight down never reaches this division.
            Dim tF As Double = 1 / (1 + tC)

            With tMat
                .M11 = tC + tK.X * tK.X * tF
                .M12 = tK.Z + tK.X * tK.Y * tF
                .M13 = -tK.Y + tK.X * tK.Z * tF
                .M21 = -tK.Z + tK.Y * tK.X * tF
                .M22 = tC + tK.Y * tK.Y * tF
                .M23 = tK.X + tK.Y * tK.Z * tF
                .M31 = tK.Y + tK.Z * tK.X * tF
                .M32 = -tK.X + tK.Z * tK.Y * tF
                .M33 = tC + tK.Z * tK.Z * tF
            End With
            Transpose(tMat)
            Return tMat
        End Function
    End Class
    ''' <summary>
    ''' Meshing preferences. The N fields are division counts for a full turn, or for a half turn in
    ''' the case of NSphereDivYZ, and the Get methods scale them to a partial angle.
    ''' </summary>
    <cClassIDAttribute("803c7ef5-9f64-4573-a639-81179c400df3")> _
    Public Class cMeshPreferences
        Public NPipeXSDiv As Integer = 16
        Public NLineDiv As Integer = 1
        Public NCurveDiv As Integer = 32
        Public NSphereDivYZ As Integer = 16
        Public NSphereDivXY As Integer = 32
        Public DiscrtizationType As eObjectDiscretizationTypes
        Public RepresentationType As eObjectRepresentationTypes
        Public MeshEtityType As Gr3D.eMeshEnitityTypes = eMeshEnitityTypes.Triangles
        Public MinMeshSize As Double 'minimum size of mesh element when reducing for results. Mesh will never be reduced smaller than this.
        Public MaxMeshSize As Double 'maximum size of mesh element. Mesh will continue to be refined as long as elements are larger than this size.
        Public ParentType As String  'optional parent type and id information that can be used in subsequent decomposition
        Public ParentID As String
        Public Sub New()
            Me.New(0.0)
        End Sub
        ''' <summary>
        ''' Sets parametric discretization, solid-surface representation and mesh sizes 12 to 48.
        ''' The division counts keep their field defaults.
        ''' </summary>
        Public Sub New(ByVal inDef As Double)
            DiscrtizationType = eObjectDiscretizationTypes.ParametricObjects
            RepresentationType = eObjectRepresentationTypes.SolidSurface
            MaxMeshSize = 48
            MinMeshSize = 12
        End Sub
        ''' <summary>
        ''' Does not chain to the other constructors, so the discretization and representation types
        ''' stay at their enum defaults and both mesh sizes stay 0.
        ''' </summary>
        Public Sub New(ByVal inPipeXs As Integer, ByVal inLinDiv As Integer, ByVal inCurveDiv As Integer, ByVal inShpeherYz As Integer, ByVal inSphereXY As Integer)
            NPipeXSDiv = inPipeXs
            NLineDiv = inLinDiv
            NCurveDiv = inCurveDiv
            NSphereDivYZ = inShpeherYz
            NSphereDivXY = inSphereXY
        End Sub
        ''' <summary>
        ''' Scales NCurveDiv by the share of a 360-degree turn, with at least 3 divisions. CInt
        ''' rounds halves to even. Example: with 32, 90° gives 8, and 20° gives 1.78, which rounds
        ''' to 2 and is raised to 3.
        ''' </summary>
        Public Function GetNCurveDiv(ByVal inAngle As Double) As Integer
            Dim tCount As Integer = CInt(NCurveDiv * (inAngle / 360))
            If tCount < 3 Then tCount = 3
            Return tCount
        End Function
        ''' <summary>
        ''' Same rule over 180 degrees. Example: with 16, 90° gives 8.
        ''' </summary>
        Public Function GetNSphereDivYZ(ByVal inAngle As Double) As Integer
            Dim tCount As Integer = CInt(NSphereDivYZ * (inAngle / 180))
            If tCount < 3 Then tCount = 3
            Return tCount
        End Function
        ''' <summary>
        ''' Same rule over 360 degrees. Example: with 32, 45° gives 4.
        ''' </summary>
        Public Function GetNSphereDivXY(ByVal inAngle As Double) As Integer
            Dim tCount As Integer = CInt(NSphereDivXY * (inAngle / 360))
            If tCount < 3 Then tCount = 3
            Return tCount
        End Function
    End Class
    ''' <summary>
    ''' Adds nothing to its base collection apart from the class ID.
    ''' </summary>
    <cClassIDAttribute("462b3a90-a2fc-4bcb-984e-791a49d05277")> _
    Public Class cObjDiaplayOpts
        Inherits cBaseObjectCollection
    End Class
    ''' <summary>
    ''' Plain holder for result-display choices. Every Show flag and OfssetDiagrams start True, and
    ''' both scales start at 1.
    ''' </summary>
    <cClassIDAttribute("c3d85bbd-fd2f-4d53-9947-894a82bf398b")> _
    Public Class cResultDisplaySettings
        Public LoadCase As String = "WT"
        Public DeformationScale As Double = 1.0
        Public ForceDiagScale As Double = 1.0
        Public ShowDeformed As Boolean = True
        Public ShowContours As Boolean = True
        Public ShowDiagram As Boolean = True
        Public ShowValues As Boolean = True
        Public ShowLegend As Boolean = True
        Public ActiveDOF As DOFDirections = DOFDirections.DirR2
        Public NumberStations As Integer = 10
        Public OfssetDiagrams As Boolean = True
        Public CurrResultBounds As sBounds1D 'bounds of the current results
    End Class
    ''' <summary>
    ''' Show and hide flags for view items. Every flag starts True except ObjectShrink.
    ''' </summary>
    <cClassIDAttribute("abfe6848-df47-4f10-8a53-1112d1bb34de")> _
    Public Class cViewItemsShowHide
        Public PointLabel As Boolean = True
        Public PointProps As Boolean = True
        Public ElementPropos As Boolean = True
        Public PipePropName As Boolean = True
        Public Dimensions As Boolean = True
        Public Grid As Boolean = True
        Public Axis As Boolean = True
        Public DrawingPlane As Boolean = True
        Public DrawingGrid As Boolean = True
        Public ObjectShrink As Boolean = False
        Public Segments As Boolean = True
        Public Points As Boolean = True
        Public Fittings As Boolean = True
        Public Supports As Boolean = True
        Public Vessels As Boolean = True
        Public Joints As Boolean = True
        Public Equipment As Boolean = True
    End Class
    ''' <summary>
    ''' Graphic file reader for 3D models: the 2D reader with GetGeometricMode added. Its defaults
    ''' read nothing and return empty results.
    ''' </summary>
    <cClassIDAttribute("11624a54-1540-4808-b591-00c66fe877dd")> _
    Public Class cGraphicFileReader
        Inherits Gr2D.cGraphicFileReader

        ''' <summary>
        ''' Reads nothing and reports FunctionResponse.None.
        ''' </summary>
        Public Overrides Function ReadNativeModel(ByVal inFileName As String) As FunctionResponse
            Return FunctionResponse.None
        End Function
        Public Overrides Function GetLayerNames() As String()
            ' Returns a one-element array whose only entry is Nothing, not an empty array;
            ' GetEntityNames does the same.
            Dim tNames(0) As String
            Return tNames
        End Function
        ''' <summary>
        ''' Returns a new model named "Model1" with no content added here.
        ''' </summary>
        Public Overridable Function GetGeometricMode() As sGeomModel
            Dim tModel As New sGeomModel("Model1")
            Return tModel
        End Function
        Public Overrides Function GetEntityNames() As String()
            Dim tNames(0) As String
            Return tNames
        End Function
        Public Overrides Function GetViewOptionsFromLayers() As cViewOptions
            Dim tOpts As New cViewOptions(0)
            Return tOpts
        End Function
    End Class
End Namespace
