' Builds local-coordinate triangle meshes (sGMEntities) for pipe fittings: an equal and an unequal
' four-way cross, a half clamp with side flaps, and an unequal tee. The crosses and the tee
' generate one piece and then clone it. A half-turn about Y gives the opposite side. Cloning
' everything built so far and turning it half a revolution about X gives the lower half. The
' unequal cross creates a temporary sPipeTeeUnEqual only to call its curved-half and middle-part
' generators, so the two share that geometry. Straight runs come from sCylinder meshes, and clamp
' flaps and bases come from sPlateRectangle meshes that are rotated and then moved into place.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
Partial Public Structure sPipeCross
    ''' <summary>
    ''' Outer pipe diameter; half of it is the Z lift given to every corner piece below.
    ''' </summary>
    Public PipeDia As Double
    Public BendRadius As Double
    Public L1 As Double
    Public L2 As Double
    Public L3 As Double
    Public L4 As Double
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Only the diameter and bend radius are set; L1 to L4 and Params keep their default values.
    ''' </summary>
    Sub New(ByVal inDia As Double, ByVal inRad As Double)
        PipeDia = inDia
        BendRadius = inRad
    End Sub
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, _
                          ByVal inL1 As Double, ByVal inL2 As Double, ByVal inL3 As Double) As sGMEntities
        Dim loNDivArc As Integer = 7
        Dim loHalfPipe1 As sGMEntities
        Dim loHalfPipe2 As sGMEntities
        Dim loCorner2 As sGMEntities
        Dim loCount As Integer
        Dim loCorner1 As sGMEntities
        Dim loNDivXS As Integer = 16
        loCount = 0
        Dim loMesh As New sGMEntities(loCount)
        'The two curved halves of the pipe
        loHalfPipe1 = GetMeshForCurvedHalfPipe(PipeDia, BendRadius, 16, 7, inMeshPref)
        Dim loMat As sMatrix
        ' The rotation acts on the clone, leaving loHalfPipe1 as generated for the Add that
        ' follows.
        loHalfPipe2 = DirectCast(loHalfPipe1.Clone(), sGMEntities)
        loMat = sMatrix.RotationY(Math.PI)
        loHalfPipe2.Transform(loMat)
        loMesh.Add(loHalfPipe1)
        loMesh.Add(loHalfPipe2)
        'The corners
        loCorner1 = GetMeshFor90DegArcCorner6Points(BendRadius, inMeshPref, True)
        ' Lifting by PipeDia/2 puts the corner on the pipe surface side at +Z; with PipeDia 100
        ' the lift is 50.
        loCorner1.Move(0, 0, PipeDia / 2)
        loMesh.Add(loCorner1)
        loCorner2 = GetMeshFor90DegArcCorner6Points(BendRadius, inMeshPref, False)
        ' Corner 2 uses the opposite flag and is turned by -π about Y before it is lifted, so its
        ' lift still ends up at +Z.
        loMat = sMatrix.RotationY(-Math.PI)
        loCorner2.Transform(loMat)
        loCorner2.Move(0, 0, PipeDia / 2)
        loMesh.Add(loCorner2)
        ' The clone already carries its +PipeDia/2 lift, and loMat still holds the -π turn, so the
        ' copy goes to the -Z side with X negated; with PipeDia 100 its lift becomes -50.
        loCorner1 = DirectCast(loCorner1.Clone(), sGMEntities)
        loCorner1.Transform(loMat)
        loMesh.Add(loCorner1)
        loCorner2 = DirectCast(loCorner2.Clone(), sGMEntities)
        ' loMat is reset to +π, so the lifted corner 2 copy also flips to -Z, leaving two corners
        ' on each side of the XY plane.
        loMat = sMatrix.RotationY(Math.PI)
        loCorner2.Transform(loMat)
        loMesh.Add(loCorner2)
        'Mirror the whole top part to the bottom
        loCorner2 = DirectCast(loMesh.Clone(), sGMEntities)
        loMat = sMatrix.RotationX(Math.PI)
        loCorner2.Transform(loMat)
        loMesh.Add(loCorner2)
        Return loMesh
    End Function
