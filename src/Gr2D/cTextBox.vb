Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing.Drawing2D
Imports System.Text

Namespace Gr2D
<cClassID("fbe22053-8f51-496c-bb93-aecf91d753ce")> _
Partial Public Class cTextBox
    Implements iGraphicEntity2D, IComparable

    Private mText As String
    Private mTextLine As New List(Of cTextLineParts)
    Private mWidth As Double
    Private mHeight As Double
    Private mIsParsed As Boolean
    ''' <summary>
    ''' Converts rectangle units to bitmap pixels when lines are broken without a viewer. For
    ''' example, a rectangle width of 2.5 becomes 240 pixels.
    ''' </summary>
    Private mScale As Single = 96        'Screen image scale
    Public Angle As Double
    Public RefPoint As sPoint2D      'Lower left
    Public LToR As Boolean  'Show left to right text vs right to left
    Public MembTag As String
    Public DispTag As String    'Display tag used in request
    Public TextProps As sTextProperties
    Public DrawProps As sDrawProperties
    Public FitInRect As Boolean
    Public Rectangle As cRectangle2D
    Public Outline As BasicShapeTypes   'Draw an outline around the text
    '-- Inherited from iGRAPHICENTITY2D --
    Public XMLTag As String
    Public Alive As Boolean               'Used to verify entity is OK for action
    Public Tag As String                  'General purpose string tag to hold additional information as needed.
    '-- Events and methods releated to Undo operation
    Public RefPtPrev As sPoint2D          'For use in Undo method.
    Public TextPrev As String             '  "
    Public PageWidth As Double            'Page width - Need to produce enough width to print a line
    '- Distance of Drawn Object after text parsed and fitted into a rectangle
    Public DrawnRect As cRectangle2D
    Private myEdited As Boolean
    Private myNLines As Integer 'Used to manually set the number of lines
    Private mIgnoreScript As Boolean
    ''' <summary>
    ''' Converted to a device X offset from the reference point in Draw2D; the text start is never
    ''' placed left of it. The default is far enough out that it normally has no effect.
    ''' </summary>
    Public LeftBound As Double = -100000#   'Minimum possible X of text extents (screen coordinates).

    Public Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Every constructor runs this first, so Rectangle, RefPoint, DrawnRect and the property
    ''' structures exist before the Text setter or Draw2D reads them. The inDoInitialize argument is
    ''' not read here.
    ''' </summary>
    Public Sub New(ByVal inDoInitialize As Boolean)
        Me.XMLTag = "TextBox"
        Me.Alive = True
        Me.Rectangle = New cRectangle2D(True)
        Me.RefPoint = New sPoint2D
        Me.RefPtPrev = New sPoint2D
        Me.DrawnRect = New cRectangle2D(True)
        Me.TextProps = New sTextProperties
        Me.DrawProps = New sDrawProperties
        Me.myNLines = 0
    End Sub
    Public Sub New(ByVal inTxt As String, Optional ByVal inIgnoreScript As Boolean = False)
        Me.New(True)
        ' The flag must be set before Text, because the Text setter breaks the line parts at once
        ' and passes this flag to each of them.
        mIgnoreScript = inIgnoreScript
        Me.Text = inTxt
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, Optional ByVal inIgnoreScript As Boolean = False)
        Me.New(True)
        mIgnoreScript = inIgnoreScript
        Me.Text = inTxt
        Me.RefPoint = inPt
        Me.Angle = inAngle
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, ByVal inWidth As Double, Optional ByVal inIgnoreScript As Boolean = False)
        Me.New(True)
        mIgnoreScript = inIgnoreScript
        ' The rectangle is assigned before Text so that the setter wraps the text to inWidth
        ' rather than to the empty default rectangle.
        Rectangle = New cRectangle2D(inWidth, 99)
        RefPoint = inPt
        Me.Text = inTxt
        Me.Angle = inAngle
        ComputeNumberOfLinesBasedOnWidth(inWidth)
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, ByVal inDispTag As String, Optional ByVal inIgnoreScript As Boolean = False)
        Me.New(True)
        mIgnoreScript = inIgnoreScript
        Me.Text = inTxt
        Me.RefPoint = inPt
        Me.Angle = inAngle
        Me.XMLTag = "TextBox"
        Me.DispTag = inDispTag
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, ByVal inDispTag As String, ByVal inWidth As Double, Optional ByVal inIgnoreScript As Boolean = False)

        Me.New(True)
        mIgnoreScript = inIgnoreScript
        Me.Text = inTxt
        Me.RefPoint = inPt
        Me.Angle = inAngle
        Me.XMLTag = "TextBox"
        Me.DispTag = inDispTag
        ComputeNumberOfLinesBasedOnWidth(inWidth)
    End Sub
    Private Enum EnumTextWordType
        Normal
        Subscript
        Superscript
    End Enum
    ''' <summary>
    ''' One run of characters drawn in a single style: normal, subscript or superscript.
    ''' </summary>
    Private Class cTextWord
        Public Text As String
        Public Type As EnumTextWordType = EnumTextWordType.Normal
        Public Sub New(ByVal inText As String, ByVal inType As EnumTextWordType)
            Text = inText
            Type = inType
        End Sub
    End Class
    ''' <summary>
    ''' One display line. Line holds runs only when scripts are detected and not ignored; otherwise
    ''' it stays empty and Text is drawn whole.
    ''' </summary>
    Private Class cTextLineParts
        Private mText As String
        Private mHasScript As Boolean  'Indicates line has subscripts, superscripts, or underline characters
        Public Line As New List(Of cTextWord)
        Private mIgnoreScript As Boolean  'Object was inialized with instructions to ignore the subscript, superscript and underlined text.

        Public Sub New(ByVal inText As String, ByVal inIgnoreScript As Boolean)
            mText = inText
            mIgnoreScript = inIgnoreScript
            If Not mIgnoreScript Then
                CheckScript()
                If mHasScript Then
                    'See if text needs to be broken into parts
                    BreakIntoParts()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Only the first "_" or "^" of a word splits it. The text between the first and second
        ''' marker becomes the script run, and later pieces of that word are not kept. For example,
        ''' "H_2O" gives Normal "H" and Subscript "2O", and "x^2" gives Normal "x" and Superscript
        ''' "2".
        ''' </summary>
        Private Sub BreakIntoParts()
            'Break the text line into words seperated by spaces.
            'Then break the words into parts based upon the subscript character (_).
            'Also determined if the part is normal or a subscript.
            Dim iWord() As String = Split(mText, " ")
            Dim iSB As New StringBuilder
            Dim iSubWord() As String

            ' A doubled marker is reduced to one literal character and the word stays in the
            ' normal run, so "a__b" shows as "a_b".
            For Each word As String In iWord
                'Check if it is the underline character ( _ ) by checking for the double underline (__).
                'If found, reduce it to a single underline to show that the character was supposed to be there.
                If word.IndexOf("__") <> -1 Then
                    'Underline character found.
                    word = word.Replace("__", "_")
                    If iSB.Length = 0 Then
                        iSB.Append(word)
                    Else
                        iSB.Append(" " & word)
                    End If
                ElseIf word.IndexOf("^^") <> -1 Then
                    word = word.Replace("^^", "^")
                    If iSB.Length = 0 Then
                        iSB.Append(word)
                    Else
                        iSB.Append(" " & word)
                    End If
                ElseIf word.IndexOf("_") <> -1 Then
                    iSubWord = Split(word, "_")
                    If iSB.Length = 0 Then
                        iSB.Append(iSubWord(0))
                    Else
                        iSB.Append(" " & iSubWord(0))
                    End If
                    ' The normal words gathered so far are flushed before the script run. The next
                    ' word then starts a new run with no leading space.
                    Line.Add(New cTextWord(iSB.ToString, EnumTextWordType.Normal))
                    Line.Add(New cTextWord(iSubWord(1), EnumTextWordType.Subscript))
                    iSB.Length = 0
                ElseIf word.IndexOf("^") <> -1 Then
                    iSubWord = Split(word, "^")
                    If iSB.Length = 0 Then
                        iSB.Append(iSubWord(0))
                    Else
                        iSB.Append(" " & iSubWord(0))
                    End If
                    Line.Add(New cTextWord(iSB.ToString, EnumTextWordType.Normal))
                    Line.Add(New cTextWord(iSubWord(1), EnumTextWordType.Superscript))
                    iSB.Length = 0
                Else
                    If iSB.Length = 0 Then
                        ' An empty word comes from consecutive spaces. It becomes a single space
                        ' only at the start of a run; later in a run, " " & "" adds one space, so
                        ' runs of spaces are kept.
                        If word = "" Then
                            iSB.Append(" ")
                        Else
                            iSB.Append(word)
                        End If
                    Else
                        iSB.Append(" " & word)
                    End If
                End If
            Next
            If iSB.Length <> 0 Then
                Line.Add(New cTextWord(iSB.ToString, EnumTextWordType.Normal))
            End If
        End Sub
        ''' <summary>
        ''' Only the first "_" in the line is tested. If it touches a space or the line ends, "^" is
        ''' checked next, and later underscores are not looked at. If this leaves mHasScript False,
        ''' the line is drawn as plain text with its markers visible.
        ''' </summary>
        Private Sub CheckScript()
            'Purpose: Check to see if text line has a subscript
            Dim i As Integer
            If mText.Length = 1 Then
                mHasScript = False   'Can't have a subscript in a string of 1 character.  Might be '_' only
            Else
                'Determine if there is a single underline character.
                i = mText.IndexOf("_")
                If i <> -1 Then
                    'If the underline does not have a space before or after it, then
                    'it is a subscript.
                    If i > 0 AndAlso i < mText.Length - 1 AndAlso Not (mText.Substring(i - 1, 1) = " " OrElse mText.Substring(i + 1, 1) = " ") Then
                        mHasScript = True
                        Exit Sub
                    End If
                End If

                'Determine if there is a superscript.
                i = mText.IndexOf("^")
                If i <> -1 Then
                    'Superscript character.
                    If i = 0 Then
                        'If first character is a superscript then we require a character
                        'afer the superscript character to identify it.
                        If mText.Substring(i + 1, 1) <> " " Then
                            mHasScript = True
                        Else

                        End If
                    Else
                        'If the superscript does not have a space before or after it, then
                        'it is a superscript.
                        If i < mText.Length - 1 AndAlso Not (mText.Substring(i - 1, 1) = " " OrElse mText.Substring(i + 1, 1) = " ") Then
                            mHasScript = True
                        Else

                        End If
                    End If
                Else    'There is no superscript character

                End If
            End If
        End Sub
        Public ReadOnly Property Text() As String
            Get
                Return mText
            End Get
        End Property
        Public ReadOnly Property HasScript() As Boolean
            Get
                Return mHasScript
            End Get

        End Property
    End Class
    ''' <summary>
    ''' Draws the text either fitted into Rectangle (FitInRect) or as a rotated label at RefPoint.
    ''' Either way it records DrawnRect for selection.
    ''' </summary>
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
        'Purpose: Draw the entity using the provided graphic object

        If Not (Me.Text = "" Or Not Me.Alive) Then
            If Me.Rectangle.Width > 0 And Me.Rectangle.Height > 0 Then
                ' A reference point at exactly (0,0) is treated as unset and is derived from the
                ' rectangle. Because it is written back to RefPoint, this happens only once unless
                ' the result is the origin again.
                If Me.RefPoint.X = 0 And Me.RefPoint.Y = 0 Then
                    Select Case Me.TextProps.HAlign
                        Case HorAlignTypes.Left
                            Me.RefPoint.X = Me.Rectangle.X1
                        Case HorAlignTypes.None
                            Me.RefPoint.X = Me.Rectangle.GetMidX
                        Case HorAlignTypes.Aligned
                            Me.RefPoint.X = Me.Rectangle.X1
                        Case HorAlignTypes.Fit
                            Me.RefPoint.X = Me.Rectangle.GetX2
                        Case HorAlignTypes.Right
                            Me.RefPoint.X = Me.Rectangle.X1
                        Case HorAlignTypes.Center
                            Me.RefPoint.X = Me.Rectangle.GetMidX
                        Case Else
                            Me.RefPoint.X = Me.Rectangle.GetMidX
                    End Select
                    Select Case Me.TextProps.VAlign
                        Case VerAlignTypes.Bottom
                            Me.RefPoint.Y = Me.Rectangle.GetMidY
                        Case VerAlignTypes.Middle
                            Me.RefPoint.Y = Me.Rectangle.GetMidY
                        Case VerAlignTypes.Top
                            Me.RefPoint.Y = Me.Rectangle.GetY2
                        Case Else
                            Me.RefPoint.Y = Me.Rectangle.GetMidY
                    End Select
                End If
            End If

            ' The first draw after the lines were broken without a viewer (new text or width)
            ' re-breaks them against the viewer's device rectangle; later draws reuse mTextLine.
            If Not mIsParsed Then
                'If this entity is used on drawing classes other than cGraphicsViewerGDI then the rectangle width and height are in(~ needs scaled).
                'Otherwise, if we are using the cGraphicsViewerGDI then the rectangle width and height are already in screen coordinates(needs scaled).
                BreakIntoLines(inPaper, inViewer)

                mIsParsed = True
            End If
            If Me.FitInRect Then
                'See if text need to be fitted in a rectangle.
                'This option is usually used for entities in tables.
                DrawTextInRectangle(inPaper, inViewer, Me.Text, Me.TextProps, Me.Rectangle, 1)
                ' DrawnRect holds the centre and size for SelectAtPoint, as the rotated case records.
                Me.DrawnRect = New cRectangle2D(Me.Rectangle.GetMidX, Me.Rectangle.GetMidY, Me.Rectangle.Width, Me.Rectangle.Height)

            Else
                'This section is used when this text box is to be treated as its

                'Calculate the angle to use to display the text:
                '   If angle between 100 & 280 degrees, then use 180 degree opposite of angle

                Dim iAngleInt As Double = Int(Angle)
                Dim iAngle As Double
                If iAngleInt >= 100 AndAlso iAngleInt <= 280 Then
                    iAngle = Angle - 180
                Else
                    iAngle = Angle    'view in negative y 
                End If

                Dim iRefPtD As System.Drawing.PointF
                ' Translate device point to Graphic point
                iRefPtD = inViewer.ProjectedToDevice(RefPoint)

                'Create a transformation matrix
                Dim iTransform As New System.Drawing.Drawing2D.Matrix
                ' Translating first and then rotating turns the text about the reference point.
                ' The angle is negated because device Y runs downward, so a positive angle appears
                ' counterclockwise.
                iTransform.Translate(iRefPtD.X, iRefPtD.Y)
                iTransform.Rotate(-iAngle)
                'Apply the transformation matrix on top of the paper's own (a printer moves the page to its margin)
                Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
                inPaper.MultiplyTransform(iTransform)

                ' Set text pen/font/etc. and print text
                Dim iTxt As String = Me.Text
                If Me.TextProps.AllCaps Then
                    iTxt = iTxt.ToUpper
                End If
                Dim iPen As Pen = Me.TextProps.GetPen
                Dim iBrush As Brush = TextProps.GetBrush()
                Dim iFont As System.Drawing.Font = Me.TextProps.GetFont()
                ' The size is measured with "XX" appended as padding. This padded size drives the
                ' start point, the outline, the line below and DrawnRect.
                Dim iSz As SizeF = inPaper.MeasureString(iTxt & "XX", iFont)
                Dim iRefPt As New System.Drawing.PointF(0, 0)
                ' The leading space is added after measuring. It affects only the unparsed
                ' DrawString path below.
                iTxt = " " & iTxt
                iRefPt = Me.TextProps.GetTextStartPoint(iRefPt, iSz)

                ' After the transform, drawing coordinates are relative to the device reference
                ' point, so the bound is expressed as an offset from it.
                Dim iLeftBoundD As Double = inViewer.DevicePointFromPoint2D(New sPoint2D(LeftBound, 0)).X - iRefPtD.X

                If iRefPt.X < iLeftBoundD Then
                    'Left bound greater than 
                    iRefPt.X = iLeftBoundD
                End If

                If Not (Me.mTextLine.Count = 0) Then
                    'If text has parsed into parts, then use the first text line.
                    'All text lines should have the same heights.
                    If Me.mTextLine(0).HasScript Then
                        'There is a part that has a script
                        Dim iRefPt2 As New PointF(iRefPt.X, iRefPt.Y)
                        ' Script runs use 60% of the main font size. For example, 10 pt becomes 6
                        ' pt.
                        Dim iScriptFont As New Font(iFont.FontFamily, CSng(iFont.Size * 0.6))
                        Dim iLen As Integer
                        Dim iSp As SizeF = inPaper.MeasureString(iTxt & "XX", iScriptFont)
                        ' Subscripts are drawn at the main height minus the script height, so
                        ' their bottoms line up with the normal text. For example, 20 - 12 puts
                        ' the subscript 8 pixels down.
                        Dim iPtOfSuperScript As Single = iSp.Height

                        For Each iTextWords As cTextWord In mTextLine(0).Line
                            If iTextWords.Type = EnumTextWordType.Normal Then
                                'Draw text and determine the pixel length of this user string.
                                inPaper.DrawString(iTextWords.Text, iFont, iBrush, iRefPt2)
                                iLen = MeasureDisplayStringWidth(inPaper, iTextWords.Text, iFont)
                            ElseIf iTextWords.Type = EnumTextWordType.Subscript Then
                                'Is subscript
                                iLen = MeasureDisplayStringWidth(inPaper, iTextWords.Text, iScriptFont)
                                inPaper.DrawString(iTextWords.Text, iScriptFont, iBrush, New PointF(CSng(iRefPt2.X), CSng(iRefPt2.Y + iSz.Height - iPtOfSuperScript)))
                                ' Script advances are widened by half to leave a gap before the
                                ' next run. iLen is an Integer, so 7 * 1.5 = 10.5 is stored as 10
                                ' by banker's rounding, while 8 gives 12.
                                iLen = iLen * 1.5
                            Else
                                'Is superscript
                                iLen = MeasureDisplayStringWidth(inPaper, iTextWords.Text, iScriptFont)
                                inPaper.DrawString(iTextWords.Text, iScriptFont, iBrush, New PointF(CSng(iRefPt2.X), CSng(iRefPt2.Y)))
                                iLen = iLen * 1.5
                            End If

                            'Increment the point by the word length.
                            iRefPt2.X += iLen
                        Next
                    Else
                        'No script in text lines then print each text line one line height below the one before.
                        For iLn As Integer = 0 To Me.mTextLine.Count - 1
                            inPaper.DrawString(If(Me.TextProps.AllCaps, Me.mTextLine(iLn).Text.ToUpper, Me.mTextLine(iLn).Text), iFont, iBrush, iRefPt.X, iRefPt.Y + iLn * iFont.GetHeight(inPaper))
                        Next
                    End If
                Else
                    'If text has not been parsed into parts then continue the way it was in the past.
                    inPaper.DrawString(iTxt, iFont, iBrush, iRefPt)
                End If

                If Not Me.Outline = BasicShapeTypes.None Then
                    Const iFacX As Single = 10
                    Const iFacY As Single = 10
                    Dim dx As Double = iSz.Width / iFacX
                    Dim dy As Double = iSz.Height / iFacY
                    iRefPt.X -= dx / 2
                    iRefPt.Y -= dy / 2
                    iSz.Width += dy
                    iSz.Height += dy
                    ' The outline is drawn with the rectangle's pen, not with the text pen.
                    iPen = Me.Rectangle.DrawProps.GetPen
                    Select Case Me.Outline
                        Case BasicShapeTypes.None
                        Case BasicShapeTypes.Rectangle
                            inPaper.DrawRectangle(iPen, iRefPt.X, iRefPt.Y, iSz.Width, iSz.Height)
                        Case BasicShapeTypes.Circle
                            Dim iRect As New RectangleF(iRefPt, iSz)
                            inPaper.DrawEllipse(iPen, iRect)
                        Case BasicShapeTypes.Triangle
                            inPaper.DrawRectangle(iPen, iRefPt.X, iRefPt.Y, iSz.Width, iSz.Height)
                    End Select
                End If

                ' X1,Y1 of DrawnRect hold the centre of the measured text, not a corner. It is
                ' rotated with the display angle, moved to the device reference point and
                ' converted back to projected units. SelectAtPoint depends on this.
                Dim iRp As New sPoint2D

                iRp.X = iRefPt.X + (iSz.Width / 2)
                iRp.Y = iRefPt.Y + (iSz.Height / 2)
                iRp.Rotate(iAngle)
                iRp.Move(iRefPtD.X, iRefPtD.Y)
                iRp.X = inViewer.DeviceToProjectedX(iRp.X)
                iRp.Y = inViewer.DeviceToProjectedY(iRp.Y)
                With Me.DrawnRect
                    .X1 = iRp.X
                    .Y1 = iRp.Y
                    .Width = inViewer.DeviceToProjectedW(iSz.Width)
                    .Height = inViewer.DeviceToProjectedH(iSz.Height)
                End With
                ' The line starts at the text start and runs PageWidth to the right in the rotated
                ' frame. Its pen width is 0.005 projected units converted to device units.
                If Me.TextProps.HasLineBelow Then
                    Dim iLen As Double = inViewer.ProjectedToDeviceW(Me.PageWidth)

                    Dim iP1 As New Drawing.PointF(iRefPt.X, iRefPt.Y + iSz.Height)
                    Dim iP2 As New Drawing.PointF(iRefPt.X + iLen, iP1.Y)
                    inPaper.DrawLine(New Drawing.Pen(Me.TextProps.LineColor, inViewer.ProjectedToDeviceW(0.005)), iP1, iP2)
                End If

                'Tidy up by restoring the paper's own transformation.
                inPaper.Restore(iPaperState)
                iPen.Dispose()
                iBrush.Dispose()
                iFont.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws each entry of mTextLine inside the device rectangle. Rows are spaced by the height of
    ''' "W" in the font scaled by inFact.
    ''' </summary>
    Private Function DrawTextInRectangle(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, ByVal inText As String, _
                                         ByVal inTProps As sTextProperties, ByVal inRect As cRectangle2D, ByVal inFact As Double) As Double

        'Purpose: Draw the Label text in the upper left corner of the rectangle.

        Dim iFont As System.Drawing.Font = inTProps.GetFont(inFact)
        Dim iFontStyle As FontStyle = Drawing.FontStyle.Regular
        If inTProps.Bold Then
            iFontStyle = Drawing.FontStyle.Bold
        End If
        If inTProps.Italic Then
            iFontStyle = Drawing.FontStyle.Italic
        End If
        If inTProps.Underline Then
            iFontStyle = Drawing.FontStyle.Underline
        End If


        If inTProps.Bold And inTProps.Italic Then
            iFontStyle = Drawing.FontStyle.Bold + Drawing.FontStyle.Italic
        End If
        If inTProps.Bold And inTProps.Italic And inTProps.Underline Then
            iFontStyle = Drawing.FontStyle.Bold + Drawing.FontStyle.Italic + Drawing.FontStyle.Underline
        End If

        If inTProps.Italic And inTProps.Underline Then
            iFontStyle = Drawing.FontStyle.Italic + Drawing.FontStyle.Underline
        End If

        Dim iRect As RectangleF = inViewer.DeviceRectFromRect2D(inRect)
        Dim iBrush As Brush = New System.Drawing.SolidBrush(inTProps.Color)
        Dim iStringF As New StringFormat()
        '-- Check to see if tab stops are inputted
        If Not (inTProps.TabWidths Is Nothing) Then
            ' Element 0 of TabWidths is skipped, and elements 1 through UpperBound become the
            ' stops after FirstTab. For example, TabWidths(0..3) gives three stops taken from
            ' elements 1, 2 and 3.
            Dim n As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
            Dim iWidths(n) As Single
            For i As Integer = 0 To n
                iWidths(i) = inTProps.TabWidths(i + 1)
            Next
            iStringF.SetTabStops(inTProps.FirstTab, iWidths)
        Else
        End If

        Dim iTxt As String = inText
        If inTProps.AllCaps Then
            iTxt = iTxt.ToUpper
        End If

        Try
            ' Only the Rectangle outline style draws anything here, and it uses the bounding
            ' Rectangle entity itself.
            Select Case outline
                Case BasicShapeTypes.Rectangle
                    Me.Rectangle.Draw2D(inPaper, inViewer)

            End Select
            Dim iSize As System.Drawing.SizeF = inPaper.MeasureString("W", iFont)
            Dim iLeft As Single
            Select Case inTProps.HAlign
                Case HorAlignTypes.Center
                    iStringF.Alignment = Drawing.StringAlignment.Center
                    ' iLeft is the anchor that matches the StringFormat alignment: the centre for
                    ' Center, the right edge for Right, and the left edge otherwise.
                    iLeft = iRect.Width / 2
                Case HorAlignTypes.Left
                    iStringF.Alignment = Drawing.StringAlignment.Near
                    iLeft = 0
                Case HorAlignTypes.Right
                    iStringF.Alignment = Drawing.StringAlignment.Far
                    iLeft = iRect.Width
                Case Else
                    iStringF.Alignment = Drawing.StringAlignment.Near
                    iLeft = 0
            End Select
            Dim iTop As Single
            Select Case inTProps.VAlign
                Case VerAlignTypes.Middle
                    ' For example, a height of 100 with 3 lines of 20 gives a top of 20 for Middle
                    ' and 40 for Bottom. When the lines overflow, the value goes negative and the
                    ' text starts above the rectangle.
                    iTop = (iRect.Height - (mTextLine.Count * iSize.Height)) / 2
                Case VerAlignTypes.Top
                    iTop = 0
                Case VerAlignTypes.Bottom
                    iTop = iRect.Height - (mTextLine.Count * iSize.Height)
                Case Else
                    iTop = (iRect.Height - (mTextLine.Count * iSize.Height)) / 2
            End Select
            Dim i As Integer
            For Each iTxtLine As cTextLineParts In mTextLine
                If iTxtLine.HasScript Then
                    'There is a part that has a script
                    Dim iRefPt As New Drawing.PointF(iLeft, iTop + iRect.Y + (iSize.Height * i))
                    Dim iLen As Integer = 0
                    Dim iScriptFont As New Font(iFont.FontFamily, CSng(iFont.Size * 0.6))
                    Dim iSb As SizeF = inPaper.MeasureString("XX", iScriptFont)
                    Dim iPtOfSubScript As Single = iSb.Height

                    Dim iSp As SizeF = inPaper.MeasureString("XX", iFont)
                    Dim iPtOfSuperScript As Single = iSp.Height

                    Dim iSpaceSz As SizeF
                    iSpaceSz = inPaper.MeasureString(" ", iFont)
                    ' A run that is exactly one space is counted with the width of a space,
                    ' because the measured display width leaves spaces out.
                    Dim iSpace As Integer = iSpaceSz.Width
                    Select Case inTProps.HAlign
                        Case HorAlignTypes.Left

                        Case HorAlignTypes.Center
                            'Add length needed for center alignment
                            For Each word As cTextWord In iTxtLine.Line
                                ' AllCaps uppercases the stored runs in place, so mTextLine keeps
                                ' the uppercase text after this draw.
                                If inTProps.AllCaps Then
                                    word.Text = word.Text.ToUpper
                                End If
                                If word.Text = " " Then
                                    iLen += iSpace
                                ElseIf word.Type = EnumTextWordType.Normal Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iFont)
                                ElseIf word.Type = EnumTextWordType.Subscript Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iScriptFont)
                                ElseIf word.Type = EnumTextWordType.Superscript Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iScriptFont)
                                End If
                            Next
                            ' Center alignment moves the anchor left by half the total width. It
                            ' then resets iLen so the drawing loop starts from that anchor.
                            iRefPt.X -= iLen / 2
                            iLen = 0
                        Case HorAlignTypes.Right
                            'Add length needed for right alignment
                            For Each word As cTextWord In iTxtLine.Line
                                If inTProps.AllCaps Then
                                    word.Text = word.Text.ToUpper
                                End If
                                If word.Text = " " Then
                                    iLen += iSpace
                                ElseIf word.Type = EnumTextWordType.Normal Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iFont)
                                ElseIf word.Type = EnumTextWordType.Subscript Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iScriptFont)
                                ElseIf word.Type = EnumTextWordType.Superscript Then
                                    iLen += MeasureDisplayStringWidth(inPaper, word.Text, iScriptFont)
                                End If
                            Next
                    End Select

                    For Each iTextWords As cTextWord In iTxtLine.Line
                        If inTProps.AllCaps Then
                            iTextWords.Text = iTextWords.Text.ToUpper
                        End If
                        If iTextWords.Type = EnumTextWordType.Normal Then
                            inPaper.DrawString(iTextWords.Text, iFont, iBrush, New PointF(iRect.X + iRefPt.X - iLen, iTop + iRect.Y + (iSize.Height * i)))
                            iLen -= MeasureDisplayStringWidth(inPaper, iTextWords.Text, iFont)
                        ElseIf iTextWords.Type = EnumTextWordType.Subscript Then
                            ' The subscript is lowered by the main "XX" height minus the script
                            ' "XX" height, which lines up the bottoms.
                            inPaper.DrawString(iTextWords.Text, iScriptFont, iBrush, New PointF(iRect.X + iRefPt.X - iLen, iTop + iRect.Y + (iSize.Height * i) + iPtOfSuperScript - iPtOfSubScript))
                            iLen -= MeasureDisplayStringWidth(inPaper, iTextWords.Text, iScriptFont)
                        ElseIf iTextWords.Type = EnumTextWordType.Superscript Then
                            'Print out superscript
                            inPaper.DrawString(iTextWords.Text, iScriptFont, iBrush, New PointF(iRect.X + iRefPt.X - iLen, iTop + iRect.Y + (iSize.Height * i)))
                            iLen -= MeasureDisplayStringWidth(inPaper, iTextWords.Text, iScriptFont)

                        End If

                    Next
                Else
                    ' Create point for upper-left corner of drawing.
                    Dim drawPoint As New Drawing.PointF(iLeft + iRect.X, iTop + iRect.Y + (iSize.Height * i))
                    ' Set format of string.
                    ' Draw string to screen.
                    inPaper.DrawString(If(inTProps.AllCaps, iTxtLine.Text.ToUpper, iTxtLine.Text), iFont, iBrush, drawPoint, iStringF)
                End If

                i += 1
            Next
            If inTProps.HasLineBelow Then
                Dim P1 As New Drawing.PointF(iRect.X, iTop + iRect.Y + iRect.Height)
                Dim P2 As New Drawing.PointF(iRect.X + iRect.Width, P1.Y)
                inPaper.DrawLine(New Drawing.Pen(Me.TextProps.LineColor, inViewer.ProjectedToDeviceW(0.005)), P1, P2)
            End If
        Catch ex As Exception

        End Try

        ' The brush and font are disposed after the Try, so this runs even when drawing throws.
        iBrush.Dispose()
        iFont.Dispose()
    End Function

    ''' <summary>
    ''' Rotating before moving turns the label about the origin and then places it on the line
    ''' start. AlignFromLineToOrigin undoes this in the reverse order.
    ''' </summary>
    Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
        Me.Rotate(-inLine.AngleDeg)
        Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub

    Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin

        Me.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
        Me.Rotate(inRefLine.AngleDeg)

    End Sub

    ''' <summary>
    ''' DrawnRect is not moved here; selection keeps using the last drawn position until the next
    ''' Draw2D.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Me.Rectangle.Move(inDx, inDy)
        Me.RefPoint.Move(inDx, inDy)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    ''' <summary>
    ''' Only Angle changes. RefPoint and Rectangle stay put, so the text turns about its reference
    ''' point.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Me.Angle += inAngle
    End Sub
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Me.Rectangle.Scale(inDx, inDy)
        Me.RefPoint.Scale(inDx, inDy)
    End Sub
    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub
    ''' <summary>
    ''' The hit box is built centred on the origin, turned by the stored Angle and moved to the
    ''' DrawnRect centre. A centred rectangle looks the same after a 180-degree turn, so the display
    ''' flip does not matter here.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        'This is done by creating a rectangle out of the text box an using that to check if under the cursor.
        'Try to mimic similar code in dimension class but that is not possible.  Will try the rectangle method.
        With Me.DrawnRect
            Dim iW As Double = .Width
            Dim iH As Double = .Height
            Dim iX As Double = .X1
            Dim iY As Double = .Y1
            Dim iPoly As New cPolygon2D(New cRectangle2D(-iW / 2, -iH / 2, iW, iH))
            iPoly.Rotate(-Me.Angle)
            iPoly.Move(iX, iY)
            If iPoly.SelectAtPoint(inX, inY) Then
                Return True
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Rectangle selection tests only the reference point, not the text extents.
    ''' </summary>
    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Return Me.RefPoint.SelectInRectangle(inRect)
    End Function
    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub
    Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WriteTextBox2D(Me)
    End Function
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML

        If Me.XMLTag = "" Then Me.XMLTag = "TextBox"

        With inFile
            .WriteNodeStart(Me.XMLTag, inTabs)
            ' An empty caption is omitted. FitInRect labels write Rectangle, and all others write
            ' RefPoint, never both.
            If Not Me.Text = "" Then .WriteValueLine("Caption", Me.Text, inTabs + 1)

            If Me.FitInRect Then
                .WriteValueLine("FitInRect", Me.FitInRect.ToString, inTabs + 1)
                'Now write Rectangle
                Me.Rectangle.WriteAttributesToXML(inFile, inTabs + 1, "Rectangle")
            Else
                Me.RefPoint.WriteAttributesToXML(inFile, inTabs + 1, "RefPoint")
            End If

            ' A display tag is written in place of the text properties, and the two are exclusive
            ' in the output.
            If Not Me.DispTag = "" Then
                .WriteValueLine("DispTag", Me.DispTag, inTabs + 1)
            Else
                'Write Text Properties
                Me.TextProps.XMLTag = "TextProperties"
                Me.TextProps.WriteToXML(inFile, inTabs + 1)
            End If

            If Not (Me.Angle = 0) Then
                .WriteValueLine("Angle", xApp.DblToStr(Me.Angle), inTabs + 1)
            End If

            If Not (Me.Outline = BasicShapeTypes.None) Then
                .WriteValueLine("OutlineStyle", Me.Outline.ToString, inTabs + 1)
            End If

            'Undo Change
            If Me.Edited Then
                .WriteValueLine("Edited", Me.Edited.ToString, inTabs + 1)
                .WriteValueLine("CaptionPrev", Me.TextPrev, inTabs + 1)
                Me.RefPtPrev.WriteAttributesToXML(inFile, inTabs + 1, "RefPointPrev")
            End If

            .WriteNodeEnd(Me.XMLTag, inTabs)
        End With
    End Sub

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or the closing tag.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
        Dim aL() As String
        If Me.XMLTag = "" Then Me.XMLTag = "TextBox"
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption"
                    Me.Text = inFile.ValString
                Case "FitInRect"
                    Me.FitInRect = inFile.ValBool
                Case "Rectangle"
                    aL = inFile.AttributesPairString
                    Me.Rectangle = New cRectangle2D(cXMLFile.FindDblAttrFromPairList(aL, "X1", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y1", 0), _
                                                    cXMLFile.FindDblAttrFromPairList(aL, "W", 0), cXMLFile.FindDblAttrFromPairList(aL, "H", 0))
                Case "RefPoint"
                    aL = inFile.AttributesPairString
                    Me.RefPoint = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
                Case "RefPointPrev"
                    aL = inFile.AttributesPairString
                    Me.RefPtPrev = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
                Case "DispTag"
                    Me.DispTag = inFile.ValString
                Case "TextProperties"
                    Me.TextProps.FromAttrPairList(inFile.AttributesPairString)
                Case "Angle"
                    Me.Angle = inFile.ValDouble
                Case "OutlineStyle"
                    Me.Outline = CType([Enum].Parse(GetType(BasicShapeTypes), inFile.ValString), BasicShapeTypes)
                Case "Edited"
                    Me.Edited = inFile.ValBool
                Case "CaptionPrev"
                    Me.TextPrev = inFile.ValString
                Case inEndTag, "/" & Me.XMLTag
                    Exit Do
            End Select
        Loop
    End Sub

    Public Property Text() As String
        Get
            Return Me.mText
        End Get
        Set(ByVal Value As String)
            Me.mText = Value
            ' Setting Text re-wraps at once. Greek entities are replaced inside mText, so the
            ' getter returns the replaced characters and not the "&...;" form.
            Me.WrapText()
        End Set
    End Property
    Private Sub WrapText()
        ' Empty text leaves mTextLine unchanged, and Draw2D draws nothing for empty text.
        ' Single-character text skips Greek replacement and clears the lines, so Draw2D uses the
        ' unparsed path.
        If Not Me.mText = "" Then
            If Me.mText.Length > 1 Then
                ReplaceGreekCharacters(0)

                'Verify the string by actually testing it for word wrap.
                Dim iBI = New Bitmap(100, 100)
                Dim iPaper As Graphics = Graphics.FromImage(iBI)
                Me.BreakIntoLines(iPaper, Nothing)
            Else
                Me.mTextLine.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the rectangle width to inWidth and breaks the text into lines at that width. The number
    ''' of lines is kept, and the rectangle height becomes that many text lines (mScale pixels per unit).
    ''' </summary>
    Private Sub ComputeNumberOfLinesBasedOnWidth(ByVal inWidth As Double)
        If Me.Rectangle Is Nothing Then Me.Rectangle = New cRectangle2D(0, 0, 0, 0)
        Me.Rectangle.Width = inWidth
        If Me.mText = "" Then
            Me.myNLines = 0
            Exit Sub
        End If
        Dim iBI As New Bitmap(100, 100)
        Dim iPaper As Graphics = Graphics.FromImage(iBI)
        Me.BreakIntoLines(iPaper, Nothing)
        Me.myNLines = Me.mTextLine.Count
        Dim iFont As Font = Me.TextProperties.GetFont()
        Me.Rectangle.Height = Me.myNLines * iFont.GetHeight(iPaper) / mScale
        iFont.Dispose() : iPaper.Dispose() : iBI.Dispose()
    End Sub
    Private Sub ReplaceGreekCharacters(ByVal inStart As Integer)
        ' The span from "&" to the next ";" must be at most 11 characters, including both ends.
        ' For example, "&alpha;" spans 0 to 6. Replace changes every copy at once. The search
        ' stops at the first "&" without a close enough ";", leaving any later entities as text.
        Dim i As Integer = Me.mText.IndexOf("&", inStart)
        If i <> -1 Then
            Dim j As Integer = Me.mText.IndexOf(";", i)
            If j <> -1 AndAlso j - i <= 10 Then
                'Find a string - could be a greek character
                Dim iGreek As String = Me.mText.Substring(i, j - i + 1)
                Me.mText = Me.mText.Replace(iGreek, xApp.ToGreekCharacter(iGreek))
                ' Each recursion handles one entity, so the depth equals the number of entities
                ' replaced.
                ReplaceGreekCharacters(i + 1)
            End If
        End If
    End Sub
    Private Sub BreakIntoLines(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        'Purpose: To separate the text string into display lines based upon the text bounding rectangle.
        'This can also be used to figure out the number of lines before display and when number of lines
        ' used to compute bounding rectangle depth.
        'Parts:
        '   1.  If text is to fit in rectangle then determine the number of lines for display
        '   2.  If number of lines is given and there is no bounding rectangle then determine
        '       how wide the text rectangle can be based upon the given text with number of lines and max width

        '----------------------------------------------
        '- Determine Text Display Lines using Rectangle
        '----------------------------------------------
        Dim iRF As New RectangleF
        ' Without a viewer, the rectangle is scaled by mScale; with one, it comes from the
        ' viewer's device mapping. Either way, the wrap width is in pixels.
        If inViewer Is Nothing Then
            iRF.Width = CSng(Rectangle.Width * mScale)
            iRF.Height = CSng(Rectangle.Height * mScale)
            mIsParsed = False
        Else
            iRF = inViewer.DeviceRectFromRect2D(Me.Rectangle)
            ' The Me.Rectangle is defined by my bottom left and top right points.
        End If
        Dim iTProps As sTextProperties
        iTProps = Me.TextProperties
        Dim iFont As System.Drawing.Font = iTProps.GetFont()

        Me.mTextLine.Clear()
        ' With no rectangle width, the text stays on one line, and mWidth and mHeight are in
        ' measured pixels rather than rectangle units.
        If Me.Rectangle.Width = 0 Then
            'Text is not place in a rectangle.  Since the rectangle does not exits and the text
            'should not be broken into multiple lines, we will use the given text.
            'If using carriage return for text that splits lines this will not yet work!
            Dim iSz As System.Drawing.SizeF = inPaper.MeasureString(Me.mText, iFont)
            Me.mHeight = iSz.Height
            Me.mWidth = iSz.Width
            Me.mTextLine.Add(New cTextLineParts(Me.mText, Me.mIgnoreScript))
        Else
            'Process the text and break the text into lines if necessary.
            Dim iTextData() As String = Split(Me.mText, vbCrLf) 'First split data into Lines
            ' LF alone is used only when the text contains no CRLF.
            If iTextData.Length = 1 Then
                iTextData = Split(Me.mText, vbLf)
            End If
            Dim iWrdData() As String
            Dim iWidth As Integer
            Dim iLine As New StringBuilder
            Dim iStr As String
            ' The width is rounded up to whole pixels before the GDI+ side padding is removed.
            iWidth = CInt(Math.Ceiling(iRF.Width)) 'Convert from inches to pixles
            If xApp.App.OutputDevice = OutputDevices.GDIPlus Then
                iWidth = iWidth - 4 'GDI creates 2 left and 2 right spaces
            End If
            Dim iCntr As Integer = 0

            For Each iData As String In iTextData
                iCntr += 1
                ' Trailing spaces are trimmed before splitting. A single-word line is added as is,
                ' even when it is wider than the box.
                iWrdData = Split(iData.TrimEnd, " ")  'First break into words and check for
                If iWrdData.Length > 1 Then
                    Dim iWCntr As Integer = 0
                    For Each iWrd As String In iWrdData
                        iWCntr += 1
                        If Not iWrd.Trim = "" Then
                            If Not iLine.Length = 0 Then
                                iStr = iLine.ToString & " " & iWrd
                            Else
                                iStr = iWrd
                            End If
                            'Check if outside of bounds.  If less add to string.  Else, process string and break into new line.
                            Dim iSzb As SizeF = inPaper.MeasureString(iStr, iFont)
                            ' Words are packed greedily. When adding a word overflows, the current
                            ' line is emitted and the word starts the next line.
                            If Math.Floor(iSzb.Width) > iWidth Then
                                'Text line can no be fitted into the text rectangle so the word(s) to be lopped off
                                mTextLine.Add(New cTextLineParts(iLine.ToString, mIgnoreScript))
                                iLine.Length = 0
                                iLine.Append(iWrd)
                            ElseIf iWCntr = iWrdData.Count Then
                                '-- End of text line - Add part to holder and then clear StringBuilder
                                mTextLine.Add(New cTextLineParts(iStr, mIgnoreScript))
                                iLine.Length = 0
                            Else
                                If iLine.Length = 0 Then
                                    iLine.Append(iWrd)
                                Else
                                    iLine.Append(" " & iWrd)
                                End If
                            End If
                        End If
                    Next
                    If Not iLine.ToString.Trim = "" Then
                        mTextLine.Add(New cTextLineParts(iLine.ToString, mIgnoreScript))
                    End If
                    iLine.Length = 0
                Else
                    mTextLine.Add(New cTextLineParts(iData, mIgnoreScript))
                    iLine.Length = 0
                End If
            Next

            'Determine text size based upon given character so we can compute the height of
            'the bounding rectangle.
            Dim iSz2 As System.Drawing.SizeF = inPaper.MeasureString("AByg", iFont)
            ' The pixel height is converted back to rectangle units through the width ratio. For
            ' example, 20 px * 3 lines * 2 / 192 = 0.3125.
            mHeight = iSz2.Height * mTextLine.Count * Me.Rectangle.Width / iRF.Width
            mWidth = Me.Rectangle.Width
        End If
    End Sub
    Private Sub ReplaceSubscripts(ByVal inStart As Integer)
        Dim i As Integer = Me.mText.IndexOf("_", inStart)
        If i <> -1 Then
            Dim j As Integer = Me.mText.IndexOf(";", i)
            If j <> -1 AndAlso j - i <= 10 Then
                'Find a string - could be a greek character
                Dim iGreek As String = Me.mText.Substring(i, j - i + 1)
                Me.mText = Me.mText.Replace(iGreek, xApp.ToGreekCharacter(iGreek))
                ReplaceGreekCharacters(i + 1)
            End If
        End If
    End Sub

    Public ReadOnly Property NumberofLines() As Integer
        Get
            ' Wrapped labels that do not fit in a rectangle still report one line.
            If Me.FitInRect Then
                'This is when the text fits in rectangle
                Return mTextLine.Count
            Else
                'Could do other computations for number of lines and try to keep things under a certain limit of the number of lines.
                Return 1
            End If
        End Get
    End Property

    Public ReadOnly Property Width() As Double
        Get
            Return Me.mWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Double
        Get
            Return Me.mHeight
        End Get
    End Property

    Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return Me.DispTag
        End Get
        Set(ByVal Value As String)
            Me.DispTag = Value
        End Set
    End Property

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return Me.DrawProps
        End Get

        Set(ByVal Value As sDrawProperties)
            Me.DrawProps = Value
        End Set
    End Property

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return Me.TextProps
        End Get
        Set(ByVal Value As sTextProperties)
            Me.TextProps = Value
        End Set
    End Property

    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Me.Alive
        End Get
        Set(ByVal Value As Boolean)
            Me.Alive = Value
        End Set
    End Property

    Private Property iGraphicEntity2D_Tag() As String Implements iGraphicEntity2D.Tag
        Get
            Return Tag
        End Get
        Set(ByVal Value As String)
            Tag = Value
        End Set
    End Property

    Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
        Get
            Return Me.myEdited
        End Get
        Set(ByVal Value As Boolean)
            Me.myEdited = Value
        End Set
    End Property

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sTextBox.ToString
    End Function

    ''' <summary>
    ''' Stores the current text and the reference point offset by (inDx, inDy). WriteToXML saves
    ''' them as CaptionPrev and RefPointPrev.
    ''' </summary>
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        'To Fascilitate the Undo method.
        Me.RefPtPrev = Me.RefPoint
        Me.TextPrev = Me.Text

        Me.RefPtPrev.Move(inDx, inDy)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        GetBounds = New sBounds2D(0.0) : UpdateBounds(GetBounds)
    End Function

    ''' <summary>
    ''' Returns PartailMatch only when both the reference point and the text match. Any other case,
    ''' including a failed cast to cTextBox, returns None.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim iResult As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim iTextBox As cTextBox = CType(obj, cTextBox)
            If xApp.CompareObjectsMatch(Me.RefPoint, iTextBox.RefPoint, False) Then
                If Me.Text = iTextBox.Text Then
                    iResult = ObjectCompareResults.PartailMatch
                End If
            End If

        Catch ex As Exception

        End Try
        Return CInt(iResult)
    End Function
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        'This routine is used to determine the outer bounds of the entity for the drawing screen.
        If Not (Me.RefPoint.X = 0) And Not (Me.RefPoint.Y = 0) Then

            Me.RefPoint.UpdateBounds(inBound)
            'Now use textproperties function to update the bounding size.
            inBound.Update(Me.TextProps.GetTextBounds(Me.RefPoint, Me.Text, Me.Angle))
        End If
    End Sub
    Public Function Duplicate() As cTextBox

        Dim iTextBox As New cTextBox

        With iTextBox
            ' Text is set before Rectangle, so the copy's first line break uses the default
            ' rectangle. The copy is not yet parsed, so its first draw re-breaks against the
            ' copied rectangle. The script flag is copied first, because the Text setter uses it.
            .mIgnoreScript = Me.mIgnoreScript
            .Text = Me.Text
            .Angle = Me.Angle
            .RefPoint = Me.RefPoint.Duplicate
            .LToR = Me.LToR
            .MembTag = Me.MembTag
            .DispTag = Me.DispTag
            .TextProps = Me.TextProps
            .DrawProps = Me.DrawProps
            .FitInRect = Me.FitInRect
            .Rectangle = Me.Rectangle.Duplicate
            .Outline = Me.Outline
            .XMLTag = Me.XMLTag
            .Alive = Me.Alive
            .Tag = Me.Tag
            .RefPtPrev = Me.RefPtPrev.Duplicate
            .TextPrev = Me.TextPrev
            .DrawnRect = Me.DrawnRect.Duplicate
            .myEdited = Me.myEdited
            .PageWidth = Me.PageWidth
            .LeftBound = Me.LeftBound
        End With

        Return iTextBox
    End Function
    ''' <summary>
    ''' Measures with MeasureCharacterRanges rather than MeasureString, so the padding MeasureString
    ''' adds is left out. Adding 1 and truncating rounds up. For example, a right edge of 37.4 gives
    ''' 38.
    ''' </summary>
    Public Shared Function MeasureDisplayStringWidth(ByVal graphics As System.Drawing.Graphics, ByVal text As String, ByVal font As System.Drawing.Font) As Integer
        Dim format As New System.Drawing.StringFormat()
        ' The layout rectangle is effectively unbounded, so the text is measured on a single line
        ' without wrapping.
        Dim rect As New System.Drawing.RectangleF(0, 0, Integer.MaxValue, Integer.MaxValue)
        Dim ranges() As System.Drawing.CharacterRange = {New System.Drawing.CharacterRange(0, text.Length)}
        Dim regions(0) As System.Drawing.Region

        format.SetMeasurableCharacterRanges(ranges)

        regions = graphics.MeasureCharacterRanges(text, font, rect, format)
        rect = regions(0).GetBounds(graphics)

        Return CInt(Math.Truncate(rect.Right + 1.0F))
    End Function
End Class
End Namespace
