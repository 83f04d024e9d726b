' Builds surface meshes (sGMEntities) for 3D solids: a spherical dome, a ribbed pedestal, a
' spring, a thick-walled pipe and a wheel. A GetLocalMesh builds the shape in its own frame,
' mostly along +Z from the origin, often by meshing other primitives (cones, plate disks,
' rectangles, a pipe bend, cylinders) and moving, rotating and collecting their pieces. Where a
' GetGlobalMesh exists, it takes that local mesh, rotates global Z onto the Pt1→Pt2 direction and
' then moves it to Pt1. Mesh density and element type come from the cMeshPreferences passed down
' to every primitive.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
''' <summary>
''' Holds only a radius and a centre point Pt1; no mesh is built for it here.
''' </summary>
Public Structure sSphere
    Public Radius As Double
    Public Pt1 As sPoint3D
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inRad As Double, ByVal inPt1 As sPoint3D)
        Radius = inRad
        Pt1 = inPt1
    End Sub
End Structure
''' <summary>
''' A spherical band between arc angles AngY1 and AngY2, swept about Z from AngZ1 to AngZ2; angles
''' are in the same units as the 360 set for a full turn.
''' </summary>
Public Structure sSphericalDome
    Public Dia As Double
    Public AngY1, AngY2, AngZ1, AngZ2 As Double
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inDia As Double, ByVal inAngY1 As Double, ByVal inAngY2 As Double)
        Dia = inDia
        AngY1 = inAngY1
        AngY2 = inAngY2
        ' The constructor always asks for a full 360 turn about Z; other sweeps need AngZ1 and
        ' AngZ2 set after construction.
        AngZ1 = 0
        AngZ2 = 360
    End Sub
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, Optional ByVal inReverseDirCos As Boolean = False) As sGMEntities
        Dim myR As Double = Me.Dia / 2.0
        ' Division counts are fixed here and do not come from inMeshPref: 16 steps along the arc,
        ' 32 around Z, e.g. 360 / 32 = 11.25 per step.
        Dim nPY As Integer = 16
        Dim nPZ As Integer = 32
        Dim myDAngZ As Double = (Me.AngZ2 - Me.AngZ1) / nPZ
        Dim myYZPts() As sPoint3D = mPipingMeshing.GenPathCircleArcXY(myR, Me.AngY1, Me.AngY2, nPY)
        'swap y to z
        For i As Integer = 1 To myYZPts.GetUpperBound(0)
            With myYZPts(i)
                .Z = .Y
                .Y = 0
            End With
        Next
        Dim myYZLines() As sGMLine = mPipingMeshing.ConvertPointsToLines(myYZPts)
        Dim myEnts As New sGMEntities(0)
        Dim nLns As Integer = myYZLines.GetUpperBound(0)
        For i As Integer = 1 To nLns
            ' Each arc segment is swept around Z into its own ring of faces, which is appended to
            ' the result.
            Dim mySurfZEnts As sGMEntities = mPipingMeshing.ExtrudeLineToAreaMeshInPolarZ(myYZLines(i), Me.AngZ1, Me.AngZ2, myDAngZ, inMeshPref.MeshEtityType, True, False)
            Select Case inMeshPref.MeshEtityType
                Case eMeshEnitityTypes.GMTRIANGLE, eMeshEnitityTypes.GMTRIANGLEMT
                    Dim nEnts As Integer = mySurfZEnts.Count
                    For j As Integer = 1 To nEnts
                        Dim myTri As sGMTriangle = mySurfZEnts.Items(j)
                        ' The sphere is centred at the origin, so each vertex position,
                        ' normalised, is the outward surface normal, giving smooth shading. Only
                        ' triangle element types get these normals.
                        myTri.N1 = myTri.Pt1
                        myTri.N2 = myTri.Pt2
                        myTri.N3 = myTri.Pt3
                        myTri.N1.Normalize()
                        myTri.N2.Normalize()
                        myTri.N3.Normalize()
                        mySurfZEnts.Items(j) = myTri
                    Next
            End Select

            myEnts.Add(mySurfZEnts)
        Next
        Return myEnts
    End Function
End Structure
''' <summary>
''' Radial rib plates fanned around the X axis plus a plate disk, built along X and then turned to
''' stand along Z.
''' </summary>
Public Structure sSphericalPedestal
    Public H1, W1, Ang1 As Double
    Public T1, T2, R1, R2, R3 As Double
    Public DMesh As Double
    Public Params As sParameterInTextSet
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, Optional ByVal inReverseDirCos As Boolean = False) As sGMEntities
        ' Rib count is CInt(360 / Ang1), e.g. Ang1 = 30 gives nO = 13 and 12 ribs at 0, 30, …,
        ' 330. Ang1 must be nonzero: 360 / 0 is infinite and CInt throws an OverflowException.
        Dim nO As Integer = CInt(360 / Ang1) + 1
        Dim myEnt As New sGMEntities(0)
        For i As Integer = 1 To nO - 1
            Dim myRotX As Double = (i - 1) * Ang1 / xApp.PI180 'rotation in rad
            Dim myE As sGMEntities
            ' Each rib is meshed at the origin, shifted H1 / 2 along X and R2 out along Y, then
            ' rotated about X, so every rib sits at distance R2 from the axis.
            Dim BRect As New sPlateRectangle(H1, W1, T1, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 0), 0)
            myE = BRect.GetLocalMesh(inMeshPref)
            myE.Move(H1 / 2, Me.R2, 0)
            myE.Transform(sMatrix.RotationX(myRotX))
            myEnt.Add(myE)
        Next
        Dim myGE As sGMEntities
        ' The disk takes its inner size from R2 less 0.6 of the rib width, and it is meshed in
        ' place with its global mesh since it is given a position at R1 on X.
        Dim myPD As New sPlateDisk(R3 * 2, (R2 - 0.6 * W1) * 2, Me.T2, New sPoint3D(0, 0, 0), New sPoint3D(R1, 0, 0), Me.H1)
        myGE = myPD.GetGlobalMesh(inMeshPref)
        myEnt.Add(myGE)
        ' Shifting back by H1 before rotating about Y by -90 degrees turns the X axis the pieces
        ' were built along onto the Z axis line.
        myEnt.Move(-Me.H1, 0, 0)
        Dim mymat As sMatrix = sMatrix.RotationY(-Math.PI / 2)
        myEnt.Transform(mymat)
        Return myEnt
    End Function
End Structure
Partial Public Structure sSpring
    Public Pitch As Double
    Public Radius As Double
    Public PipeDia As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public StartL As Double
    Public EndL As Double
    Public Offset1 As Double
    Public Offset2 As Double
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' This constructor leaves Offset1 and Offset2 at zero.
    ''' </summary>
    Public Sub New(ByVal inRad As Double, ByVal inPitch As Double, ByVal inL1 As Double, ByVal inL2 As Double, ByVal inPipeDia As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        Radius = inRad
        Pt1 = inPt1
        Pt2 = inPt2
        PipeDia = inPipeDia
        StartL = inL1
        EndL = inL2
        Pitch = inPitch
    End Sub
    Public Function DirVector() As sVector3
        Dim dirVec As sVector3 = sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3)
        dirVec.Normalize()
        Return dirVec
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' Rotation comes before the move because the matrix turns about the origin; moving first would
    ''' swing Pt1 away from its place.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim ent As sGMEntities = Me.GetLocalMesh(inMeshPref)
        Dim mat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(Me.DirVector)
        ent.Transform(mat)
        ent.Move(Me.Pt1.X, Me.Pt1.Y, Me.Pt1.Z)
        Return ent
    End Function
End Structure
Partial Public Structure sThickPipe
    ''' <summary>
    ''' A pipe whose inner and outer radii can differ at each end, giving a tapered wall.
    ''' </summary>
    Public InnerRad1, InnerRad2, OuterRad1, OuterRad2 As Double
    Public Pt1, Pt2 As sPoint3D
    Public Offset1 As Double
    Private myL As Double
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inInnerRad1 As Double, ByVal inInnerRad2 As Double, ByVal inOuterRad1 As Double, ByVal inOuterRad2 As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        InnerRad1 = inInnerRad1
        InnerRad2 = inInnerRad2
        OuterRad1 = inOuterRad1
        OuterRad2 = inOuterRad2
        Pt1 = inPt1
        Pt2 = inPt2
    End Sub
    Public Function Length() As Double
        Return sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3).Length
    End Function
    Public Function DirVector() As sVector3
        Dim dirVec As sVector3 = sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3)
        dirVec.Normalize()
        Return dirVec
    End Function
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim outGMSet As New sGMEntities(0)
        Dim myLocCone As sCone
        ' Inner and outer surfaces are separate cones over the same length; the inner one is
        ' meshed with the flag True and the outer with False.
        myLocCone = New sCone(Me.InnerRad1, Me.InnerRad2, Me.Pt1, Me.Pt2)
        outGMSet.Add(myLocCone.GetLocalMesh(inMeshPref, True))
        myLocCone = New sCone(Me.OuterRad1, Me.OuterRad2, Me.Pt1, Me.Pt2)
        outGMSet.Add(myLocCone.GetLocalMesh(inMeshPref, False))
        Dim inDiv As Integer = inMeshPref.NPipeXSDiv
        Dim DiskLocal As sGMEntities
        ' End rings are annuli from inner to outer diameter (twice each radius) at z = 0 and,
        ' after the move below, at z = Length, closing both ends.
        DiskLocal = Me.GetDiskFace(2 * Me.InnerRad1, 2 * Me.OuterRad1, 0, 0, inDiv, True, inMeshPref)
        outGMSet.Add(DiskLocal)
        DiskLocal = Me.GetDiskFace(2 * Me.InnerRad2, 2 * Me.OuterRad2, 0, 0, inDiv, False, inMeshPref)
        DiskLocal.Move(0, 0, Me.Length)
        outGMSet.Add(DiskLocal)
        Return outGMSet
    End Function
