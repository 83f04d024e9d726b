Namespace Gr3D
Partial Public Structure sGMPath
    ''' <summary>
    ''' Takes the points of a 2D polyline or polygon, in order from index 1; a point's W becomes
    ''' its Z. Any other entity leaves the path as it is.
    ''' </summary>
    Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
        Dim tPts() As sPoint3D = PointsOf2D(inEnt)
        If tPts Is Nothing Then Return
        Me.Points = tPts
        Me.IsAlive = True
    End Sub
    ''' <summary>
    ''' The points of a 2D polyline or polygon as 3D points from index 1, a point's W becoming its
    ''' Z; Nothing for any other entity. Used by sGMPath and sGMPolygon.
    ''' </summary>
    Friend Shared Function PointsOf2D(ByVal inEnt As Gr2D.iGraphicEntity2D) As sPoint3D()
        Dim tPts As Gr2D.cPoints2D = Nothing
        If TypeOf inEnt Is Gr2D.cPolyLine2D Then tPts = DirectCast(inEnt, Gr2D.cPolyLine2D).Points
        If TypeOf inEnt Is Gr2D.cPolygon2D Then tPts = DirectCast(inEnt, Gr2D.cPolygon2D).Points
        If tPts Is Nothing Then Return Nothing
        Dim tOut(tPts.Count) As sPoint3D
        For i As Integer = 1 To tPts.Count
            tOut(i) = New sPoint3D(tPts.Points(i))
        Next
        Return tOut
    End Function
End Structure
End Namespace
