' Builds triangle meshes for pipe-support hardware and curved pipe pieces: hanger rods, spring and
' constant-spring hangers, pipe clamps, helical coils and pipe bends. Each structure holds its
' sizes and end points and builds a local mesh whose axis starts at the origin and runs along +Z.
' Where a GetGlobalMesh turns that axis onto the Pt1→Pt2 direction and moves it to Pt1, the mesh
' lands in world coordinates. The two spring hangers build an sPipeClamp mesh at Pt1, then an
' sHangerRod mesh and a spring body that both start from a point on the clamp's upper flap.
' sPipeBend flattens three points into their common plane to size and place a bend arc between two
' straight legs.
Namespace Gr3D
''' <summary>
''' Hanger rod running from Pt1 towards Pt2: a round bar with a closed loop at the Pt1 end and a
''' disk plate and a square plate at the Pt2 end.
''' </summary>
Public Structure sHangerRod
    Public RodDia As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Pt3 As sPoint3D
#Region "Optional Data for Internal Use"
    ''' <summary>
    ''' Offset1 and Offset2 shorten the rod at its start in GetLocalMesh. Only the constructor sets
    ''' Offset1, so Offset2 stays 0 unless a caller assigns it.
    ''' </summary>
    Public Offset1 As Double
    Public Offset2 As Double
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region
    Public Sub New(ByVal inRodDia As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D, ByVal inOffset1 As Double)
        RodDia = inRodDia
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        Offset1 = inOffset1
    End Sub
    ''' <summary>
    ''' Unit vector from Pt1 to Pt2; the rod axis is only defined when the two points differ.
    ''' </summary>
    Public Function DirVector() As sVector3
        Dim V As sVector3

        V = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        V.Normalize()
        Return V
    End Function
    ''' <summary>
    ''' Straight distance Pt1→Pt2, which GetLocalMesh treats as the full rod length before offsets.
    ''' </summary>
    Public Function Length() As Double
        Return sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' Orientation must come before the move: moving first would let the matrix rotate the Pt1
    ''' offset as well.
    ''' </summary>
    Public Function GetGlobalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim tMatrix As sMatrix
        Dim mEntL As sGMEntities

        mEntL = GetLocalMesh(inMeshPref)
        tMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        mEntL.Transform(tMatrix)
        mEntL.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return mEntL
    End Function
    Public Function GetLocalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As sGMEntities
        Dim mEntL As sGMEntities
        Dim mCyl As sCylinder
        Dim tLen As Double
        Dim tPlateOffset As Double
        Dim mPl1 As sPlateDisk
        Dim mPl2 As sPlateRectangle
        Dim mPBend As sPipeBend

        ' The loop and the plates are scaled from the rod diameter; the loop occupies 4 × RodDia
        ' of length at the start.
        tPlateOffset = 4 * RodDia

        mEnt = New sGMEntities(0)
        ' Bar length left after the start offset, the end offset and the loop. Example: length
        ' 1000, RodDia 10, Offset1 20 gives tPlateOffset 40 and tLen 940.
        tLen = Length() - (Offset1 + Offset2 + tPlateOffset)
        mCyl = New sCylinder(RodDia / 2, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, tLen))
        mPl1 = New sPlateDisk(RodDia, 2 * RodDia, 2 * RodDia, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
        mPl2 = New sPlateRectangle(6 * RodDia, 6 * RodDia, RodDia / 2, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 0), 0)

        mEntL = mCyl.GetLocalMesh(inMeshPref, 0, 0)
        ' The bar starts above the loop. With the example numbers it runs from z = 60 to z = 1000,
        ' so its end reaches the full rod length.
        mEntL.Move(0, 0, Offset1 + tPlateOffset)
        mEnt.Add(mEntL)

        mEntL = mPl1.GetLocalMesh(inMeshPref)
        ' The disk plate is placed one RodDia below the bar end. With the example numbers that is
        ' z = 990.
        mEntL.Move(0, 0, tLen + Offset1 - RodDia + tPlateOffset)
        mEnt.Add(mEntL)

        mEntL = mPl2.GetLocalMesh(inMeshPref)
        ' The square plate (6 × RodDia per side, RodDia / 2 thick) sits exactly at the bar end, z
        ' = 1000 in the example.
        mEntL.Move(0, 0, tLen + Offset1 + tPlateOffset)
        mEnt.Add(mEntL)

        ' A full 0–360° bend with tube diameter RodDia / 2 and centreline radius tPlateOffset / 2
        ' forms the closed loop (radius 20 in the example).
        mPBend = New sPipeBend(RodDia / 2, tPlateOffset / 2, 0, 360)
        mEntL = mPBend.GetLocalMesh(inMeshPref, inMeshPref.NCurveDiv, inMeshPref.NPipeXSDiv)
        ' The ring is turned 90° about Y into a plane that contains the rod axis. It is then
        ' centred at Offset1 + tPlateOffset / 2 (z = 40), so a ring of radius 20 spans z = 20 to
        ' 60 and meets the bar start.
        mEntL.Transform(sMatrix.RotationY(System.Math.PI / 2))
        mEntL.Move(0, 0, Offset1 + tPlateOffset / 2)
        mEnt.Add(mEntL)

        Return mEnt
    End Function
End Structure