End Structure
''' <summary>
''' A hand wheel: a ring of pipe with spokes to a hub, on a rod running along the Pt1→Pt2 axis.
''' </summary>
Public Structure sWheel
    Public Radius As Double
    Public NSpoks As Integer
    Public RingDia As Double
    Public SpokDia As Double
    Public RodDia As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1, Offset2 As Double
    Public WheelAng As Double
    Public RodColor As Integer
    Public RingColor As Integer
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' This constructor leaves Offset1 and Offset2 at zero; WheelAng and both colours start at zero
    ''' under either constructor.
    ''' </summary>
    Public Sub New(ByVal inWheelDia As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inNSpoks As Integer, ByVal inRingPipeDia As Double, ByVal inRodDia As Double, ByVal inSpokDia As Double)
        Radius = inWheelDia / 2
        Pt1 = inPt1
        Pt2 = inPt2
        NSpoks = inNSpoks
        RingDia = inRingPipeDia
        SpokDia = inSpokDia
        RodDia = inRodDia
    End Sub
    Public Sub New(ByVal inWheelDia As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inNSpoks As Integer, ByVal inRingPipeDia As Double, ByVal inRodDia As Double, ByVal inSpokDia As Double, ByVal inOffset1 As Double, ByVal inOffset2 As Double)
        Radius = inWheelDia / 2
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
        Offset2 = inOffset2
        NSpoks = inNSpoks
        RingDia = inRingPipeDia
        SpokDia = inSpokDia
        RodDia = inRodDia
    End Sub
    Public Function DirVector() As sVector3
        Dim dirVec As sVector3 = sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3)
        dirVec.Normalize()
        Return dirVec
    End Function
    Public Function Length() As Double
        Return sVector3.Subtract(Me.Pt2.ToVector3, Me.Pt1.ToVector3).Length
    End Function
    ''' <summary>
    ''' The Offset1 move along Z comes before the rotation, so the rod starts Offset1 along the axis
    ''' from Pt1.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim glEnt As sGMEntities = Me.GetLocalMesh(inMeshPref)
        glEnt.Move(0, 0, Me.Offset1)
        Dim glMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(Me.DirVector)
        glEnt.Transform(glMat)
        glEnt.Move(Me.Pt1.X, Me.Pt1.Y, Me.Pt1.Z)
        Return glEnt
    End Function
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim myR As Double = Me.Radius
        Dim myLs As Double = Me.Length
        ' Rod length left after both offsets, e.g. Length 100, Offset1 10 and Offset2 5 give myl =
        ' 85; ring, hub and spokes all sit at z = myl.
        Dim myl As Double = myLs - Me.Offset2 - Me.Offset1
        Dim WheelEnt As New sGMEntities(0)
        Dim myMat As sMatrix = sMatrix.Identity
        ' A nonzero WheelAng, in degrees, tilts the wheel about Y.
        If (Me.WheelAng <> 0) Then
            myMat = sMatrix.RotationY(Common.xApp.DegToRad(Me.WheelAng))
        End If

        Dim myEnt As sGMEntities
        Dim myPOH As New sPipeBend(Me.RingDia, Me.Radius, 0, 360)
        myEnt = myPOH.GetLocalMesh(inMeshPref, inMeshPref.NCurveDiv, inMeshPref.NPipeXSDiv)
        If (Me.WheelAng <> 0) Then
            ' The lift of 4 * RodDia before rotating makes the ring pivot about a Y axis lying
            ' that far below it, not about its own centre.
            myEnt.Move(0, 0, 4 * Me.RodDia)
            myEnt.Transform(myMat)
        End If
        myEnt.Move(0, 0, myl)
        ' An Integer used as a condition is true for any nonzero value, so this matches the <> 0
        ' tests on RodColor; zero keeps the mesh's own colour.
        If (Me.RingColor) Then
            myEnt.AssignColor(Me.RingColor)
        End If
        WheelEnt.Add(myEnt)
        Dim myPD As sPlateDisk
        If Me.WheelAng <> 0 Then
            ' When tilted, the hub disk is longer (6 * RodDia) and is lifted 2 * RodDia before the
            ' same tilt, so it reaches up to the raised ring.
            myPD = New sPlateDisk(Me.RodDia, Me.RodDia * 1.5, Me.RodDia * 6)
            myEnt = myPD.GetLocalMesh(inMeshPref)
            myEnt.Move(0, 0, 2 * Me.RodDia)
            myEnt.Transform(myMat)
        Else
            myPD = New sPlateDisk(Me.RodDia, Me.RodDia * 1.5, Me.RodDia * 1.5)
            myEnt = myPD.GetLocalMesh(inMeshPref)
        End If
        myEnt.Move(0, 0, myl)
        If (Me.RingColor) Then
            myEnt.AssignColor(Me.RingColor)
        End If
        WheelEnt.Add(myEnt)
        ' A short disk at z = 0 forms the rod's base end, coloured with the rod colour.
        myPD = New sPlateDisk(Me.RodDia, Me.SpokDia, Me.SpokDia * 2)
        myEnt = myPD.GetLocalMesh(inMeshPref)
        If (Me.RodColor <> 0) Then myEnt.AssignColor(Me.RodColor)
        WheelEnt.Add(myEnt)
        Dim myC As sCylinder
        Dim myA As Double
        Dim myP1 As sPoint3D
        Dim myP2 As sPoint3D
        myC = New sCylinder(Me.RodDia / 2, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, myl))
        myEnt = myC.GetLocalMesh(inMeshPref, 0, 0)
        If (Me.RodColor <> 0) Then myEnt.AssignColor(Me.RodColor)
        WheelEnt.Add(myEnt)
        ' Spokes are spread evenly, e.g. NSpoks = 4 gives 0, 90, 180 and 270 degrees. With NSpoks
        ' = 0 the loop does not run and no spokes are made.
        myA = 2 * Math.PI / Me.NSpoks
        For i As Integer = 1 To Me.NSpoks
            Dim ang As Double = (i - 1) * myA
            ' Each spoke runs from the hub edge (radius 0.75 * RodDia) to the ring's centre line
            ' at Radius, as thick as 0.75 of the ring tube. Its ends are off the axis, so the
            ' cylinder is meshed in place with its global mesh.
            myC = New sCylinder(0.75 * Me.RingDia / 2, New sPoint3D((Me.RodDia * 1.5) * Math.Cos(ang) / 2, (Me.RodDia * 1.5) * Math.Sin(ang) / 2, 0), New sPoint3D(Me.Radius * Math.Cos(ang), Me.Radius * Math.Sin(ang), 0))
            myEnt = myC.GetGlobalMesh(inMeshPref, 0, 0)
            ' Spokes get the same lift and tilt as the ring so they stay joined to it.
            If (Me.WheelAng <> 0) Then
                myEnt.Move(0, 0, 4 * Me.RodDia)
                myEnt.Transform(myMat)
            End If
            myEnt.Move(0, 0, myl)
            If (Me.RingColor) Then
                myEnt.AssignColor(Me.RingColor)
            End If
            WheelEnt.Add(myEnt)
        Next
        Return WheelEnt
    End Function
End Structure
End Namespace
