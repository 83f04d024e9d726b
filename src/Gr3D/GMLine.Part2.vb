Namespace Gr3D
Partial Public Structure sGMPath
    ''' <summary>
    ''' Takes the points of a 2D polyline or polygon, in order from index 1; a point's W becomes
    ''' its Z. Any other entity leaves the path as it is.
    ''' </summary>
    Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
        Dim tPts As Gr2D.cPoints2D = Nothing
        If TypeOf inEnt Is Gr2D.cPolyLine2D Then tPts = DirectCast(inEnt, Gr2D.cPolyLine2D).Points
        If TypeOf inEnt Is Gr2D.cPolygon2D Then tPts = DirectCast(inEnt, Gr2D.cPolygon2D).Points
        If tPts Is Nothing Then Return
        ReDim Me.Points(tPts.Count)
        For i As Integer = 1 To tPts.Count
            Me.Points(i) = New sPoint3D(tPts.Points(i))
        Next
        Me.IsAlive = True
    End Sub
End Structure
End Namespace