''' <summary>
''' Spring hanger: a clamp around the pipe at Pt1, a rod from the clamp towards Pt2, and a
''' cylindrical spring body along that rod. Pt3 sets the direction of the pipe axis through the
''' clamp.
''' </summary>
Public Structure sHangerSpring
    Public PipeDia As Double
    Public RodDia As Double
    Public SpringDia As Double
    Public SpringLength As Double
    Public SpringStart As Double
    Public ClampWidth As Double
    Public ClampTh As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Pt3 As sPoint3D
#Region "Optional Data for Internal Use"
    Public Offset1 As Double
    Public Offset2 As Double
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region

    ''' <summary>
    ''' Offset1, Offset2 and Params are left at their defaults here.
    ''' </summary>
    Public Sub New(ByVal inRodDia As Double, ByVal inPipeDia As Double, ByVal inSpringDia As Double, ByVal inSpringStart As Double,
                   ByVal inSpringLength As Double, ByVal inClampW As Double, ByVal inClampT As Double,
                   ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D)
        RodDia = inRodDia
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        PipeDia = inPipeDia
        ClampWidth = inClampW
        ClampTh = inClampT
        SpringDia = inSpringDia
        SpringLength = inSpringLength
        SpringStart = inSpringStart
    End Sub
    Public Function DirVector() As sVector3
        Dim V As sVector3

        V = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        V.Normalize()
        Return V
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' GetLocalMesh already places every part in world coordinates relative to Pt1, so no further
    ''' transform is applied here.
    ''' </summary>
    Public Function GetGlobalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As sGMEntities

        mEnt = GetLocalMesh(inMeshPref)

        Return mEnt
    End Function
    Public Function GetLocalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As sGMEntities
        Dim mClamp As sPipeClamp
        Dim mLine2D As ZENLELIX.LorvoLix.Gr2D.cLine2D
        Dim tAngle As Double
        Dim mEntC1 As sGMEntities
        Dim mEntC2 As sGMEntities
        Dim mEntC3 As sGMEntities
        Dim mRod As sHangerRod
        Dim tLen As Double
        Dim mPl1 As sPlateDisk
        Dim tP As sPoint3D
        Dim tV As sVector3
        Dim tM1 As sMatrix
        Dim tM2 As sMatrix
        Dim tClampW As Double

        ' The clamp's top flap is three quarters of the clamp width; for example, ClampWidth 40
        ' gives a flap 30 high.
        tClampW = ClampWidth * 0.75

        mEnt = New sGMEntities(0)
        tLen = Length() - (Offset1 + Offset2 + PipeDia / 2)

        ' Plan angle of the pipe direction Pt1→Pt3, using only the X and Y coordinates. It later
        ' rotates the rod's local mesh about its axis so its end details line up with the pipe.
        mLine2D = New ZENLELIX.LorvoLix.Gr2D.cLine2D(Pt1.ToPoint2D, Pt3.ToPoint2D)
        tAngle = mLine2D.AngleRad

        tM1 = sMatrix.RotationZ(-tAngle)

        ' Unit pipe direction, used as the clamp axis.
        tV = sVector3.Subtract(Pt3.ToVector3, Pt1.ToVector3)
        tV.Normalize()

        'Clamp Mesh
        mClamp = New sPipeClamp(PipeDia, ClampWidth, ClampTh, tClampW, 0, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 100))
        ' The clamp is built with an upper flap of height tClampW and no lower flap.
        mEntC1 = mClamp.GetLocalMesh(inMeshPref)

        ' Centre of the upper flap in the clamp's local frame, matching where sPipeClamp places
        ' that flap. Example: PipeDia 100, tClampW 30, ClampTh 5 gives y = 50 + 15 + 5 = 70.
        tP = New sPoint3D(0, PipeDia / 2 + tClampW / 2 + ClampTh, 0)
        tM2 = sMatrix.GetMatrixForGlobalZToVector(tV)
        ' The point gets the same rotation and move as the clamp mesh, so it stays on the flap in
        ' world coordinates.
        tP.Transform(tM2)
        mEntC1.Transform(tM2)

        mEntC1.Move(Pt1.X, Pt1.Y, Pt1.Z)
        tP.Move(Pt1.X, Pt1.Y, Pt1.Z)

        'End Clamp Mesh

        mEnt.Add(mEntC1)

        'Rod Mesh
        mRod = New sHangerRod(RodDia, Pt1, Pt2, Pt3, 0)

        ' The rod is built with zero offsets, so its local mesh spans the whole Pt1–Pt2 distance.
        ' It is spun about its own axis by the pipe's plan angle, aimed along Pt1→Pt2, and then
        ' started at the flap point rather than at Pt1.
        mEntC2 = mRod.GetLocalMesh(inMeshPref)
        mEntC2.Transform(tM1)
        mEntC2.Transform(sMatrix.GetMatrixForGlobalZToVector(DirVector))
        mEntC2.Move(tP.X, tP.Y, tP.Z)

        'End Rod Mesh

        mEnt.Add(mEntC2)

        'Plate Mesh
        mPl1 = New sPlateDisk(RodDia, SpringDia, SpringLength, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
        ' The spring body is a disk with inner diameter RodDia, outer diameter SpringDia and
        ' thickness SpringLength. It is pushed SpringStart along the rod axis before being aimed
        ' and moved, so it sits that far from the flap point.
        mEntC3 = mPl1.GetLocalMesh(inMeshPref)
        mEntC3.Move(0, 0, SpringStart)
        mEntC3.Transform(sMatrix.GetMatrixForGlobalZToVector(DirVector))
        mEntC3.Move(tP.X, tP.Y, tP.Z)
        'End Plate Mesh

        mEnt.Add(mEntC3)

        Return mEnt
    End Function
End Structure

''' <summary>
''' Constant-spring hanger: like sHangerSpring, but the clamp has both an upper and a lower flap,
''' the rod is shortened, and the spring body is an sPlateCircular turned with the pipe. Pt3A is
''' stored but not read by GetLocalMesh.
''' </summary>
Public Structure sHangerSpringConstant
    Public PipeDia As Double
    Public RodDia As Double
    Public SpringThickness As Double
    Public SpringHeight As Double
    Public SpringCenter As Double
    Public ClampWidth As Double
    Public ClampTh As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Pt3 As sPoint3D
    Public Pt3A As sPoint3D
#Region "Optional Data for Internal Use"
    Public Offset1 As Double
    Public Offset2 As Double
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region

    Public Sub New(ByVal inRodDia As Double, ByVal inPipeDia As Double, ByVal inSpringHeight As Double, ByVal inSpringThick As Double, ByVal inSpringCenter As Double, ByVal inClampW As Double, ByVal inClampT As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D, ByVal inPt3A As sPoint3D)
        RodDia = inRodDia
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        Pt3A = inPt3A
        PipeDia = inPipeDia
        ClampWidth = inClampW
        ClampTh = inClampT
        SpringThickness = inSpringThick
        SpringHeight = inSpringHeight
        SpringCenter = inSpringCenter
    End Sub
    Public Function DirVector() As sVector3
        Dim V As sVector3

        V = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        V.Normalize()
        Return V
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' GetLocalMesh already works in world coordinates, so its result is returned as is.
    ''' </summary>
    Public Function GetGlobalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As sGMEntities

        mEnt = GetLocalMesh(inMeshPref)

        Return mEnt
    End Function
    Public Function GetLocalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As sGMEntities
        Dim mClamp As sPipeClamp
        Dim mLine2D As ZENLELIX.LorvoLix.Gr2D.cLine2D
        Dim tAngle As Double
        Dim mEntC1 As sGMEntities
        Dim mEntC2 As sGMEntities
        Dim mEntC3 As sGMEntities
        Dim mRod As sHangerRod
        Dim tLen As Double
        Dim mPl1 As sPlateCircular
        Dim tP As sPoint3D
        Dim tV As sVector3
        Dim tM1 As sMatrix
        Dim tM2 As sMatrix
        Dim tClampW As Double
        Dim tP2 As sPoint3D

        tClampW = ClampWidth * 0.75

        mEnt = New sGMEntities(0)
        tLen = Length() - (Offset1 + Offset2 + PipeDia / 2)

        mLine2D = New ZENLELIX.LorvoLix.Gr2D.cLine2D(Pt1.ToPoint2D, Pt3.ToPoint2D)
        tAngle = mLine2D.AngleRad

        tM1 = sMatrix.RotationZ(-tAngle)

        tV = sVector3.Subtract(Pt3.ToVector3, Pt1.ToVector3)
        tV.Normalize()

        'Clamp Mesh
        mClamp = New sPipeClamp(PipeDia, ClampWidth, ClampTh, tClampW, tClampW, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 100))
        ' Both flaps are tClampW high, so the clamp is symmetric above and below the pipe.
        mEntC1 = mClamp.GetLocalMesh(inMeshPref)

        ' Centre of the upper flap, the same formula as in sHangerSpring, carried into world
        ' coordinates together with the clamp mesh.
        tP = New sPoint3D(0, PipeDia / 2 + tClampW / 2 + ClampTh, 0)
        tM2 = sMatrix.GetMatrixForGlobalZToVector(tV)
        tP.Transform(tM2)
        mEntC1.Transform(tM2)

        mEntC1.Move(Pt1.X, Pt1.Y, Pt1.Z)
        tP.Move(Pt1.X, Pt1.Y, Pt1.Z)

        'End Clamp Mesh

        mEnt.Add(mEntC1)

        'Rod Mesh
        tP2 = Pt2
        ' Lowers the rod end in Z by the flap point's height above Pt1 plus half the pipe diameter
        ' plus a quarter of the rod diameter. Example: Pt2.Z 2000, tP.Z − Pt1.Z 70, PipeDia 100,
        ' RodDia 16 lowers the end by 124 to 1876.
        tP2.Move(0, 0, -(tP.Z - Pt1.Z + PipeDia / 2 + RodDia / 4))
        ' Only the rod length changes; the mesh is still aimed with DirVector, which uses the
        ' unchanged Pt2.
        mRod = New sHangerRod(RodDia, Pt1, tP2, Pt3, 0)

        mEntC2 = mRod.GetLocalMesh(inMeshPref)
        mEntC2.Transform(tM1)
        mEntC2.Transform(sMatrix.GetMatrixForGlobalZToVector(DirVector))
        mEntC2.Move(tP.X, tP.Y, tP.Z)

        'End Rod Mesh

        mEnt.Add(mEntC2)

        'Circular Plate Mesh
        mPl1 = New sPlateCircular(6, SpringHeight, SpringThickness, New sPoint3D(0, 0, 0), New sPoint3D(120, 0, 0), 0)
        ' The plate's own GetGlobalMesh places it first. It is then turned by the pipe's plan
        ' angle, moved SpringCenter along the rod axis, aimed along Pt1→Pt2 and started at the
        ' flap point, in that order.
        mEntC3 = mPl1.GetGlobalMesh(inMeshPref)
        mEntC3.Transform(tM1)
        mEntC3.Move(0, 0, SpringCenter)
        mEntC3.Transform(sMatrix.GetMatrixForGlobalZToVector(DirVector))
        mEntC3.Move(tP.X, tP.Y, tP.Z)
        'End Circular Plate Mesh

        mEnt.Add(mEntC3)

        Return mEnt
    End Function
