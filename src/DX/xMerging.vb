' Computes the signed area of a polygon whose vertices sit at indices 1 to UBound of the X array.
' It does this by summing a trapezoid strip under each edge, with each edge measured from the
' first vertex. A counterclockwise outline gives a negative total and a clockwise outline a
' positive one.
#If USE_DX_STUFF Then

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Imports SharpDX

Namespace DX

<cClassID("7bb73e2e-18e0-4f5c-866d-db17d95c6047")> _
Public Class xMerging

    Public Shared Function CalculateAreaForChecking(ByRef CordX() As Double, ByRef CordY() As Double) As Double

        Dim AreaTotal = 0.0R
        Dim X1, X2, Y1, Y2 As Double
        Dim Angle, AreaForT, AreaForRec, Length As Double
        Dim NEdges As Integer
        Dim i, J As Integer
        Dim Multip As Double

        NEdges = UBound(CordX)
        Multip = 1.0R

        ' The edge from the last vertex back to vertex 1 closes the outline. The unit square
        ' (0,0),(1,0),(1,1),(0,1) gives strips 0, 0, -1 and 0, for a total of -1. An upper bound
        ' of 0 skips the loop, and an upper bound of 1 gives a zero-length edge, so both return 0.
        For i = 1 To NEdges
            If i < NEdges Then
                X1 = CordX(i)
                Y1 = CordY(i)
                X2 = CordX(i + 1)
                Y2 = CordY(i + 1)
            Else
                X1 = CordX(i)
                Y1 = CordY(i)
                X2 = CordX(1)
                Y2 = CordY(1)
            End If

            X1 = X1 - CordX(1)
            Y1 = Y1 - CordY(1)
            X2 = X2 - CordX(1)
            Y2 = Y2 - CordY(1)
            Length = X2 - X1
            AreaForRec = Y1
            Angle = Y2 - Y1
            AreaForT = 0.5 * Length * Angle
            AreaForRec = Length * AreaForRec
            AreaTotal = AreaTotal + (AreaForT + AreaForRec) * Multip
        Next i

        Return AreaTotal

    End Function

End Class
End Namespace
#End If
