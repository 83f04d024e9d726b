' Defines two drawing entities for the iGraphicEntity2D interface. The first is an origin symbol
' that draws two labelled, perpendicular arrows from a reference line. The second is a value-type
' point that carries coordinates, a weight, a diameter and display tags. The symbol keeps its
' position and direction only in RefLine and hands move, rotate and scale to it, so the arrow tips
' are worked out fresh on each draw. The point changes its own fields in place, and because it is
' a Structure, every assignment copies it, so transforming a copy leaves the original untouched.
' Merge and pick tolerances come from xApp.App.Tol, and XML round trips go through cXMLFile.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common


Namespace Gr2D
''' <summary>
''' The symbol's location and X direction live entirely in RefLine. L1 and L2 are separate arrow
''' lengths, so the line's own length does not decide how long the arrows are drawn.
''' </summary>
<cClassIDAttribute("b558ce5c-1207-4609-b92b-4bb086d345be")>
Public Class sOriginSymbol : Implements iGraphicEntity2D, IComparable
  Public Cap1 As String
  Public Cap2 As String
  Public RefLine As cLine2D
  Public AxisType As eAxisTypes
  Public L1 As Double   'Length of X arrow
  Public L2 As Double   'Length of Y arrow
  Public DrawProps As sDrawProperties
  Public TextProps As sTextProperties
  Public DispTag As String
  ''' <summary>
  ''' ArSize1 is passed as both dimensions of the X arrow's triangle head, and ArSize2 does the same
  ''' for the Y arrow.
  ''' </summary>
  Public ArSize1 As Double = 1
  Public ArSize2 As Double = 1
  Public Alive As Boolean = True

  ''' <summary>
  ''' This shorter form labels the axes "X" and "Y" and uses the Cords axis type. The four
  ''' coordinates go straight into the cLine2D constructor in the order given.
  ''' </summary>
  Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inX1 As Double, ByVal inX2 As Double, ByVal inL1 As Double, ByVal inL2 As Double)
    RefLine = New cLine2D(inX0, inY0, inX1, inX2)
    L1 = inL1
    L2 = inL2
    Cap1 = "X"
    Cap2 = "Y"
    AxisType = eAxisTypes.Cords
  End Sub

  Public Sub New(ByVal inType As eAxisTypes, ByVal inCap1 As String, ByVal inCap2 As String, ByVal inX0 As Double,
                 ByVal inY0 As Double, ByVal inX1 As Double, ByVal inX2 As Double, ByVal inL1 As Double, ByVal inL2 As Double)
    RefLine = New cLine2D(inX0, inY0, inX1, inX2)
    L1 = inL1
    L2 = inL2
    AxisType = inType
    Cap1 = inCap1
    Cap2 = inCap2
  End Sub

  ''' <summary>
  ''' Draws the X arrow (length L1) along RefLine and the Y arrow (length L2) normal to it, both from
  ''' RefLine.Pt1, with Cap1 and Cap2 at their tips.
  ''' </summary>
  Public Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
    ' A dead symbol or one with no RefLine draws nothing. Every later step reads RefLine, so this
    ' check must come first.
    If Not Alive Or RefLine Is Nothing Then Exit Sub
    Dim Ang As Double = RefLine.AngleRad
    Dim P0 As sPoint2D = RefLine.Pt1
    Dim PX As New sPoint2D(P0.X + L1 * Math.Cos(Ang), P0.Y + L1 * Math.Sin(Ang))
    ' The Y tip is the X direction turned a quarter turn counterclockwise, (-sin, cos). For
    ' example, with Ang 0, P0 at (0,0), L1 2 and L2 3, PX is (2,0) and PY is (0,3).
    Dim PY As New sPoint2D(P0.X - L2 * Math.Sin(Ang), P0.Y + L2 * Math.Cos(Ang))
    Dim aPen As Pen = DrawProps.GetPen()
    Dim aBrush As Brush = DrawProps.GetBrush()
    inViewer.DrawArrow(inPaper, aPen, aBrush, P0, PX, New sArrowHead(eArrowHeadTypes.Triangle, ArSize1, ArSize1))
    inViewer.DrawArrow(inPaper, aPen, aBrush, P0, PY, New sArrowHead(eArrowHeadTypes.Triangle, ArSize2, ArSize2))
    inViewer.DrawTextAtPoint(inPaper, Cap1, TextProps, PX)
    inViewer.DrawTextAtPoint(inPaper, Cap2, TextProps, PY)
    ' The pen and brush are made fresh on each call and released only after both arrows have been
    ' drawn.
    aPen.Dispose() : aBrush.Dispose()
  End Sub
  ''' <summary>
  ''' Rotation changes only RefLine's direction. L1 and L2 keep their values, because the tips are
  ''' rebuilt from the angle at draw time.
  ''' </summary>
  Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
    RefLine.Rotate(inAngle)
  End Sub
  Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
    RefLine.Rotate(inCX, inCY)
  End Sub
  ''' <summary>
  ''' The X arrow length scales by inDx and the Y arrow length by inDy, apart from what scaling does
  ''' to RefLine itself. With inDx 2 and inDy 1, L1 doubles and L2 stays the same.
  ''' </summary>
  Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
    RefLine.Scale(inDx, inDy)
    L1 *= inDx
    L2 *= inDy
  End Sub
  Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
  End Sub
  Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
  End Function
  Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
  End Function
  Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  ''' <summary>
  ''' The symbol is rotated while still about the origin and only then moved to the line start.
  ''' Doing these in the other order would swing it around the origin after the move.
  ''' </summary>
  Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
    Rotate(-inLine.AngleDeg)
    Move(inLine.Pt1.X, inLine.Pt1.Y)
  End Sub
  ''' <summary>
  ''' This is the inverse of AlignFromOriginToLine, so the steps run in reverse order: first shift
  ''' the line start to the origin, then rotate by the opposite sign.
  ''' </summary>
  Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
    Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
    Rotate(inRefLine.AngleDeg)
  End Sub

  Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
  End Sub
  Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
  End Sub
  Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
    RefLine.Move(inDx, inDy)
  End Sub
  Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
  End Function
  Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
  End Sub
  Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
  End Function
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
  End Sub
  Public Property Tag As String Implements iGraphicEntity2D.Tag
    Get
      Return ""
    End Get
    Set(value As String)
    End Set
  End Property
  Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
    Get
      Return TextProps
    End Get
    Set(value As sTextProperties)
      TextProps = value
    End Set
  End Property
  Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
    Get
      Return Alive
    End Get
    Set(value As Boolean)
      Alive = value
    End Set
  End Property
  Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
    Get
      Return DrawProps
    End Get
    Set(ByVal inDrawProps As sDrawProperties)
      DrawProps = inDrawProps
    End Set
  End Property
  Public Property Edited As Boolean Implements iGraphicEntity2D.Edited
    Get
    End Get
    Set(ByVal inSet As Boolean)
    End Set
  End Property
  Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
    Get
    End Get
    Set(value As sArrowHead)
    End Set
  End Property
  Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
    Get
    End Get
    Set(value As sArrowHead)
    End Set
  End Property

  Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
  End Sub

  Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
    Get
      Return DispTag
    End Get
    Set(ByVal Value As String)
      DispTag = Value
    End Set
  End Property
  Function EntityType() As String Implements iGraphicEntity2D.EntityType
    Return ""
  End Function
  Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
  End Function
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
  End Sub
  Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
  End Function