End Structure
''' <summary>
''' Cross whose branch diameter differs from the run diameter; its geometry comes from the
''' unequal-tee generators.
''' </summary>
Public Structure sPipeCrossUnEqual
    Public PipeDia As Double
    Public BranchDia As Double
    Public BendRadius As Double
    Public Params As sParameterInTextSet
    Sub New(ByVal inDia1 As Double, ByVal inDia2 As Double, ByVal inRad As Double)
        PipeDia = inDia1
        BranchDia = inDia2
        BendRadius = inRad
    End Sub
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, _
                          ByVal inL1 As Double, ByVal inL2 As Double) As sGMEntities
        ' One more than the division count returned for a 90 degree curve; a result of 6 gives 7.
        Dim loNDivArc As Integer = inMeshPref.GetNCurveDiv(90) + 1
        Dim loHalfPipe1 As sGMEntities
        Dim loHalfPipe2 As sGMEntities
        Dim loCount As Integer
        ' Each generated piece spans half the cross-section. CInt rounds halves to even, so
        ' NPipeXSDiv 15 gives 8 and 13 gives 6.
        Dim loNDivXS As Integer = CInt(inMeshPref.NPipeXSDiv / 2)
        loCount = 0
        Dim loBottom As sGMEntities
        Dim loMesh As New sGMEntities(loCount)
        Dim loMid As sGMEntities
        ' The tee is only a carrier for its mesh helpers; note that BranchDia is passed before
        ' PipeDia in both calls.
        Dim loTee As New sPipeTeeUnEqual(PipeDia, BranchDia, BendRadius)
        'The two curved halves
        loHalfPipe1 = loTee.GetMeshForCurvedHalfPipe(BranchDia, PipeDia, BendRadius, loNDivXS, loNDivArc, inMeshPref)
        loMesh.Add(loHalfPipe1)
        loHalfPipe2 = DirectCast(loHalfPipe1.Clone(), sGMEntities)
        loHalfPipe2.Transform(sMatrix.RotationY(Math.PI))
        loMesh.Add(loHalfPipe2)
        'The middle parts
        loMid = loTee.GetMeshForMidParts(BranchDia, PipeDia, BendRadius, loNDivXS, loNDivArc, inMeshPref)
        loMesh.Add(loMid)
        'Mirror the whole top part to the bottom
        loBottom = DirectCast(loMesh.Clone(), sGMEntities)
        loBottom.Transform(sMatrix.RotationX(Math.PI))
        loMesh.Add(loBottom)
        Return loMesh
    End Function
End Structure
Partial Public Structure sPipeHalfClamp
    Public PipeDia As Double
    Public ClampWidth As Double
    Public ClampTh As Double
    Public FlapBase As Double
    Public FlapL As Double
    Public Params As sParameterInTextSet
    Sub New(ByVal inPipeDia As Double, ByVal inClampW As Double, ByVal inClampT As Double, _
            ByVal inFlapBase As Double, ByVal inFlapLength As Double)
        PipeDia = inPipeDia
        ClampWidth = inClampW
        ClampTh = inClampT
        FlapBase = inFlapBase
        FlapL = inFlapLength
    End Sub
    ''' <summary>
    ''' Each of the three parts is skipped when its size is zero or less, so all-zero sizes return
    ''' an empty mesh; inMeshPref only affects the plate parts.
    ''' </summary>
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As New sGMEntities(0)
        Dim loPipe As sGMEntities
        Dim loBaseMesh As sGMEntities
        Dim loBase As sPlateRectangle
        Dim loFlapMesh As sGMEntities
        Dim loFlapOffset As Double
        Dim loFlap As sPlateRectangle
        'The half pipe
        If ClampWidth > 0 Then
            ' Half pipe with 8 divisions and length ClampWidth, then a quarter-turn about Y.
            loPipe = GetMeshForHalfPipe(8, ClampWidth)
            loPipe.Transform(sMatrix.RotationY(Math.PI / 2))
            loMesh.Add(loPipe)
        End If
        'The flap bases on both sides
        If FlapBase > 0 Then
            ' Only GetLocalMesh is taken from this plate, so its Pt1, Pt2 and offset have no
            ' effect; the plate stays centred on the origin until it is moved.
            loBase = New sPlateRectangle(ClampWidth, FlapBase, ClampTh, _
                                         New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
            loBaseMesh = loBase.GetLocalMesh(inMeshPref)
            loBaseMesh.Transform(sMatrix.RotationX(Math.PI / 2))
            ' The X shift clears the pipe radius, half the base width and half the thickness;
            ' PipeDia 50, FlapBase 20 and ClampTh 4 give 25 + 10 + 2 = 37, and Y is dropped by
            ' FlapL.
            loBaseMesh.Move(PipeDia / 2 + FlapBase / 2 + ClampTh / 2, -FlapL, 0)
            loMesh.Add(loBaseMesh)
            ' The second base is regenerated rather than cloned; only the sign of its X shift
            ' differs.
            loBaseMesh = loBase.GetLocalMesh(inMeshPref)
            loBaseMesh.Transform(sMatrix.RotationX(Math.PI / 2))
            loBaseMesh.Move(-(PipeDia / 2 + FlapBase / 2 + ClampTh / 2), -FlapL, 0)
            loMesh.Add(loBaseMesh)
        End If
        'The flaps on both sides
        If FlapL > 0 Then
            ' The Y shift is -(loFlapOffset/2 + FlapL/2); with ClampTh 4 and FlapL 30 the offset
            ' is -1 and Y = -(-0.5 + 15) = -14.5.
            loFlapOffset = -ClampTh / 4
            loFlap = New sPlateRectangle(ClampWidth, FlapL, ClampTh, _
                                         New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 10), 0)
            loFlapMesh = loFlap.GetLocalMesh(inMeshPref)
            loFlapMesh.Transform(sMatrix.RotationY(Math.PI / 2))
            loFlapMesh.Move(PipeDia / 2, -(loFlapOffset / 2 + FlapL / 2), 0)
            loMesh.Add(loFlapMesh)
            loFlapMesh = loFlap.GetLocalMesh(inMeshPref)
            loFlapMesh.Transform(sMatrix.RotationY(Math.PI / 2))
            ' Mirror flap at -PipeDia/2, built the same way as the first.
            loFlapMesh.Move(-PipeDia / 2, -(loFlapOffset / 2 + FlapL / 2), 0)
            loMesh.Add(loFlapMesh)
        End If
        Return loMesh
    End Function
