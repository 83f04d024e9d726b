Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Module mPipingMeshing
    ''' <summary>
    ''' A straight pipe along +X, from inOffset1 to inL - inOffset2, with inMeshPref.NPipeXSDiv
    ''' divisions round and NLineDiv along.
    ''' </summary>
    Function GetPipeMeshAlongX(inL As Double, inOffset1 As Double, inOffset2 As Double, inDia As Double, inMeshPref As cMeshPreferences) As sGMEntities
        Dim nL As Integer = Math.Max(1, inMeshPref.NLineDiv)
        Dim C(nL + 1), U(nL + 1), V(nL + 1) As sPoint3D
        Dim R(nL + 1) As Double
        For i As Integer = 1 To nL + 1
            C(i) = New sPoint3D(inOffset1 + (inL - inOffset1 - inOffset2) * (i - 1) / nL, 0, 0)
            U(i) = New sPoint3D(0, 1, 0)
            V(i) = New sPoint3D(0, 0, 1)
            R(i) = inDia / 2
        Next
        Return MeshSweptCircle(C, U, V, R, 0, 360, inMeshPref.NPipeXSDiv, False, inMeshPref)
    End Function
    ''' <summary>
    ''' A pipe bent about the origin in the XY plane, from inAng1 to inAng2 (degrees, counter-
    ''' clockwise from +X) in inNSeg segments. The caller moves it to the arc centre (inCX, inCY).
    ''' </summary>
    Function GetCurvedPipeMeshinXY(inDia As Double, inR As Double, inCX As Double, inCY As Double, inAng1 As Double, inAng2 As Double, inNSeg As Integer, inMeshPref As cMeshPreferences) As sGMEntities
        Dim nS As Integer = Math.Max(1, inNSeg)
        Dim C(nS + 1), U(nS + 1), V(nS + 1) As sPoint3D
        Dim R(nS + 1) As Double
        For i As Integer = 1 To nS + 1
            Dim a As Double = DegToRad(inAng1 + (inAng2 - inAng1) * (i - 1) / nS)
            U(i) = New sPoint3D(Math.Cos(a), Math.Sin(a), 0)
            C(i) = New sPoint3D(inR * U(i).X, inR * U(i).Y, 0)
            V(i) = New sPoint3D(0, 0, 1)
            R(i) = inDia / 2
        Next
        Return MeshSweptCircle(C, U, V, R, 0, 360, inMeshPref.NPipeXSDiv, False, inMeshPref)
    End Function

#Region "Sweep and grid meshing"
    ''' <summary>
    ''' Sweeps a circle (or the part of it from inPhi1 to inPhi2 degrees) along the stations
    ''' inC(1..n): station i has radius inR(i) in the plane of the unit vectors inU(i), inV(i). The
    ''' vertex normals point away from the axis (toward it with inInward) and lean with the taper.
    ''' </summary>
    Friend Function MeshSweptCircle(inC() As sPoint3D, inU() As sPoint3D, inV() As sPoint3D, inR() As Double,
                                    inPhi1 As Double, inPhi2 As Double, inNPhi As Integer, inInward As Boolean,
                                    inMeshPref As cMeshPreferences) As sGMEntities
        Dim nS As Integer = UBound(inC)
        Dim nP As Integer = Math.Max(3, inNPhi)
        If (inPhi2 - inPhi1) < 360 Then nP = Math.Max(1, inNPhi)
        Dim Pts(nS, nP + 1), Nrm(nS, nP + 1) As sPoint3D
        For i As Integer = 1 To nS
            Dim i1 As Integer = Math.Max(1, i - 1), i2 As Integer = Math.Min(nS, i + 1)
            Dim tT As sPoint3D = VSub(inC(i2), inC(i1))
            Dim tLen As Double = VLen(tT)
            Dim tSlope As Double = 0
            If tLen > 0 Then
                tT = VScale(tT, 1 / tLen)
                tSlope = (inR(i2) - inR(i1)) / tLen
            End If
            For j As Integer = 1 To nP + 1
                Dim f As Double = DegToRad(inPhi1 + (inPhi2 - inPhi1) * (j - 1) / nP)
                Dim tD As sPoint3D = VAdd(VScale(inU(i), Math.Cos(f)), VScale(inV(i), Math.Sin(f)))
                Pts(i, j) = VAdd(inC(i), VScale(tD, inR(i)))
                Nrm(i, j) = VUnit(VSub(tD, VScale(tT, tSlope)))
                If inInward Then Nrm(i, j) = VScale(Nrm(i, j), -1)
            Next
        Next
        Return MeshPointGrid(Pts, Nrm, inMeshPref)
    End Function
    ''' <summary>
    ''' Two triangles per grid cell (1-based in both directions), each wound counter-clockwise
    ''' seen from the side its vertex normals point to. Cells that collapse to a line are skipped.
    ''' </summary>
    Friend Function MeshPointGrid(inPts(,) As sPoint3D, inNrm(,) As sPoint3D, inMeshPref As cMeshPreferences) As sGMEntities
        Dim ents As New sGMEntities(0)
        For i As Integer = 1 To UBound(inPts, 1) - 1
            For j As Integer = 1 To UBound(inPts, 2) - 1
                AddGridTriangle(ents, inPts(i, j), inPts(i + 1, j), inPts(i + 1, j + 1), inNrm(i, j), inNrm(i + 1, j), inNrm(i + 1, j + 1), inMeshPref)
                AddGridTriangle(ents, inPts(i, j), inPts(i + 1, j + 1), inPts(i, j + 1), inNrm(i, j), inNrm(i + 1, j + 1), inNrm(i, j + 1), inMeshPref)
            Next
        Next
        Return ents
    End Function
    Private Sub AddGridTriangle(ByRef inEnts As sGMEntities, p1 As sPoint3D, p2 As sPoint3D, p3 As sPoint3D,
                                n1 As sPoint3D, n2 As sPoint3D, n3 As sPoint3D, inMeshPref As cMeshPreferences)
        Dim tF As sPoint3D = VCross(VSub(p2, p1), VSub(p3, p1))
        If VLen(tF) <= 0.000000000001 * (VLen(VSub(p2, p1)) + VLen(VSub(p3, p1))) ^ 2 Then Return
        Dim tri As sGMTriangle
        If VDot(tF, VAdd(VAdd(n1, n2), n3)) >= 0 Then
            tri = New sGMTriangle(p1, p2, p3, n1, n2, n3)
        Else
            tri = New sGMTriangle(p1, p3, p2, n1, n3, n2)
        End If
        If inMeshPref IsNot Nothing Then
            tri.ParentType = inMeshPref.ParentType
            tri.ParentID = inMeshPref.ParentID
        End If
        inEnts.Add(tri)
    End Sub
    ''' <summary>
    ''' Adds a flat triangle whose normal faces the side of inHint.
    ''' </summary>
    Friend Sub AddFlatTriangle(ByRef inEnts As sGMEntities, p1 As sPoint3D, p2 As sPoint3D, p3 As sPoint3D,
                               inHint As sPoint3D, inMeshPref As cMeshPreferences)
        Dim tN As sPoint3D = VCross(VSub(p2, p1), VSub(p3, p1))
        If VLen(tN) = 0 Then Return
        tN = VUnit(tN)
        If VDot(tN, inHint) < 0 Then tN = VScale(tN, -1)
        AddGridTriangle(inEnts, p1, p2, p3, tN, tN, tN, inMeshPref)
    End Sub
    ''' <summary>
    ''' A surface of revolution about Z: the profile point k sits at radius inRad(k), height
    ''' inZ(k), with profile normal (inNR(k), inNZ(k)); it is swept from inAng1 to inAng2 degrees.
    ''' </summary>
    Friend Function MeshRevolvedProfile(inRad() As Double, inZ() As Double, inNR() As Double, inNZ() As Double,
                                        inAng1 As Double, inAng2 As Double, inNDiv As Integer, inMeshPref As cMeshPreferences) As sGMEntities
        Dim nK As Integer = UBound(inRad)
        Dim nA As Integer = Math.Max(1, inNDiv)
        Dim Pts(nA + 1, nK), Nrm(nA + 1, nK) As sPoint3D
        For i As Integer = 1 To nA + 1
            Dim a As Double = DegToRad(inAng1 + (inAng2 - inAng1) * (i - 1) / nA)
            Dim cA As Double = Math.Cos(a), sA As Double = Math.Sin(a)
            For k As Integer = 1 To nK
                Pts(i, k) = New sPoint3D(inRad(k) * cA, inRad(k) * sA, inZ(k))
                Nrm(i, k) = VUnit(New sPoint3D(inNR(k) * cA, inNR(k) * sA, inNZ(k)))
            Next
        Next
        Return MeshPointGrid(Pts, Nrm, inMeshPref)
    End Function
    ''' <summary>
    ''' A flat or conical ring between radius inR1 at height inZ1 and inR2 at inZ2, facing +Z
    ''' (or -Z with inDown), in inNDiv divisions round.
    ''' </summary>
    Friend Function MeshAnnulus(inR1 As Double, inZ1 As Double, inR2 As Double, inZ2 As Double, inNDiv As Integer,
                                inDown As Boolean, inMeshPref As cMeshPreferences) As sGMEntities
        Dim tS As Double = If(inDown, -1.0, 1.0)
        Dim tK As Double = 0
        If inR2 <> inR1 Then tK = (inZ2 - inZ1) / (inR2 - inR1)
        Dim nR() As Double = {0, -tK * tS, -tK * tS}
        Dim nZ() As Double = {0, tS, tS}
        Return MeshRevolvedProfile(New Double() {0, inR1, inR2}, New Double() {0, inZ1, inZ2}, nR, nZ, 0, 360, Math.Max(3, inNDiv), inMeshPref)
    End Function
    ''' <summary>
    ''' A band of radius inR from inZ1 to inZ2 about Z, facing out (or in with inInward).
    ''' </summary>
    Friend Function MeshBand(inR As Double, inZ1 As Double, inZ2 As Double, inNDiv As Integer, inInward As Boolean,
                             inMeshPref As cMeshPreferences) As sGMEntities
        Dim tS As Double = If(inInward, -1.0, 1.0)
        Return MeshRevolvedProfile(New Double() {0, inR, inR}, New Double() {0, inZ1, inZ2}, New Double() {0, tS, tS}, New Double() {0, 0, 0}, 0, 360, Math.Max(3, inNDiv), inMeshPref)
    End Function
    ''' <summary>
    ''' A cone (or cylinder) along +Z from radius inR1 at z = 0 to inR2 at z = inL, with inNT
    ''' divisions round and inNL along.
    ''' </summary>
    Friend Function MeshConeAlongZ(inR1 As Double, inR2 As Double, inL As Double, inNT As Integer, inNL As Integer,
                                   inInward As Boolean, inMeshPref As cMeshPreferences) As sGMEntities
        Dim nL As Integer = Math.Max(1, inNL)
        Dim C(nL + 1), U(nL + 1), V(nL + 1) As sPoint3D
        Dim R(nL + 1) As Double
        For i As Integer = 1 To nL + 1
            C(i) = New sPoint3D(0, 0, inL * (i - 1) / nL)
            U(i) = New sPoint3D(1, 0, 0)
            V(i) = New sPoint3D(0, 1, 0)
            R(i) = inR1 + (inR2 - inR1) * (i - 1) / nL
        Next
        Return MeshSweptCircle(C, U, V, R, 0, 360, inNT, inInward, inMeshPref)
    End Function
    ''' <summary>
    ''' The half of a pipe of radius inR along X from inX1 to inX2 that lies on the +Y side.
    ''' </summary>
    Friend Function MeshHalfPipeAlongX(inR As Double, inX1 As Double, inX2 As Double, inNDiv As Integer, inMeshPref As cMeshPreferences) As sGMEntities
        Dim C() As sPoint3D = {Nothing, New sPoint3D(inX1, 0, 0), New sPoint3D(inX2, 0, 0)}
        Dim U() As sPoint3D = {Nothing, New sPoint3D(0, 0, 1), New sPoint3D(0, 0, 1)}
        Dim V() As sPoint3D = {Nothing, New sPoint3D(0, 1, 0), New sPoint3D(0, 1, 0)}
        Return MeshSweptCircle(C, U, V, New Double() {0, inR, inR}, 0, 180, inNDiv, False, inMeshPref)
    End Function
    ''' <summary>
    ''' The inner half of a bend joining a pipe along X (radius inR1, ending at x = inBendR) to one
    ''' along Y (radius inR2, ending at y = inBendR); the bend axis runs about (inBendR, inBendR)
    ''' and inNArc is its number of points.
    ''' </summary>
    Friend Function MeshCurvedHalfPipe(inR1 As Double, inR2 As Double, inBendR As Double, inNXS As Integer, inNArc As Integer,
                                       inMeshPref As cMeshPreferences) As sGMEntities
        Dim nA As Integer = Math.Max(2, inNArc)
        Dim C(nA), U(nA), V(nA) As sPoint3D
        Dim R(nA) As Double
        For i As Integer = 1 To nA
            Dim a As Double = DegToRad(270 - 90 * (i - 1) / (nA - 1))
            U(i) = New sPoint3D(Math.Cos(a), Math.Sin(a), 0)
            C(i) = New sPoint3D(inBendR + inBendR * U(i).X, inBendR + inBendR * U(i).Y, 0)
            V(i) = New sPoint3D(0, 0, 1)
            R(i) = inR1 + (inR2 - inR1) * (i - 1) / (nA - 1)
        Next
        Return MeshSweptCircle(C, U, V, R, 90, 270, inNXS, False, inMeshPref)
    End Function
    ''' <summary>
    ''' Point inK (1..inNArc) of the 90 degree arc of radius inBendR about (inBendR, inBendR) that
    ''' runs from (inBendR, 0) to (0, inBendR).
    ''' </summary>
    Friend Function BendArcPoint(inBendR As Double, inK As Integer, inNArc As Integer) As sPoint3D
        Dim a As Double = DegToRad(270 - 90 * (inK - 1) / Math.Max(1, inNArc - 1))
        Return New sPoint3D(inBendR + inBendR * Math.Cos(a), inBendR + inBendR * Math.Sin(a), 0)
    End Function
#End Region

#Region "Point arithmetic"
    Private Function VAdd(a As sPoint3D, b As sPoint3D) As sPoint3D
        Return New sPoint3D(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Function
    Private Function VSub(a As sPoint3D, b As sPoint3D) As sPoint3D
        Return New sPoint3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Function
    Private Function VScale(a As sPoint3D, s As Double) As sPoint3D
        Return New sPoint3D(a.X * s, a.Y * s, a.Z * s)
    End Function
    Private Function VCross(a As sPoint3D, b As sPoint3D) As sPoint3D
        Return New sPoint3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
    End Function
    Private Function VDot(a As sPoint3D, b As sPoint3D) As Double
        Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
    End Function
    Private Function VLen(a As sPoint3D) As Double
        Return Math.Sqrt(VDot(a, a))
    End Function
    Private Function VUnit(a As sPoint3D) As sPoint3D
        Dim l As Double = VLen(a)
        If l = 0 Then Return a
        Return VScale(a, 1 / l)
    End Function
#End Region
End Module
End Namespace