End Class

''' <summary>
''' Being a Structure, a point passed ByVal or read from a property is a copy. Calls like Move or
''' Scale on such a copy do not change the stored point.
''' </summary>
Public Structure sPoint2D : Implements iGraphicEntity2D : Implements IComparable
  Public IDName As String
  Public X, Y As Double
  Public W As Double
  Public DrawProps As sDrawProperties
  Public Dia As Double
  Public Alive As Boolean
  Public DispTag As String
  Public Tag As String
  Public XMLTag As String
  Public OnArc As Boolean
  Private mArea As Double
  Public Params As sParameterInTextSet

  ''' <summary>
  ''' Index 0 of inVars is skipped: X comes from index 1 and Y from index 2. For example, {9, 3, 4}
  ''' gives X 3 and Y 4, while a two-element array sets only X. Alive is not set here, so it stays
  ''' False.
  ''' </summary>
  Sub New(ByVal inVars() As Double)
    Dim N As Double = inVars.GetUpperBound(0)
    If N > 0 Then X = inVars(1)
    If N > 1 Then Y = inVars(2)
  End Sub
  ''' <summary>
  ''' A live point at (inX, inY) carrying the value inW (0 when omitted).
  ''' </summary>
  Sub New(ByVal inX As Double, ByVal inY As Double, Optional ByVal inW As Double = 0)
    X = inX : Y = inY : W = inW
    Alive = True
  End Sub
  ''' <summary>
  ''' mArea and Params are not carried over, so the copy's Area is derived from Dia alone.
  ''' </summary>
  Public Function Duplicate() As sPoint2D
    Duplicate.IDName = IDName
    Duplicate.X = X
    Duplicate.Y = Y
    Duplicate.W = W
    Duplicate.DrawProps = DrawProps
    Duplicate.Dia = Dia
    Duplicate.Alive = Alive
    Duplicate.DispTag = DispTag
    Duplicate.Tag = Tag
    Duplicate.XMLTag = XMLTag
    Duplicate.OnArc = OnArc
  End Function
  Public Property PtF As PointF
    Get
      ' X and Y are narrowed to Single, so very large or very precise values lose digits. Setting
      ' PtF then reading X back may not return the original Double.
      Dim aF As New PointF(CSng(X), CSng(Y))
      Return aF
    End Get
    Set(value As PointF)
      X = value.X
      Y = value.Y
    End Set
  End Property
  Public Function ToVector2() As Vector2
    ToVector2.X = CSng(X)
    ToVector2.Y = CSng(Y)
  End Function
  ''' <summary>
  ''' A positive stored area wins; otherwise the area is derived from Dia, e.g. Dia 2 gives pi*4/4,
  ''' about 3.1416. A Dia of 0 gives 0.
  ''' </summary>
  Public Property Area As Double
    Get
      If mArea > 0 Then
        Return mArea
      ElseIf Dia <> 0 Then
        Return Math.PI * (Dia ^ 2) / 4
      Else
      End If
      Return 0
    End Get
    Set(ByVal inArea As Double)
      mArea = inArea
    End Set
  End Property
  Public Function CheckOnPoint(ByVal inPt As sPoint2D) As Boolean
    ' The point counts as coincident when it lies within the PointMerge tolerance, boundary
    ' included. Otherwise the function returns its default, False.
    If DistanceFromPoint(inPt) <= xApp.App.Tol.PointMerge Then
      CheckOnPoint = True
    Else
    End If
  End Function
  Public Function DistanceFromPoint(ByVal inPt As sPoint2D) As Double
    Return Math.Sqrt((X - inPt.X) ^ 2 + (Y - inPt.Y) ^ 2)
  End Function
  Public Function DistanceFromLine(ByVal inLin As cLine2D) As Double
    Return PointDistFromLineSegment2D(Me, inLin.Pt1, inLin.Pt2)
  End Function
  Public Function DistanceFromRay(ByVal inLin As cLine2D) As Double
    Return PointDistFromRay2D(Me, inLin.Pt1, inLin.Pt2)
  End Function
  Public Sub FlipAboutX()
    Y = -Y
  End Sub
  Public Sub FlipAboutY()
    X = -X
  End Sub
  ''' <summary>
  ''' A coordinate that is NaN or either infinity makes the point invalid. Finite values of any size
  ''' pass.
  ''' </summary>
  Public Function IsValid() As Boolean
    If Double.IsNaN(X) Or Double.IsNegativeInfinity(X) Or Double.IsPositiveInfinity(X) Then Return False
    If Double.IsNaN(Y) Or Double.IsNegativeInfinity(Y) Or Double.IsPositiveInfinity(Y) Then Return False
    Return True
  End Function

  ''' <summary>
  ''' The angle is divided by xApp.PI180 before the trig calls. The rotation is about the origin,
  ''' (x, y) to (x cos + y sin, -x sin + y cos). When cos is 0 and sin is 1, (1,0) becomes (0,-1).
  ''' </summary>
  Public Sub Rotate(ByVal inVal As Double) Implements iGraphicEntity2D.Rotate
    Dim CosT As Double = Math.Cos(inVal / xApp.PI180),
        SinT As Double = Math.Sin(inVal / xApp.PI180)
    ' X and Y are copied first because the new Y needs the old X after X has been overwritten.
    Dim TX As Double = X, TY As Double = Y
    X = TX * CosT + TY * SinT
    Y = -TX * SinT + TY * CosT
  End Sub
  ''' <summary>
  ''' This overload takes the cosine and sine directly instead of an angle. Rotate(0, 1) turns (1,0)
  ''' into (0,-1), the same as the angle form above.
  ''' </summary>
  Public Sub Rotate(ByVal inCx As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
    Dim TX As Double = X, TY As Double = Y
    X = TX * inCx + TY * inCY
    Y = -TX * inCY + TY * inCx
  End Sub
  Public Sub Move(ByVal inDx As Double, ByVal inDY As Double) Implements iGraphicEntity2D.Move
    X += inDx
    Y += inDY
  End Sub
  Public Sub Scale(ByVal inDx As Double, ByVal inDY As Double) Implements iGraphicEntity2D.Scale
    X *= inDx
    Y *= inDY
    ' The diameter scales by the average of the two factors. With inDx 2 and inDY 4, Dia is
    ' multiplied by 3.
    Dia = Dia * (inDx + inDY) / 2
  End Sub
  Public Sub MirrorAboutX()
    Y = -Y
  End Sub
  Public Sub MirrorAboutY()
    X = -X
  End Sub
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
    ' A point with any coordinate beyond plus or minus 1e12 is left out entirely, and the bounds
    ' stay unchanged.
    Const MAX_VAL As Double = 1.0E+12
    If X < -MAX_VAL Or Y < -MAX_VAL Or X > MAX_VAL Or Y > MAX_VAL Then
      Exit Sub
    End If
    ' Each coordinate is narrowed to Single before it is compared, so the bounds hold
    ' Single-precision values.
    inBound.MinX = System.Math.Min(inBound.MinX, CSng(X))
    inBound.MinY = System.Math.Min(inBound.MinY, CSng(Y))
    inBound.MaxX = System.Math.Max(inBound.MaxX, CSng(X))
    inBound.MaxY = System.Math.Max(inBound.MaxY, CSng(Y))
  End Sub
  Public Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
    inViewer.DrawPoint(inPaper, Me)
  End Sub
  Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
    Rotate(-inLine.AngleDeg)
    Move(inLine.Pt1.X, inLine.Pt1.Y)
  End Sub
  Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
    Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
    Rotate(inRefLine.AngleDeg)
  End Sub
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
    ' Lines are read until end of file or a closing tag. Both "Caption" and "IDName" fill IDName,
    ' and any tag not listed is ignored. Fields that never appear keep their current values.
    While inFile.EOF = False
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "Caption", "IDName"
          IDName = inFile.ValString
        Case "X"
          X = inFile.ValDouble
        Case "Y"
          Y = inFile.ValDouble
        Case "W"
          W = inFile.ValDouble
        Case "DispTag"
          DispTag = inFile.ValString
        Case "Tag"
          Tag = inFile.ValString
        Case "Dia"
          Dia = inFile.ValDouble
        Case "DrawProperties"
          ' Draw properties are rebuilt from the comma-joined attribute text of the element, not
          ' from a value line.
          Dim DP As New sDrawProperties(inFile.AttributesString(","))
          DrawProperties = DP
        Case "OnArc"
          OnArc = inFile.ValBool
        ' Stopping at "/Point2DFull" as well as inEndTag matches the fixed closing tag that
        ' WriteToXML always writes.
        Case inEndTag, "/Point2DFull"
          Exit Sub
      End Select
    End While
  End Sub
  Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
    ' An empty XMLTag is replaced with "Point2DFull" and stored on this instance, so later writes
    ' from the same variable reuse it.
    If XMLTag = "" Then XMLTag = "Point2DFull"
    With inFile
      .WriteNodeStart(XMLTag, inTabs)
      ' IDName, DispTag and Tag are written only when they are non-empty. The numeric fields and
      ' OnArc are always written.
      If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
      .WriteValueLine("X", xApp.DblToStr(X), inTabs + 1)
      .WriteValueLine("Y", xApp.DblToStr(Y), inTabs + 1)
      .WriteValueLine("W", xApp.DblToStr(W), inTabs + 1)
      .WriteValueLine("Dia", xApp.DblToStr(Dia), inTabs + 1)
      .WriteValueLine("OnArc", OnArc.ToString(), inTabs + 1)
      If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
      If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)

      ' The closing node is always "Point2DFull", whatever XMLTag opened the node.
      .WriteNodeEnd("Point2DFull", inTabs)
    End With
  End Sub
  ''' <summary>
  ''' Only X and Y are written, as attributes on a single inTag line. The result is always True.
  ''' </summary>
  Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
    With inFile
      .WriteAttributeLine(inTag, inTabs, "X", xApp.DblToStr(X), "Y", xApp.DblToStr(Y))
    End With
    Return True
  End Function
  Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
    Get
      Return DispTag
    End Get
    Set(ByVal Value As String)
      DispTag = Value
    End Set
  End Property
  Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
    Get
      Return DrawProps
    End Get
    Set(ByVal Value As sDrawProperties)
      DrawProps = Value
    End Set
  End Property
  Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
    ' Starts from sBounds2D(0.0) and widens it with this point, so the result also covers whatever
    ' that starting bounds holds.
    GetBounds = New sBounds2D(0.0) : UpdateBounds(GetBounds)
  End Function
  Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
  End Function
  Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
  End Sub
  Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
    Dim Dist As Double = Math.Sqrt((inX - X) ^ 2 + (inY - Y) ^ 2)
    ' The pick radius is the mouse tolerance plus half the diameter. With a tolerance of 0.5 and
    ' Dia 2, any click within 1.5 selects the point.
    If Dist <= xApp.App.Tol.MousePickModel + Dia / 2 Then Return True
    Return False
  End Function
  Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
    If inRect.CheckPointInside(Me) Then Return True
    Return False
  End Function
  Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
    Get
      ' Each read returns a new default text-properties value, and assigned values are not kept.
      Return New sTextProperties
    End Get
    Set(ByVal Value As sTextProperties)
    End Set
  End Property
  Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
    inGRF.WritePoint2D(Me)
  End Function
  Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
  End Sub
  ''' <summary>
  ''' The result is an ObjectCompareResults code, not a less-than or greater-than sign. It is
  ''' PartailMatch within the PointMerge distance and None otherwise. It is also None when obj
  ''' cannot be cast to sPoint2D, because the cast failure is caught.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim Result As ObjectCompareResults = ObjectCompareResults.None
    Try
      Dim PT As sPoint2D = CType(obj, sPoint2D)
      Dim Tol As Double = xApp.App.Tol.PointMerge
      If Me.DistanceFromPoint(PT) <= Tol Then
        Result = ObjectCompareResults.PartailMatch
      Else
      End If
    Catch ex As Exception

    End Try

    Return CInt(Result)
  End Function
  Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
    Return GrEntityTypes.sPoint2D.ToString()
  End Function
  Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
    Get
      Return Alive
    End Get
    Set(ByVal Value As Boolean)
      Alive = Value
    End Set
  End Property
  Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
    ' X and Vertical both negate Y, and Y and Horizontal both negate X. Any other value leaves the
    ' point unchanged.
    Select Case inAxis
      Case FlipAxisTypes.X, FlipAxisTypes.Vertical
        Y = -Y
      Case FlipAxisTypes.Y, FlipAxisTypes.Horizontal
        X = -X
      Case Else

    End Select
  End Sub
  ''' <summary>
  ''' The line start is moved to the origin and the point is rotated so the line lies on the X axis.
  ''' The reflection there is just negating Y, and then both steps are undone. For a vertical line
  ''' through the origin where rotating by A gives cos 0 and sin 1, the point (1,2) becomes (2,-1),
  ''' then (2,1), and finally (-1,2).
  ''' </summary>
  Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
    Dim A As Double = inLine.AngleDeg
    Me.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
    Me.Rotate(A)
    Me.Y = -Me.Y
    Me.Rotate(-A)
    Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
  End Sub
  ''' <summary>
  ''' The interface Tag is implemented privately because the public field is already named Tag. Both
  ''' the getter and setter go straight to that field.
  ''' </summary>
  Private Property iGraphicEntity2D_Tag As String Implements iGraphicEntity2D.Tag
    Get
      Return Me.Tag
    End Get
    Set(ByVal Value As String)
      Me.Tag = Value
    End Set
  End Property
  Public Property Edited As Boolean Implements iGraphicEntity2D.Edited
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property
  Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
  End Sub
  Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
    Get
    End Get
    Set(ByVal Value As sArrowHead)
    End Set
  End Property
  Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
    Get
    End Get
    Set(ByVal Value As sArrowHead)
    End Set
  End Property
End Structure
End Namespace
