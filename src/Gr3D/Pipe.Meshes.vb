Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sPipeCross
    ''' <summary>
    ''' The inner half of the bend between the +X and +Y branches: pipe diameter inDia, bend radius
    ''' inRad about (inRad, inRad), inNXS divisions over the half section and inNArc arc points.
    ''' </summary>
    Function GetMeshForCurvedHalfPipe(ByVal inDia As Double, ByVal inRad As Double, ByVal inNXS As Integer, ByVal inNArc As Integer,
                                      ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshCurvedHalfPipe(inDia / 2, inDia / 2, inRad, inNXS, inNArc, inMeshPref)
    End Function
    ''' <summary>
    ''' The flat corner between the +X axis, the bend arc and the +Y axis at z = 0, as a fan of 6
    ''' triangles from the origin. It faces +Z when inCCW, else -Z.
    ''' </summary>
    Function GetMeshFor90DegArcCorner6Points(ByVal inRad As Double, ByVal inMeshPref As cMeshPreferences, ByVal inCCW As Boolean) As sGMEntities
        Dim loMesh As New sGMEntities(0)
        Dim loHint As New sPoint3D(0, 0, If(inCCW, 1.0, -1.0))
        For k As Integer = 1 To 6
            mPipingMeshing.AddFlatTriangle(loMesh, New sPoint3D(0, 0, 0), mPipingMeshing.BendArcPoint(inRad, k, 7),
                                           mPipingMeshing.BendArcPoint(inRad, k + 1, 7), loHint, inMeshPref)
        Next
        Return loMesh
    End Function
End Structure

Partial Public Structure sPipeTeeUnEqual
    ''' <summary>
    ''' The inner half of the bend from the run (+X end, diameter inPipeDia) to the branch (+Y end,
    ''' diameter inBranchDia), its radius narrowing evenly along the bend.
    ''' </summary>
    Function GetMeshForCurvedHalfPipe(ByVal inBranchDia As Double, ByVal inPipeDia As Double, ByVal inRad As Double,
                                      ByVal inNXS As Integer, ByVal inNArc As Integer, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshCurvedHalfPipe(inPipeDia / 2, inBranchDia / 2, inRad, inNXS, inNArc, inMeshPref)
    End Function
    ''' <summary>
    ''' The top and bottom pieces on the +Y side between the run's crest lines, the two bend arcs
    ''' and the branch's crest line: fans from the centre of the run's crest (z = ±inPipeDia / 2)
    ''' to the arc, whose height follows the bend's radius.
    ''' </summary>
    Function GetMeshForMidParts(ByVal inBranchDia As Double, ByVal inPipeDia As Double, ByVal inRad As Double,
                                ByVal inNXS As Integer, ByVal inNArc As Integer, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As New sGMEntities(0)
        Dim nA As Integer = Math.Max(2, inNArc)
        For Each sx As Double In New Double() {1, -1}
            For Each sz As Double In New Double() {1, -1}
                Dim loC As New sPoint3D(0, 0, sz * inPipeDia / 2)
                Dim loHint As New sPoint3D(0, 0, sz)
                For k As Integer = 1 To nA - 1
                    Dim loP1 As sPoint3D = mPipingMeshing.BendArcPoint(inRad, k, nA)
                    Dim loP2 As sPoint3D = mPipingMeshing.BendArcPoint(inRad, k + 1, nA)
                    loP1.X *= sx
                    loP2.X *= sx
                    loP1.Z = sz * (inPipeDia + (inBranchDia - inPipeDia) * (k - 1) / (nA - 1)) / 2
                    loP2.Z = sz * (inPipeDia + (inBranchDia - inPipeDia) * k / (nA - 1)) / 2
                    mPipingMeshing.AddFlatTriangle(loMesh, loC, loP1, loP2, loHint, inMeshPref)
                Next
            Next
        Next
        Return loMesh
    End Function
    ''' <summary>
    ''' The +Y half of the run from x = -BendRadius to +BendRadius, inNXS divisions over the half
    ''' section.
    ''' </summary>
    Function GetMeshForHalfPipe(ByVal inNXS As Integer) As sGMEntities
        Return mPipingMeshing.MeshHalfPipeAlongX(PipeDia / 2, -BendRadius, BendRadius, inNXS, Nothing)
    End Function
End Structure

Partial Public Structure sPipeHalfClamp
    ''' <summary>
    ''' The strap: the +Y half of a pipe along X, inLength long and centred on the origin, at the
    ''' middle of the clamp's thickness round the pipe.
    ''' </summary>
    Function GetMeshForHalfPipe(ByVal inNXS As Integer, ByVal inLength As Double) As sGMEntities
        Return mPipingMeshing.MeshHalfPipeAlongX(PipeDia / 2 + ClampTh / 2, -inLength / 2, inLength / 2, inNXS, Nothing)
    End Function
End Structure
End Namespace