End Structure

''' <summary>
''' Helical tube around the local Z axis. Its coil radius can change from Radius1 to Radius2 and its
''' tube diameter from PipeDia1 to PipeDia2 over the turns between StartAng and EndAng.
''' </summary>
Public Structure sHelix
    Public Radius1 As Double
    Public Radius2 As Double
    Public StartAng As Double
    Public EndAng As Double
    Public PipeDia1 As Double
    Public PipeDia2 As Double

    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
#Region "Optional Data for Internal Use"
    Public Offset1 As Double
    Public Offset2 As Double
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region


    ''' <summary>
    ''' Sets equal start and end values for the radius and the tube diameter, so a helix built here
    ''' has a constant coil radius and tube size.
    ''' </summary>
    Public Sub New(ByVal inRad As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inRingDia As Double, ByVal inStartAng As Double, ByVal inEndAng As Double)
        Radius1 = inRad
        Radius2 = inRad
        Pt1 = inPt1
        Pt2 = inPt2
        PipeDia1 = inRingDia
        PipeDia2 = inRingDia
        StartAng = inStartAng
        EndAng = inEndAng
    End Sub
    Public Function DirVector() As sVector3
        Dim V As sVector3

        V = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        V.Normalize()
        Return V
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' Aims the helix axis along Pt1→Pt2 and moves it to Pt1, as for the rod.
    ''' </summary>
    Public Function GetGlobalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim tMatrix As sMatrix
        Dim mEntL As sGMEntities

        mEntL = GetLocalMesh(inMeshPref)
        tMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        mEntL.Transform(tMatrix)
        mEntL.Move(Pt1.X, Pt1.Y, Pt1.Z)

        Return mEntL
    End Function
    Public Function GetLocalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As New sGMEntities(0)
        Dim NSeg As Integer
        Dim NCir As Integer
        Dim tD As Double
        Dim FD As Double
        Dim FR As Double

        Dim tLen As Double

        ' The rise along Z is the Pt1–Pt2 distance less both offsets.
        tLen = Length() - (Offset1 + Offset2)
        ' One segment per 10 units of sweep, with CType rounding to the nearest whole number.
        ' Example: 0 to 720 gives 72 segments of 10 each.
        NSeg = CType((EndAng - StartAng) / 10, Integer)
        NCir = 16

        Dim Bas() As sPoint3D

        ' Tube cross-section: a circle of radius PipeDia1 / 2 in the XZ plane, which contains the
        ' helix axis.
        Bas = mPipingMeshing.GenPathCircleArcXZ(PipeDia1 / 2, 0, 360, NCir)

        ' The division count is taken from the returned array, so later loops follow the points
        ' actually generated; arrays are read from index 1.
        NCir = UBound(Bas)     '-- Circle Division

        Dim X1() As sPoint3D

        ReDim X1(NCir)

        ' X1 keeps only the X and Z of the base circle, leaving Y at 0, and serves as the source
        ' for the vertex normals.
        For i = 1 To NCir
            X1(i).X = Bas(i).X
            X1(i).Z = Bas(i).Z
        Next

        ' Per-segment steps for the angle, rise, tube diameter and coil radius. Example: sweep
        ' 360, length 360 and 36 segments give 10 and 10 per segment.
        FD = (EndAng - StartAng) / NSeg
        FR = tLen / NSeg
        tD = (PipeDia2 - PipeDia1) / NSeg

        Dim dR As Double
        dR = (Radius2 - Radius1) / NSeg

        ' Only Surface produces triangles; a Wireframe request returns an empty entity list.
        Select Case inMeshPref.MeshEtityType
            Case eMeshEnitityTypes.Wireframe
            Case eMeshEnitityTypes.Surface
                For i = 1 To NSeg
                    Dim Ang1 As Double, Ang2 As Double, ZZ1 As Double, ZZ2 As Double
                    Dim RR1 As Double, RR2 As Double
                    Dim NP1 As Double, NP2 As Double

                    ' Segment i spans from ring i − 1 to ring i; each quantity is interpolated
                    ' linearly at both ends.
                    Ang1 = StartAng + (i - 1) * FD
                    Ang2 = StartAng + (i - 0) * FD

                    ' Scale factor of the tube section relative to PipeDia1. It is 1 everywhere
                    ' when the two diameters are equal.
                    NP1 = (PipeDia1 + (i - 1) * tD) / PipeDia1
                    NP2 = (PipeDia1 + (i - 0) * tD) / PipeDia1

                    RR1 = Radius1 + (i - 1) * dR
                    RR2 = Radius1 + (i - 0) * dR

                    ZZ1 = (i - 1) * FR
                    ZZ2 = (i - 0) * FR

                    Dim Bas1() As sPoint3D
                    Dim Bas2() As sPoint3D
                    Dim PD() As sPoint3D
                    Dim PD2() As sPoint3D

                    ' Fresh copies of the base circle for the two rings, so the shared Bas is
                    ' never changed.
                    Bas1 = [Bas].Clone
                    Bas2 = [Bas].Clone

                    '-- Osculating Plane Normal Circle
                    PD = X1.Clone
                    PD2 = X1.Clone

                    For nc = 1 To NCir
                        ' The section is scaled, then shifted out by the coil radius and up by the
                        ' rise, then swept about Z. Doing the rotation last keeps every section
                        ' centred on the helix path.
                        Bas1(nc).Scale(NP1, 1, NP1)
                        Bas2(nc).Scale(NP2, 1, NP2)
                    Next

                    For nc = 1 To NCir
                        Bas1(nc).Move(RR1, 0, ZZ1)
                        Bas2(nc).Move(RR2, 0, ZZ2)
                    Next

                    For nc = 1 To NCir
                        Bas1(nc).RotateAboutZ(Ang1)
                        Bas2(nc).RotateAboutZ(Ang2)
                    Next

                    Dim PDD1 As Double
                    Dim PDD2 As Double

                    ' Current tube radius at each ring end, used to turn section points into
                    ' radial normals.
                    PDD1 = (PipeDia1 + (i - 1) * tD) / 2
                    PDD2 = (PipeDia1 + (i - 0) * tD) / 2

                    '-- Osculating plane normal vector
                    For nc = 1 To NCir
                        ' Dividing each section point by the tube radius gives a radial direction;
                        ' these are unit vectors when PipeDia1 equals PipeDia2. The normals are
                        ' then rotated with their ring.
                        PD(nc).X = X1(nc).X / PDD1
                        PD(nc).Z = X1(nc).Z / PDD1

                        PD2(nc).X = X1(nc).X / PDD2
                        PD2(nc).Z = X1(nc).Z / PDD2

                        PD(nc).RotateAboutZ(Ang1)
                        PD2(nc).RotateAboutZ(Ang2)
                    Next

                    ' Each pair of neighbouring section points joins the two rings with two
                    ' triangles, so a segment adds 2 × (NCir − 1) triangles.
                    For nc = 1 To NCir - 1
                        Dim tTriangleObj As sGMTriangle
                        ' The first triangle takes the next point on both rings and the current
                        ' point on the start ring, with matching per-vertex normals.
                        tTriangleObj = New sGMTriangle(Bas2(nc + 1), Bas1(nc + 1), Bas1(nc), inMeshPref.ParentType, inMeshPref.ParentID)
                        tTriangleObj.N1.X = PD2(nc + 1).X
                        tTriangleObj.N1.Y = PD2(nc + 1).Y
                        tTriangleObj.N1.Z = PD2(nc + 1).Z
                        tTriangleObj.N2.X = PD(nc + 1).X
                        tTriangleObj.N2.Y = PD(nc + 1).Y
                        tTriangleObj.N2.Z = PD(nc + 1).Z
                        tTriangleObj.N3.X = PD(nc).X
                        tTriangleObj.N3.Y = PD(nc).Y
                        tTriangleObj.N3.Z = PD(nc).Z
                        mEnt.Add(tTriangleObj)

                        Dim tTriangleObj2 As Gr3D.sGMTriangle
                        ' The second triangle fills the rest of the quad: the current and next
                        ' point on the end ring and the current point on the start ring.
                        tTriangleObj2 = New sGMTriangle(Bas2(nc), Bas2(nc + 1), Bas1(nc), inMeshPref.ParentType, inMeshPref.ParentID)
                        tTriangleObj2.N1.X = PD2(nc).X
                        tTriangleObj2.N1.Y = PD2(nc).Y
                        tTriangleObj2.N1.Z = PD2(nc).Z
                        tTriangleObj2.N2.X = PD2(nc + 1).X
                        tTriangleObj2.N2.Y = PD2(nc + 1).Y
                        tTriangleObj2.N2.Z = PD2(nc + 1).Z
                        tTriangleObj2.N3.X = PD(nc).X
                        tTriangleObj2.N3.Y = PD(nc).Y
                        tTriangleObj2.N3.Z = PD(nc).Z
                        mEnt.Add(tTriangleObj2)
                    Next
                Next
        End Select

        Return mEnt
    End Function

End Structure

Partial Public Structure sPipeBend
    ''' <summary>
    ''' PipeDia is the tube diameter and BendRadius the centreline radius. StartAng and EndAng are
    ''' in degrees, as the radian-to-degree conversions in GetGlobalMesh show.
    ''' </summary>
    Public PipeDia As Double
    Public BendRadius As Double
    Public StartAng As Double
    Public EndAng As Double
#Region "Optional Data for Internal Use"
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region

    Public Sub New(ByVal inDia As Double, ByVal inRad As Double, ByVal inAng1 As Double, ByVal inAng2 As Double)
        PipeDia = inDia
        BendRadius = inRad
        StartAng = inAng1
        EndAng = inAng2
    End Sub

    ''' <summary>
    ''' Builds the bend mesh at the corner tP0 between the leg from tP1 and the leg to tP2. It
    ''' returns an empty list when the legs are nearly straight.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal tP1 As sPoint3D, ByVal tP0 As sPoint3D, ByVal tP2 As sPoint3D, ByVal inPref As cMeshPreferences) As sGMEntities
        Dim tAngLocal As Double
        Dim tAng As Double
        Dim tHalfAng As Double
        Dim StartAng2 As Double
        Dim EndAng2 As Double
        Dim XO As Double
        Dim YO As Double
        Dim mGS As Gr2D.cLine2D
        Dim mGS2 As Gr2D.cLine2D
        Dim mEntL As sGMEntities
        Dim P0 As sPoint3D
        Dim P1 As sPoint3D
        Dim P2 As sPoint3D

        Dim mFlag As Boolean

        Dim tCPln As sVector3
        Dim m1 As sMatrix
        Dim m2 As sMatrix
        Dim tP(3) As sPoint3D

        ' m1 turns the normal of the plane through the three points onto global Z, so all three
        ' points share one Z and the angle work can be done in 2D. m2 maps the finished mesh back.
        tCPln = mVectors3.PlaneNormal(tP2, tP0, tP1, True)
        m1 = sMatrix.GetMatrixForVectorToGlobalZ(tCPln)
        m2 = sMatrix.GetMatrixForGlobalZToVector(tCPln)

        tP(1) = tP1
        tP(2) = tP0
        tP(3) = tP2

        tP(1).Transform(m1)
        tP(2).Transform(m1)
        tP(3).Transform(m1)

        P0 = tP(2)
        P1 = tP(1)
        P2 = tP(3)

        ' tAng is the direction of the first leg. The second leg is rotated by it, so tAngLocal
        ' measures the second leg relative to the first.
        mGS2 = New Gr2D.cLine2D(P0.X, P0.Y, P1.X, P1.Y)
        tAng = mGS2.AngleRad()

        mGS = New Gr2D.cLine2D(P0.X, P0.Y, P2.X, P2.Y)
        mGS.Rotate(System.Math.Cos(tAng), System.Math.Sin(tAng))

        tAngLocal = mGS.AngleRad()

        '--- Select from up side or down side
        mFlag = False

        ' Below 0.9π the bend turns to one side. tHalfAng is half the turning angle, and XO =
        ' R·tan(tHalfAng) is the distance from the corner to each tangent point. Example: legs at
        ' 90° with R 150 give tHalfAng π/4, XO 150, centre (150, 150) and an arc from 90° to 180°.
        If tAngLocal < System.Math.PI * 0.9 Then
            tHalfAng = (System.Math.PI - tAngLocal) / 2

            XO = BendRadius * System.Math.Tan(tHalfAng)
            YO = BendRadius

            StartAng2 = System.Math.PI / 2
            EndAng2 = System.Math.PI / 2 + 2 * tHalfAng
            mFlag = True
        ElseIf tAngLocal > System.Math.PI * 1.1 Then
            tAngLocal = tAngLocal - System.Math.PI
            tHalfAng = (System.Math.PI - tAngLocal) / 2

            XO = BendRadius * System.Math.Tan(tHalfAng)
            YO = -BendRadius

            StartAng2 = System.Math.PI * 1.5 - 2 * tHalfAng
            EndAng2 = System.Math.PI * 1.5

            mFlag = True
        Else
            mFlag = False
        End If

        GetGlobalMesh = New sGMEntities(0)
        If mFlag = True Then
            Dim tPBend As sPipeBend
            Dim m3 As sMatrix
            ' The sweep is converted to degrees for the sPipeBend constructor. The arc mesh uses 8
            ' curve divisions, is moved so its centre lies at (XO, YO), and is turned by tAng. It
            ' is then mapped back out of the flattened plane and moved to the corner.
            tPBend = New sPipeBend(PipeDia, BendRadius, StartAng2 * 180 / System.Math.PI, EndAng2 * 180 / System.Math.PI)
            mEntL = tPBend.GetLocalMesh(inPref, 8, inPref.NPipeXSDiv)
            mEntL.Move(XO, YO, 0)

            m3 = sMatrix.RotationZ(-tAng)
            mEntL.Transform(m3)
            mEntL.Transform(m2)
            mEntL.Move(tP0.X, tP0.Y, tP0.Z)

            GetGlobalMesh.Add(mEntL)
        End If

    End Function

    ''' <summary>
    ''' Same corner placement as the overload above, but the arc mesh comes from the extrusion
    ''' parameters and the curve-division count inTDiv instead of 8 divisions.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal tP1 As sPoint3D, ByVal tP0 As sPoint3D, ByVal tP2 As sPoint3D,
                                  ByVal inPref As cMeshPreferences, ByVal inExtParams As sExtrudeParams, ByVal inTDiv As Integer) As sGMEntities
        Dim tAngLocal As Double
        Dim tAng As Double
        Dim tHalfAng As Double
        Dim StartAng2 As Double
        Dim EndAng2 As Double
        Dim XO As Double
        Dim YO As Double
        Dim mGS As Gr2D.cLine2D
        Dim mGS2 As Gr2D.cLine2D
        Dim mEntL As sGMEntities
        Dim P0 As sPoint3D
        Dim P1 As sPoint3D
        Dim P2 As sPoint3D

        Dim mFlag As Boolean

        Dim tCPln As sVector3
        Dim m1 As sMatrix
        Dim m2 As sMatrix
        Dim tP(3) As sPoint3D

        tCPln = mVectors3.PlaneNormal(tP2, tP0, tP1, True)
        m1 = sMatrix.GetMatrixForVectorToGlobalZ(tCPln)
        m2 = sMatrix.GetMatrixForGlobalZToVector(tCPln)

        tP(1) = tP1
        tP(2) = tP0
        tP(3) = tP2

        tP(1).Transform(m1)
        tP(2).Transform(m1)
        tP(3).Transform(m1)

        P0 = tP(2)
        P1 = tP(1)
        P2 = tP(3)

        mGS2 = New Gr2D.cLine2D(P0.X, P0.Y, P1.X, P1.Y)
        tAng = mGS2.AngleRad()

        mGS = New Gr2D.cLine2D(P0.X, P0.Y, P2.X, P2.Y)
        mGS.Rotate(System.Math.Cos(tAng), System.Math.Sin(tAng))

        tAngLocal = mGS.AngleRad()

        mFlag = False

        If tAngLocal < System.Math.PI * 0.9 Then
            tHalfAng = (System.Math.PI - tAngLocal) / 2

            XO = BendRadius * System.Math.Tan(tHalfAng)
            YO = BendRadius

            StartAng2 = System.Math.PI / 2
            EndAng2 = System.Math.PI / 2 + 2 * tHalfAng
            mFlag = True
        ElseIf tAngLocal > System.Math.PI * 1.1 Then
            tAngLocal = tAngLocal - System.Math.PI
            tHalfAng = (System.Math.PI - tAngLocal) / 2

            XO = BendRadius * System.Math.Tan(tHalfAng)
            YO = -BendRadius

            StartAng2 = System.Math.PI * 1.5 - 2 * tHalfAng
            EndAng2 = System.Math.PI * 1.5

            mFlag = True
        Else
            mFlag = False
        End If

        GetGlobalMesh = New sGMEntities(0)
        If mFlag = True Then
            Dim tPBend As sPipeBend
            Dim m3 As sMatrix
            tPBend = New sPipeBend(PipeDia, BendRadius, StartAng2 * 180 / System.Math.PI, EndAng2 * 180 / System.Math.PI)
            mEntL = tPBend.GetLocalMesh(inPref, inExtParams, inTDiv)
            mEntL.Move(XO, YO, 0)

            m3 = sMatrix.RotationZ(-tAng)
            mEntL.Transform(m3)
            mEntL.Transform(m2)
            mEntL.Move(tP0.X, tP0.Y, tP0.Z)

            GetGlobalMesh.Add(mEntL)
        End If
    End Function
    ''' <summary>
    ''' Centreline of the bend as 9 points (8 segments): the point (BendRadius, 0, 0) rotated about
    ''' Z from StartAng to EndAng. Example: 0 to 90 places a point every 11.25. Path points are
    ''' indexed from 1.
    ''' </summary>
    Public Function GetLocalPath(inMeshPref As cMeshPreferences) As sGMPath
        Dim NN As Integer
        Dim NSeg As Integer
        Dim RR As Double
        Dim Cntr As sPoint3D
        Dim tT As Double
        Dim tPath As sGMPath

        NSeg = 8
        NN = NSeg + 1
        RR = Me.BendRadius
        tT = (Me.EndAng - Me.StartAng) / NSeg
        Cntr = New sPoint3D(RR, 0, 0)

        tPath = New sGMPath(NN)
        For nPt = 1 To NN
            Dim a1 As Double

            a1 = Me.StartAng + (nPt - 1) * tT
            tPath.Points(nPt) = Cntr
            tPath.Points(nPt).RotateAboutZ(a1)
        Next

        Return tPath

    End Function

    ''' <summary>
    ''' Distance from the corner inPJ–inP0–inPK to where the arc meets each leg. It uses the same
    ''' R·tan(tHalfAng) rule and 0.9π/1.1π limits as GetGlobalMesh, and gives 0 for nearly straight
    ''' legs, so the two stay consistent.
    ''' </summary>
    Public Function GetStartPointDistance(ByVal inPJ As sPoint3D, ByVal inP0 As sPoint3D, ByVal inPK As sPoint3D) As Double
        Dim tAngLocal As Double
        Dim xo As Double

        tAngLocal = CalculateInternalAngle(inPJ, inP0, inPK)

        xo = 0

        If tAngLocal < System.Math.PI * 0.9 Then
            xo = (System.Math.PI - tAngLocal) / 2

            xo = BendRadius * System.Math.Tan(xo)

        ElseIf tAngLocal > System.Math.PI * 1.1 Then
            tAngLocal = tAngLocal - System.Math.PI

            xo = (System.Math.PI - tAngLocal) / 2

            xo = BendRadius * System.Math.Tan(xo)

        Else
            xo = 0
        End If

        Return xo
    End Function

    ''' <summary>
    ''' Flattens the three points into their common plane and returns the second leg's angle
    ''' measured from the first, as GetGlobalMesh does inline.
    ''' </summary>
    Private Function CalculateInternalAngle(ByVal inPJ As sPoint3D, ByVal inP0 As sPoint3D, ByVal inPK As sPoint3D) As Double
        Dim P0 As sPoint3D
        Dim P1 As sPoint3D
        Dim P2 As sPoint3D
        Dim tAngLocal As Double
        Dim tAng As Double
        Dim mGS As Gr2D.cLine2D
        Dim mGS2 As Gr2D.cLine2D

        Dim tCPln As sVector3
        Dim m1 As sMatrix
        Dim m2 As sMatrix
        Dim tP(3) As sPoint3D

        P1 = inPJ
        P0 = inP0
        P2 = inPK

        tCPln = mVectors3.PlaneNormal(P2, P0, P1, True)
        m1 = sMatrix.GetMatrixForVectorToGlobalZ(tCPln)
        m2 = sMatrix.GetMatrixForGlobalZToVector(tCPln)

        tP(1) = P1
        tP(2) = P0
        tP(3) = P2

        tP(1).Transform(m1)
        tP(2).Transform(m1)
        tP(3).Transform(m1)

        P0 = tP(2)
        P1 = tP(1)
        P2 = tP(3)

        mGS2 = New Gr2D.cLine2D(P0.X, P0.Y, P1.X, P1.Y)
        tAng = mGS2.AngleRad()

        mGS = New Gr2D.cLine2D(P0.X, P0.Y, P2.X, P2.Y)
        mGS.Rotate(System.Math.Cos(tAng), System.Math.Sin(tAng))

        tAngLocal = mGS.AngleRad()

        CalculateInternalAngle = tAngLocal
    End Function
End Structure

''' <summary>
''' Pipe clamp: a band around the pipe plus optional rectangular flaps above and below it. Pt1 and
''' Pt2 set its axis for GetGlobalMesh.
''' </summary>
Public Structure sPipeClamp
    Public PipeDia As Double
    Public ClampWidth As Double
    Public ClampTh As Double
    Public UpFlapH As Double
    Public DnFlapH As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
#Region "Optional Data for Internal Use"
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
#End Region

    Public Sub New(ByVal inPipeDia As Double, ByVal inClampW As Double, ByVal inClampT As Double, ByVal inTopFlapH As Double,
                   ByVal inBotFlapH As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        Pt1 = inPt1
        Pt2 = inPt2
        PipeDia = inPipeDia
        ClampWidth = inClampW
        ClampTh = inClampT
        UpFlapH = inTopFlapH
        DnFlapH = inBotFlapH
    End Sub
    Public Function DirVector() As sVector3
        Dim V As sVector3

        V = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        V.Normalize()
        Return V
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function
    Public Function GetGlobalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim tMatrix As sMatrix
        Dim mEntL As sGMEntities

        mEntL = GetLocalMesh(inMeshPref)
        tMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        mEntL.Transform(tMatrix)
        mEntL.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return mEntL
    End Function
    Public Function GetLocalMesh(inMeshPref As cMeshPreferences) As sGMEntities
        Dim mEnt As New sGMEntities(0)
        Dim mCL1 As sCylinder
        Dim tG1 As sGMEntities
        Dim tG2 As sGMEntities
        Dim mPl1 As sPlateRectangle
        Dim tG4 As sGMEntities
        Dim mPl2 As sPlateRectangle

        ' The band's outer radius is PipeDia / 2 + ClampTh. A ClampWidth of zero or less skips the
        ' band.
        If Me.ClampWidth > 0 Then
            mCL1 = New sCylinder(PipeDia / 2 + ClampTh, New sPoint3D(0, 0, 0), New sPoint3D(ClampWidth, 0, 0))
            tG1 = mCL1.GetLocalMesh(inMeshPref, 0, 0)
            tG1.Move(0, 0, -ClampWidth / 2)
            mEnt.Add(tG1)
        End If

        ' Each flap is drawn only when its height is positive. The plate is turned 90° about Y and
        ' centred at PipeDia / 2 + height / 2 + ClampTh. Example: PipeDia 100, ClampTh 5, height
        ' 30 puts the centre at 70, spanning 55 to 85 from the band's outer radius 55 if the plate
        ' is centred on its origin.
        If UpFlapH > 0 Then
            mPl1 = New sPlateRectangle(ClampWidth, UpFlapH, ClampTh, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
            tG2 = mPl1.GetLocalMesh(inMeshPref)
            tG2.Transform(sMatrix.RotationY(System.Math.PI / 2))

            tG2.Move(0, PipeDia / 2 + UpFlapH / 2 + ClampTh, 0)
            mEnt.Add(tG2)
        End If

        ' The lower flap mirrors the upper one below the pipe, using DnFlapH and a negative Y.
        If DnFlapH > 0 Then
            mPl2 = New sPlateRectangle(ClampWidth, DnFlapH, ClampTh, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
            tG4 = mPl2.GetLocalMesh(inMeshPref)
            tG4.Transform(sMatrix.RotationY(System.Math.PI / 2))
            tG4.Move(0, -(PipeDia / 2 + DnFlapH / 2 + ClampTh), 0)
            mEnt.Add(tG4)
        End If

        Return mEnt
    End Function

End Structure

End Namespace
