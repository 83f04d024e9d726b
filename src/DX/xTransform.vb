' Converts points between a global frame and a local frame given by an origin U and a 3 by 3
' matrix T. The columns of T hold the local X, Y and Z axes in global coordinates. FindTMatrix2
' builds that T for a member running from point i to point j, and the two transform routines apply
' T forward or as its transpose. All vectors and matrices are indexed from 1.
#If USE_DX_STUFF Then

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Imports SharpDX

Namespace DX

<cClassID("c99509c7-3732-4b21-93be-468ffdbcc55d")> _
Public Class xTransform

#Region "Transform"

    Public Shared Sub TransformPointGlobaltoLocal(ByVal Ux As Double, ByVal Uy As Double, ByVal UZ As Double, ByVal T As Double(,), ByVal gx As Double, ByVal gy As Double, ByVal gz As Double, ByRef x As Double, ByRef Y As Double, ByRef z As Double)

      Dim xp, ypp, zpp As Double
      ' Formulation Y = U + T ^ t * ( y - U => Y - U = T^t * (y-U)

      xp = gx - Ux
      ypp = gy - Uy
      zpp = gz - UZ

      ' Applies the transpose of T to the offset from U. With U at (1,2,0), g at (2,2,0), local X
      ' along global Y and local Y along negative global X, the offset (1,0,0) maps to local
      ' (0,-1,0).
      x = T(1, 1) * xp + T(2, 1) * ypp + T(3, 1) * zpp
      Y = T(1, 2) * xp + T(2, 2) * ypp + T(3, 2) * zpp
      z = T(1, 3) * xp + T(2, 3) * ypp + T(3, 3) * zpp

   End Sub

   Public Shared Sub TransformPointLocaltoGlobal(ByRef Ux As Double, ByRef Uy As Double, ByRef UZ As Double, ByRef T As Double(,),
                                                 ByRef x As Double, ByRef y As Double, ByRef Z As Double, ByRef gx As Double, ByRef gy As Double, ByRef gz As Double)

      Dim xp, ypp, zpp As Double

      ' All three sums go to temporaries before any output is written. So passing the same
      ' variables as both inputs and outputs still uses the original x, y and Z.
      xp = Ux + T(1, 1) * x + T(1, 2) * y + T(1, 3) * Z
      ypp = Uy + T(2, 1) * x + T(2, 2) * y + T(2, 3) * Z
      zpp = UZ + T(3, 1) * x + T(3, 2) * y + T(3, 3) * Z

      gx = xp
      gy = ypp
      gz = zpp

   End Sub

   Public Shared Function FindTMatrix2(ByVal xi As Double, ByVal yi As Double, ByVal zi As Double,
                                       ByVal xj As Double, ByVal yj As Double, ByVal zj As Double,
                                       ByVal Angle As Double, ByRef T As Double(,), ByVal LengthTol As Double) As Boolean

      Dim Length As Double
      Dim Success As Boolean = False
      Dim i As Integer
      Dim X(3) As Double
      Dim Y(3) As Double
      Dim Z(3) As Double
      Dim ZZ(3) As Double
      Dim jj As Double

      ' A failed call, or a length under LengthTol, returns False and leaves T unchanged. T must
      ' already be dimensioned to at least (3,3), because only its elements are written.
      If xMath.Vector(ZZ, Length, xi, yi, zi, xj, yj, zj) = False Then Return 0
      If Length < LengthTol Then Return False

      X(1) = (xj - xi) / Length
      X(2) = (yj - yi) / Length
      X(3) = (zj - zi) / Length

      ' When X lies along a global axis, fixed right-handed Y and Z axes are used. This matters
      ' for the two vertical cases, because the general branch derives Y from global Z and X, and
      ' that product vanishes when they are parallel.
      If Math.Abs(X(1) - 1.0R) < 0.00000001R Then
         Y(1) = 0.0R
         Y(2) = 1.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = 0.0R
         Z(3) = 1.0R
      ElseIf Math.Abs(X(1) + 1.0R) < 0.00000001R Then
         Y(1) = 0.0R
         Y(2) = -1.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = 0.0R
         Z(3) = 1.0R
      ElseIf Math.Abs(X(2) - 1.0R) < 0.00000001R Then
         Y(1) = -1.0R
         Y(2) = 0.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = 0.0R
         Z(3) = 1.0R
      ElseIf Math.Abs(X(2) + 1.0R) < 0.00000001R Then
         Y(1) = 1.0R
         Y(2) = 0.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = 0.0R
         Z(3) = 1.0R
      ElseIf Math.Abs(X(3) - 1.0R) < 0.00000001R Then
         Y(1) = 1.0R
         Y(2) = 0.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = 1.0R
         Z(3) = 0.0R
      ElseIf Math.Abs(X(3) + 1.0R) < 0.00000001R Then
         Y(1) = 1.0R
         Y(2) = 0.0R
         Y(3) = 0.0R
         Z(1) = 0.0R
         Z(2) = -1.0R
         Z(3) = 0.0R

      Else

         ZZ(1) = 0.0R
         ZZ(2) = 0.0R
         ZZ(3) = 1.0R

         jj = 0.000001R

         xMath.CrossProduct(ZZ, X, Y, jj)

         jj = 0.000001R
         xMath.CrossProduct(X, Y, Z, jj)

      End If

      For i = 1 To 3
         T(i, 1) = X(i)
         T(i, 2) = Y(i)
         T(i, 3) = Z(i)
      Next i

      Return True

   End Function

#End Region

End Class
End Namespace
#End If
