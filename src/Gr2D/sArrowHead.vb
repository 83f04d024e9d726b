Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
'''   Describes Details Of Arrowheads 
''' </summary>
''' <remarks>
''' Are shown in terms of an XY Line:
'''     Y
'''     |__ X
''' </remarks>
Public Structure sArrowHead
  Public HeadType As eArrowHeadTypes
  Public Filled As Boolean 'True if the arrowhead is filled with a solid color
  ''' <summary>
  ''' A structure made without a constructor has ScaleX, ScaleY and Alive at 0/False.
  ''' </summary>
  Public ScaleX As Double   'Amount to scale the arrow in the X direction (so the arrow tail width is 2.0!) by default Arrowhead is scaled to a width of .5 and length 1 
  Public ScaleY As Double   'Amount to scale the arrow in the Y direction
  Public ShowLeader As Boolean    'True if a lead is displayed to the arrowhead. (this could move into sAnnotation to make sArrowHead a simple declaration of a type of arrowhead.
  Public Alive As Boolean  'Set to true by user if object has been initialized and is live
  Public Params As sParameterInTextSet        'Allow an arrowhead to be parametric as well

  Public Sub New(ByVal inType As eArrowHeadTypes)
    HeadType = inType
    Filled = True
    ScaleX = 1
    ScaleY = 1
    ShowLeader = True
    Alive = True
  End Sub

  Public Sub New(ByVal inType As eArrowHeadTypes, ByVal inSx As Double, ByVal inSy As Double)
    HeadType = inType
    Filled = True
    ScaleX = inSx
    ScaleY = inSy
    ShowLeader = True
    Alive = True
  End Sub

  ''' <summary>
  ''' inVars is 1-based. HeadType is tried first as a number, then as an enum name, then falls back
  ''' to Triangle. The other slots convert implicitly, so text that is not a Boolean or a number
  ''' throws.
  ''' </summary>
  Public Sub New(ByVal inVars() As String)
    Dim nMax As Double = inVars.GetUpperBound(0)
    If nMax > 0 Then
      Try
        HeadType = CInt(inVars(1))
      Catch Err1 As Exception
        Try
          HeadType = System.Enum.Parse(GetType(eArrowHeadTypes), (inVars(1)))
        Catch Err2 As Exception
          HeadType = eArrowHeadTypes.Triangle
        End Try
      End Try
    End If
    If nMax > 1 Then
      Filled = inVars(2)
    End If
    If nMax > 2 Then
      ScaleX = inVars(3)
    End If
    If nMax > 3 Then
      ScaleY = inVars(4)
    End If
    If nMax > 4 Then
      ShowLeader = inVars(5)
    End If
    Alive = True
  End Sub

  Public Sub FromAttrPairList(ByVal inList() As String)
    Try
      ' Any value that Enum.Parse rejects ends in Triangle through the Catch.
      Dim sVal = cXMLFile.FindStrAttrFromPairList(inList, "HeadType", "Arial")
      HeadType = System.Enum.Parse(GetType(eArrowHeadTypes), sVal)
    Catch Err As Exception
      HeadType = eArrowHeadTypes.Triangle
    End Try
    ' Unlike the constructors, a missing Filled attribute gives False.
    Filled = cXMLFile.FindBoolAttrFromPairList(inList, "Filled", False)
    ScaleX = cXMLFile.FindDblAttrFromPairList(inList, "Sx", 1.0)
    ScaleY = cXMLFile.FindDblAttrFromPairList(inList, "Sy", 1.0)
    ShowLeader = cXMLFile.FindBoolAttrFromPairList(inList, "Leader", True)
    Alive = True
  End Sub

  ''' <summary>
  ''' The attribute names must match those read by FromAttrPairList. Alive and Params are not
  ''' written.
  ''' </summary>
  Public Function WriteToXML(inTag As String, ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    inFile.WriteAttributeLine(inTag, inTabs, _
          "HeadType", (HeadType.ToString), _
          "Filled", (Filled.ToString), _
          "Sx", (ScaleX.ToString), _
          "Sy", (ScaleY.ToString), _
          "Leader", (ShowLeader.ToString))
  End Function

  ''' <summary>
  ''' Draws the head with its tip at inPt, pointing along inAngle (degrees). With inModelAngle the
  ''' angle is measured in model coordinates (counter-clockwise, y up); otherwise it is already a
  ''' device angle (clockwise, y down). The head is GetBasicArrowSize device units long times
  ''' ScaleX and half as wide times ScaleY; inPen and inBrush (or inColor when they are Nothing)
  ''' draw it.
  ''' </summary>
  Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, ByVal inPt As sPoint2D, _
                    ByVal inModelAngle As Boolean, ByVal inAngle As Double, ByVal inColor As System.Drawing.Color, _
                    ByVal inPen As System.Drawing.Pen, ByVal inBrush As System.Drawing.Brush)
    If HeadType = eArrowHeadTypes.None Then Exit Sub
    Dim aSize As Double = xApp.GetBasicArrowSize()
    Dim aLen As Double = aSize * ScaleX
    Dim aHalfW As Double = 0.25 * aSize * ScaleY
    Dim aAng As Double = inAngle * Math.PI / 180.0
    If inModelAngle Then aAng = -aAng
    Dim dx As Double = Math.Cos(aAng), dy As Double = Math.Sin(aAng)
    Dim tip As System.Drawing.PointF = inViewer.ProjectedToDevice(inPt)
    Dim aPen As System.Drawing.Pen = inPen
    If aPen Is Nothing Then aPen = New System.Drawing.Pen(inColor)
    Select Case HeadType
      Case eArrowHeadTypes.Tick
        ' A slash through the point at 45 degrees to the line.
        Dim tx As Double = (dx - dy) * 0.5 * aLen / Math.Sqrt(2.0), ty As Double = (dy + dx) * 0.5 * aLen / Math.Sqrt(2.0)
        inPaper.DrawLine(aPen, CSng(tip.X - tx), CSng(tip.Y - ty), CSng(tip.X + tx), CSng(tip.Y + ty))
      Case Else
        Dim bx As Double = tip.X - aLen * dx, by As Double = tip.Y - aLen * dy
        Dim pts() As System.Drawing.PointF = {tip, _
          New System.Drawing.PointF(CSng(bx - aHalfW * dy), CSng(by + aHalfW * dx)), _
          New System.Drawing.PointF(CSng(bx + aHalfW * dy), CSng(by - aHalfW * dx))}
        If HeadType = eArrowHeadTypes.Simple Then
          inPaper.DrawLine(aPen, pts(0), pts(1))
          inPaper.DrawLine(aPen, pts(0), pts(2))
        Else
          If Filled Then
            Dim aBrush As System.Drawing.Brush = inBrush
            If aBrush Is Nothing Then aBrush = New System.Drawing.SolidBrush(inColor)
            inPaper.FillPolygon(aBrush, pts)
            If inBrush Is Nothing Then aBrush.Dispose()
          End If
          inPaper.DrawPolygon(aPen, pts)
        End If
    End Select
    If inPen Is Nothing Then aPen.Dispose()
  End Sub

End Structure


End Namespace