End Structure
''' <summary>
''' Holds data only; after New, L1 to L3 and Params stay at their defaults.
''' </summary>
Public Structure sPipeTee
    Public PipeDia As Double
    Public BendRadius As Double
    Public L1 As Double
    Public L2 As Double
    Public L3 As Double
    Public Params As sParameterInTextSet
    Sub New(ByVal inDia As Double, ByVal inRad As Double)
        PipeDia = inDia
        BendRadius = inRad
    End Sub
End Structure
Partial Public Structure sPipeTeeUnEqual
    Public PipeDia As Double
    Public BranchDia As Double
    Public BendRadius As Double
    Public Params As sParameterInTextSet
    Sub New(ByVal inDia1 As Double, ByVal inDia2 As Double, ByVal inRad As Double)
        PipeDia = inDia1
        BranchDia = inDia2
        BendRadius = inRad
    End Sub
    ''' <summary>
    ''' inLL, inLR and inLT are straight runs toward -X, +X and +Y; any that is zero or less is left
    ''' out.
    ''' </summary>
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, _
                          ByVal inLL As Double, ByVal inLR As Double, ByVal inLT As Double) As sGMEntities
        Dim loNDivArc As Integer = inMeshPref.GetNCurveDiv(90) + 1
        Dim loHalfPipe As sGMEntities
        Dim loCurve1 As sGMEntities
        Dim loCurve2 As sGMEntities
        Dim loCount As Integer
        ' Same division rules as the unequal cross; NPipeXSDiv 12 gives 6.
        Dim loNDivXS As Integer = CInt(inMeshPref.NPipeXSDiv / 2)
        loCount = 0
        Dim loMesh As New sGMEntities(loCount)
        'The two curved halves
        loCurve1 = GetMeshForCurvedHalfPipe(BranchDia, PipeDia, BendRadius, loNDivXS, loNDivArc, inMeshPref)
        loMesh.Add(loCurve1)
        Dim loMid As sGMEntities
        Dim loCylL As sCylinder
        Dim loCylR As sCylinder
        Dim loCylT As sCylinder
        loCurve2 = DirectCast(loCurve1.Clone(), sGMEntities)
        ' The clone is turned half a revolution about Y, giving the opposite curved half.
        loCurve2.Transform(sMatrix.RotationY(Math.PI))
        loMesh.Add(loCurve2)
        'The straight bottom half
        loHalfPipe = GetMeshForHalfPipe(loNDivXS)
        ' The straight half is turned half a revolution about X, mapping (x,y,z) to (x,-y,-z).
        loHalfPipe.Transform(sMatrix.RotationX(Math.PI))
        loMesh.Add(loHalfPipe)
        'The middle parts
        loMid = GetMeshForMidParts(BranchDia, PipeDia, BendRadius, loNDivXS, loNDivArc, inMeshPref)
        loMesh.Add(loMid)
        'The straight lengths
        If inLL > 0 Then
            ' The run ends BendRadius + inLL out along -X; BendRadius 30 and inLL 100 give an end
            ' point of (-130,0,0). GetGlobalMesh places the cylinder by its own points, so no Move
            ' is needed.
            loCylL = New sCylinder(PipeDia / 2, New sPoint3D(0, 0, 0), _
                                   New sPoint3D(-(BendRadius + inLL), 0, 0), BendRadius, 0)
            loMesh.Add(loCylL.GetGlobalMesh(inMeshPref, 0, 0))
        End If
        If inLR > 0 Then
            loCylR = New sCylinder(PipeDia / 2, New sPoint3D(0, 0, 0), _
                                   New sPoint3D(BendRadius + inLR, 0, 0), BendRadius, 0)
            loMesh.Add(loCylR.GetGlobalMesh(inMeshPref, 0, 0))
        End If
        If inLT > 0 Then
            ' The branch uses BranchDia/2 and runs along +Y.
            loCylT = New sCylinder(BranchDia / 2, New sPoint3D(0, 0, 0), _
                                   New sPoint3D(0, BendRadius + inLT, 0), BendRadius, 0)
            loMesh.Add(loCylT.GetGlobalMesh(inMeshPref, 0, 0))
        End If
        Return loMesh
    End Function
End Structure
End Namespace
