Option Explicit On
Option Strict On

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
'''<summary>
'''Class that defines a trapezoid aligned with the x and y axis. 
''' </summary>
'''<remarks>
'''Left edge of the trapezoid is vertical.  The top width can by set to zero
'''for a triangle.  Direction is determined by the signs of the BotWidth and TopWidth.
'''</remarks>
<cClassID("a5596b25-93e4-4a07-9546-d1800cfbf38c")> _
Public Class cTrapezoid2D
  ''' <summary>
  ''' Widths and offset may be negative to set direction. Only Height decides validity, so a
  ''' zero-height trapezoid counts as undefined.
  ''' </summary>
  Public BotWidth As Double
  Public TopWidth As Double
  Public TopOffset As Double
  Public Height As Double
  Public RefOrigin As sPoint2D
  '''<summary>
  ''' Default constructor that initializes the object as an invalid trapezoid (Height=Ycoord =0)
  '''</summary>
  Public Sub New()
    ' Chains to the Boolean constructor so RefOrigin is created. All sizes stay 0, so IsValid
    ' reports False.
    Me.New(True)
  End Sub
  '''<summary>
  ''' Constructor that initializes the object as an invalid trapezoid (Height=Ycoord =0)
  '''</summary>
  '''<param name="inDoInitialize"></param>
  Public Sub New(ByVal inDoInitialize As Boolean)
    RefOrigin = New sPoint2D()
  End Sub
  '''<summary>
  ''' Constructor for a trapezoid based on a basewidth ,heigth, topwidth and an offset of the 
  ''' top center from the center of the base.
  '''</summary>
  '''<param name="inBotW"></param>
  '''<param name="inH"></param>
  '''<param name="inTopOffset"></param>
  '''<param name="inTopW"></param>
  Public Sub New(ByVal inBotW As Double, ByVal inH As Double, ByVal inTopOffset As Double, ByVal inTopW As Double)
    ' RefOrigin is not assigned here, unlike in the other constructors.
    BotWidth = inBotW : TopWidth = inTopW : TopOffset = inTopOffset : Height = inH
  End Sub
  '''<summary>
  ''' Reports whether the trapezoid has been defined with a positive height.
  '''</summary>
  Public Function IsValid() As Boolean
    ' A zero or negative Height is invalid. The widths are not checked.
    If Height > 0.0# Then
      Return True
    Else
      Return False
    End If
  End Function
  '''<summary>
  ''' Creates a duplicate of the trapezoid.
  '''</summary>
  Public Function Duplicate() As cTrapezoid2D
    Dim lCopy As New cTrapezoid2D
    With lCopy
      .BotWidth = BotWidth
      .TopWidth = TopWidth : .TopOffset = TopOffset : .Height = Height
      .RefOrigin = RefOrigin
    End With
    Return lCopy
  End Function
End Class
End Namespace
