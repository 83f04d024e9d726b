' Draws, exports and persists 2D annotation symbols (cut-section lines, north marks and level
' marks) whose position and direction all come from one placement line, CLine. Draw2D picks a
' drawing routine by SymbType. Each routine converts CLine to device coordinates, pushes a
' translate-and-rotate onto the Graphics at the line start, draws in that local frame and then
' restores the saved state. Section lines can also be written to a graphic file: the same pieces
' are built in the local frame and then rotated and moved explicitly into model coordinates. Move,
' Rotate and Scale transform only CLine, so every later draw and export follows them, while
' WriteToXML and ReadFromXML store the fields by tag.
Imports System
Imports System.Math          'for trig and other advance math functions
Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D


    '''<summary>Represents all symbols used in drawing such as NorthArrow,LevelSymbol,CutSectionSymbol............</summary>
    <cClassID("8f6e5e7d-551e-4215-ba81-923617fed5cd")> Partial Public Class sSymbol2D

        Implements iGraphicEntity2D, IComparable
        ''' <summary>
        ''' Identifier written to XML under "IDName" only when non-empty, and read back from that
        ''' tag.
        ''' </summary>
        Public IDName As String
        ''' <summary>a caption for the symbol or a note for it's meaning</summary>
        Public Caption As String
        ''' <summary>a line object used to draw or position the symbol in the drawing</summary>
        Public CLine As cLine2D
        ''' <summary>kind of symbol... now cuting section line</summary>
        Public SymbType As Symbol2DTypes
        ''' <summary>its color, thk and other draw properties </summary>
        Public DrawProps As sDrawProperties
        ''' <summary>
        ''' Caption settings: drawing takes its font, brush and AllCaps flag from here, and file
        ''' export copies it onto the section line's text boxes.
        ''' </summary>
        Public TextProps As sTextProperties
        ''' <summary>
        ''' Persisted scale factors: WriteToXML omits a value of 1 and ReadFromXML turns a missing
        ''' (zero) value back into 1; the drawing and export routines here do not read them.
        ''' </summary>
        Public ScaleX As Double
        ''' <summary>
        ''' MembTag holds the integer shape index for a section line's end marks, with empty meaning
        ''' 0; DispTag is exposed through DisplayTag.
        ''' </summary>
        Public ScaleY As Double, MembTag As String, DispTag As String
        '''<summary>object handeling tag </summary>
        Public Alive As Boolean, XMLTag As String, Tag As String
        ''' <summary>
        ''' Bounds reported by UpdateBounds for north symbols instead of the extent of CLine.
        ''' </summary>
        Public myBounds As sBounds2D

        ''' <summary>
        ''' Leaves every field at its default, so CLine must be assigned before any draw, move,
        ''' export or bounds call, since each of them uses it.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Dispatches by SymbType; CircleTriangleTextMark shares the north drawing, and types
        ''' without a case draw nothing.
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            ' VB Select Case has no fall-through, so CaptionText draws nothing here.
            Select Case SymbType
                Case Symbol2DTypes.CutSecLine
                    DrawSectionLine(inPaper, inViewer)
                Case Symbol2DTypes.CaptionText
                Case Symbol2DTypes.NorthSymbol, Symbol2DTypes.CircleTriangleTextMark
                    DrawNorthSymbol(inPaper, inViewer)
                Case Symbol2DTypes.LevelSymbol
                    DrawLevelSymbol(inPaper, inViewer)
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Draws a cut-section line along CLine with end marks chosen by MembTag. Everything is
        ''' drawn in a local frame whose origin is the device start of CLine and whose x axis runs
        ''' along the line, so the line itself is simply 0 to L3 on x.
        ''' </summary>
        Private Function DrawSectionLine(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean

            ' GDI+ Rotate turns clockwise on a y-down screen, so the model angle is negated; Int
            ' floors it to whole degrees, so 30.7 gives -30 and -30.7 gives 31.
            Dim l As Double = CLine.AngleDeg
            l = Int(l)
            l = -l
            If Not DrawProps.Visible Then Exit Function
            'since we are using the same paper matrix it apllies for all so need to get the previous one
            Dim CLine1 As cLine2D = inViewer.DeviceLineFromLine2D(CLine)
            ' Both the tick spacing and the stem length derive from the application's arrow size.
            Dim BaseOffset As Double = xApp.GetBasicArrowSize
            Dim L2 As Double = xApp.GetBasicArrowSize

            Dim L3 As Double = CLine1.Length
            '*********** Get Text props  ***************
            Dim TxtFont As Font = TextProps.GetFont
            Dim TxtBrush As Brush = TextProps.GetBrush
            Dim Pen As Pen = DrawProps.GetPen
            Dim Caption1 As String = Caption
            If TextProps.AllCaps Then Caption1 = Caption1.ToUpper
            ' Translate then Rotate on a new Matrix rotates points first and then shifts them, so
            ' local (0,0) lands on the line start; multiplying it into the paper combines it with
            ' the viewer's existing transform.
            Dim fMatrix As New Drawing2D.Matrix
            fMatrix.Translate(CLine1.Pt1.X, CLine1.Pt1.Y)
            fMatrix.Rotate(l)
            ' The saved state is restored at the end so the next entity is not drawn in this
            ' frame.
            Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
            inPaper.MultiplyTransform(fMatrix)
            Dim Shape As Integer
            ' CInt raises an error if MembTag holds non-numeric text.
            If MembTag = "" Then Shape = 0 Else Shape = CInt(MembTag)
            Dim MyMarkStart As SectionMarkTypes = xApp.GetSectionMarkType(Shape)
            Select Case MyMarkStart
                Case SectionMarkTypes.NoMark
                    ' Example with arrow size 10 and device length 100: L4 is 2.5 and L5 is -20,
                    ' giving a main line from -2.5 to 102.5 and four ticks 20 long at x = -2.5,
                    ' 2.5, 97.5 and 102.5, a pair straddling each end.
                    Dim Pts As Integer = 5
                    Dim S As cLines2D = New cLines2D(Pts)
                    Dim L5, L4 As Double
                    L4 = BaseOffset / 4
                    L5 = -L2 * 2
                    S(1) = New cLine2D(-L4, 0, L3 + L4, 0)
                    S(2) = New cLine2D(-L4, 0, -L4, L5)
                    S(3) = New cLine2D(L4, 0, L4, L5)
                    S(4) = New cLine2D(L3 - L4, 0, L3 - L4, L5)
                    S(5) = New cLine2D(L3 + L4, 0, L3 + L4, L5)
                    For I As Integer = 1 To Pts
                        inPaper.DrawLine(Pen, S(I).Pt1F, S(I).Pt2F)
                    Next
                    'Print the tescat
                    L5 = -L2 * 2.5
                    ' Captions sit half an arrow size beyond the tick ends, at y = -25 in the
                    ' example; the first one starts at the inner tick of the start pair.
                    Dim MyPt As New PointF(L4, L5)
                    inPaper.DrawString(Caption1, TxtFont, TxtBrush, MyPt)
                    Dim SiZ As SizeF = inPaper.MeasureString(Caption1, TxtFont)
                    ' The second copy is right-aligned to the inner tick of the end pair by
                    ' subtracting its measured width.
                    MyPt = New PointF(L3 - L4 - SiZ.Width, L5)
                    inPaper.DrawString(Caption1, TxtFont, TxtBrush, MyPt)
                Case SectionMarkTypes.CircTri, SectionMarkTypes.CircTriLine
                    Dim Pts As Integer = 3
                    Dim S As cLines2D = New cLines2D(Pts)
                    ' Stems two arrow sizes long run from each end toward local -y; they are not
                    ' drawn here but passed on as the bases of the two marks.
                    Dim L4 As Double = -L2 * 2
                    S(1) = New cLine2D(0, 0, L3, 0)
                    S(2) = New cLine2D(0, 0, 0, L4)
                    S(3) = New cLine2D(L3, 0, L3, L4)
                    inPaper.DrawLine(Pen, S(1).Pt1F, S(1).Pt2F)
                    ' The marks are stroked with a one-unit pen, while the main line above keeps
                    ' the pen's own width.
                    Pen.Width = 1
                    DrawCicleTriangleTextMark(inPaper, inViewer, S(2), Pen, TxtBrush, TxtFont, BaseOffset, MyMarkStart)
                    DrawCicleTriangleTextMark(inPaper, inViewer, S(3), Pen, TxtBrush, TxtFont, BaseOffset, MyMarkStart)
                Case Else
            End Select
            ' The font, pen and brush come from the property getters and are disposed only after
            ' both marks are done.
            TxtFont.Dispose()
            Pen.Dispose()
            TxtBrush.Dispose()
            inPaper.Restore(iPaperState)

        End Function
        ''' <summary>
        ''' Draws a level mark at the start of CLine: a circle two arrow sizes across with two
        ''' opposite quarters filled, turned by the negated whole-degree line angle like the section
        ''' line.
        ''' </summary>
        Private Function DrawLevelSymbol(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            Dim Angle As Double = CLine.AngleDeg
            Angle = Int(Angle)
            Angle = -Angle
            If Not DrawProps.Visible Then Exit Function
            'since we are using the same paper matrix it apllies for all so need to get the previous one
            Dim CLine1 As cLine2D = inViewer.DeviceLineFromLine2D(CLine)

            Dim BaseOffset As Double = xApp.GetBasicArrowSize
            ' Filled is set and the line color copied into FillColor1 before the brush is taken,
            ' so the quarters are filled in the line color.
            With DrawProps
                .Filled = True
                .FillColor1 = .LineColor
                Dim TxtBrush As Brush = .GetBrush
                Dim Pen As Pen = .GetPen
                Dim fMatrix As New Drawing2D.Matrix
                fMatrix.Translate(CLine1.Pt1.X, CLine1.Pt1.Y)
                fMatrix.Rotate(Angle)
                Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
                inPaper.MultiplyTransform(fMatrix)
                ' With arrow size 10, Di is 20 and Rad 10, so the circle's box runs from (-10,-10)
                ' to (10,10) around the line start.
                Dim Di As Single = CSng(BaseOffset * 2)
                Dim Rad As Single = CSng(0.5 * Di)
                ' GDI+ measures pie angles clockwise from +x on a y-down surface, so 0 to 90 fills
                ' the lower-right quarter and 180 to 270 the upper-left, in the turned frame.
                inPaper.FillPie(TxtBrush, -Rad, -Rad, Di, Di, 0, 90)
                inPaper.FillPie(TxtBrush, -Rad, -Rad, Di, Di, 180, 90)
                inPaper.DrawEllipse(Pen, -Rad, -Rad, Di, Di)
                Pen.Dispose()
                TxtBrush.Dispose()
                inPaper.Restore(iPaperState)
            End With
        End Function


        ''' <summary>
        ''' North mark at the start point of CLine, turned by the line angle: a circle twice the arrow
        ''' size across, a filled triangle pointing along the turned y axis (north), and Caption (or
        ''' "N") beyond its tip.
        ''' </summary>
        Private Function DrawNorthSymbol(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            Dim Angle As Double = CLine.AngleDeg
            Angle = Int(Angle)
            Angle = -Angle
            If Not DrawProps.Visible Then Exit Function
            Dim CLine1 As cLine2D = inViewer.DeviceLineFromLine2D(CLine)

            Dim BaseOffset As Double = xApp.GetBasicArrowSize
            ' The triangle is filled with a brush in the line color, while the caption uses
            ' TextProps.Color.
            Dim TxtBrush As Brush = New SolidBrush(DrawProps.LineColor)
            Dim Pen As Pen = DrawProps.GetPen
            Dim fMatrix As New Drawing2D.Matrix
            fMatrix.Translate(CLine1.Pt1.X, CLine1.Pt1.Y)
            fMatrix.Rotate(Angle)
            Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
            inPaper.MultiplyTransform(fMatrix)
            ' With arrow size 10, Rad is 10: the tip lands at (0,-15) beyond the circle and the
            ' base corners at (-5,7.5) and (5,7.5) inside it.
            Dim Di As Single = CSng(BaseOffset * 2)
            Dim Rad As Single = CSng(0.5 * Di)
            inPaper.DrawEllipse(Pen, -Rad, -Rad, Di, Di)
            ' Device y grows downward, so north is -y.
            Dim Tri() As PointF = {New PointF(0, -1.5F * Rad), New PointF(-0.5F * Rad, 0.75F * Rad), New PointF(0.5F * Rad, 0.75F * Rad)}
            inPaper.FillPolygon(TxtBrush, Tri)
            inPaper.DrawPolygon(Pen, Tri)
            Dim Cap As String = Caption
            ' An empty caption falls back to "N".
            If Cap = "" Then Cap = "N"
            Dim aFont As Font = TextProps.GetFont
            Dim si As SizeF = inPaper.MeasureString(Cap, aFont)
            Dim TextBrush As Brush = New SolidBrush(TextProps.Color)
            ' The text is centred on x by half its measured width, and its bottom edge sits at the
            ' triangle tip.
            inPaper.DrawString(Cap, aFont, TextBrush, -0.5F * si.Width, -1.5F * Rad - si.Height)
            TextBrush.Dispose()
            aFont.Dispose()
            Pen.Dispose()
            TxtBrush.Dispose()
            inPaper.Restore(iPaperState)
            Return True
        End Function

        ''' <summary>
        ''' Draws one end mark of a section line: a stem from inLine's start, a triangle with a
        ''' horizontal base, a circle for CircTriLine, and Caption. It works in the frame
        ''' DrawSectionLine has already set on inPaper, where inLine runs from its start toward -y,
        ''' and that caller passes only CircTri or CircTriLine.
        ''' </summary>
        Public Function DrawCicleTriangleTextMark(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, ByRef inLine As cLine2D, ByVal inPen As Pen, ByVal inBr As Brush, _
                                                  ByVal inFont As Font, ByRef inMarkW As Double, ByVal inType As SectionMarkTypes) As Boolean
            Dim CircH As Double
            Dim TriaW As Double
            Dim TextW As Double
            'get text Height
            Dim si As SizeF = inPaper.MeasureString("Z", inFont)
            Dim pt As PointF
            Dim TextRad As Double = 0.5 * si.Width
            TextW = si.Height * 1.1
            ' A quarter of the mark width, added to the circle radius for CircTriLine so the
            ' triangle stays clear of the circle.
            Dim PenOffset As Double = inMarkW / 4
            '**** Now check for the length of line such that to accopmadate the mark
            Dim L5 As Double = inLine.Length
            Dim CT As Integer = 6
            Dim S As cLines2D = New cLines2D(CT)
            Select Case inType
                Case SectionMarkTypes.NoMark
                Case SectionMarkTypes.CircTriLine
                    ' CircH is the radius that encloses a box half a glyph wide and 1.1 glyphs
                    ' tall. Example: a "Z" measuring 8 by 12 gives TextRad 4, TextW 13.2 and CircH
                    ' = sqrt(16 + 174.24), about 13.79.
                    CircH = Sqrt((TextRad ^ 2) + ((TextW) ^ 2))
                    ' TriaW, the triangle's half-base, is sqrt(2) times the circle radius plus the
                    ' pen offset; with mark width 10 that is (13.79 + 2.5) x 1.414, about 23.04.
                    TriaW = Sqrt(2 * ((CircH + PenOffset) ^ 2))
                    ' A stem shorter than TriaW is lengthened so the mark fits; the drawn stem
                    ' then stops at the circle edge, CircH short of the base.
                    If L5 < TriaW Then L5 = TriaW
                    S(1) = New cLine2D(0, 0, 0, -(L5 - CircH))
                Case SectionMarkTypes.CircTri
                    CircH = Sqrt((TextRad ^ 2) + ((TextW) ^ 2))
                    ' Without the circle the half-base is sqrt(2) x CircH, about 19.51 in the
                    ' example, and the stem need only reach half of that.
                    TriaW = Sqrt(2 * ((CircH) ^ 2))
                    If L5 < TriaW / 2 Then L5 = TriaW / 2
                    S(1) = New cLine2D(0, 0, 0, -L5)
                Case Else

            End Select
            'Now draw the mark triangle
            TextRad = 0.5 * si.Width
            ' The base spans plus and minus TriaW at height -L5 and the apex lies TriaW further
            ' out, so the triangle is twice as wide as it is tall.
            S(2) = New cLine2D(-TriaW, -L5, TriaW, -L5)
            S(3) = New cLine2D(-TriaW, -L5, 0, -(L5 + TriaW))
            S(4) = New cLine2D(0, -(L5 + TriaW), TriaW, -L5)
            'base az 0
            S(5) = New cLine2D(0, -L5, -TextRad, -(L5 + TextW))
            TextRad = 0.5 * si.Width * 0.75
            S(6) = New cLine2D(-TextRad, L5, 0, 0)
            ' Shifting the whole set moves all six pieces, anchors included, to the stem start.
            S.Move(inLine.Pt1.X, inLine.Pt1.Y)
            ' CT - 2 draws only the stem and the three triangle sides.
            For I As Integer = 1 To CT - 2
                inPaper.DrawLine(inPen, S(I).Pt1F, S(I).Pt2F)
            Next
            If inType = SectionMarkTypes.CircTriLine Then
                ' DrawEllipse takes a bounding box, so the box corner is the centre moved back by
                ' the radius on both axes.
                Dim mX As Single = S(CT - 1).Pt1.X - CircH
                Dim mY As Single = S(CT - 1).Pt1.Y - CircH
                inPaper.DrawEllipse(inPen, mX, mY, CSng(CircH * 2), CSng(CircH * 2))
            End If
            Dim pX As Single = S(CT).Pt1.X
            ' The anchor's y is negated, so for a stem starting at y 0 the text spans from -L5
            ' minus one text height to -L5, resting on the triangle base, shifted left by three
            ' eighths of the glyph width.
            Dim pY As Single = -S(CT).Pt1.Y - si.Height
            pt = New PointF(pX, pY)
            inPaper.DrawString(Caption, inFont, inBr, pt)

        End Function
        ''' <summary>move the cline object to new loc</summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
            CLine.Move(inDx, inDy)
        End Sub

        '''<summary> will translate and rotate the 2d obj to fit or align to inLine</summary>
        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            ' Turns by minus the line angle and then moves to the line start;
            ' AlignFromLineToOrigin undoes these steps in reverse order.
            Me.Rotate(-inLine.AngleDeg)
            Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub

        '''<summary> will translate and rotate the 2d obj to fit or align to FromLine To orgin</summary>
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            ' Reverse of AlignFromOriginToLine: the move is undone first, then the turn.
            Me.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Me.Rotate(inRefLine.AngleDeg)

        End Sub

        '''<summary>Flips the current item about an axis. 2= About Y Axis / 1= About X Axis</summary>
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
            'Flip about which axis

        End Sub

        '''<summary>Flips the current item about a given 2D line.</summary>
        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
            'flip about a given line

        End Sub

        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip


        End Sub

        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip


        End Sub

        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip


        End Sub

        '''<summary>rotate the cline about it's fist point</summary>
        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
            ' Symbol transforms touch only CLine, the single source of position, direction and
            ' length for drawing and export.
            Me.CLine.Rotate(inAngle)
        End Sub
        '''<summary>rotate the cline about it's fist point</summary>
        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
            Me.CLine.Rotate(inCX, inCY)
        End Sub

        ''' <summary>
        ''' Scaling CLine changes the section length the next draw uses; arrow size, text and mark
        ''' sizes do not scale with it.
        ''' </summary>
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
            Me.CLine.Scale(inDx, inDy)
        End Sub


        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

        End Sub

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

        End Function


        Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

        End Function

        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As Common.FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
        End Function
        ''' <summary>
        ''' Only cut-section lines produce output; every other symbol type writes nothing.
        ''' </summary>
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
            Select Case SymbType
                Case Symbol2DTypes.CutSecLine
                    Me.WriteSectionLineToGrFile(inGRF)
                Case Symbol2DTypes.NorthSymbol
                Case Symbol2DTypes.CaptionText
                Case Symbol2DTypes.CircleTriangleTextMark
                Case Symbol2DTypes.LevelSymbol
                Case Else
            End Select
        End Function

        ''' <summary>
        ''' File version of DrawSectionLine: the same pieces are built in the local frame, then each
        ''' is rotated by l and moved to the model line's start before writing, since the file
        ''' carries no transform to hold the frame.
        ''' </summary>
        Private Function WriteSectionLineToGrFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            Dim l As Double = CLine.AngleDeg
            l = Int(l)
            ' Same negated whole-degree angle as the screen drawing, so file and screen turn the
            ' pieces the same way.
            l = -l
            If DrawProps.Visible = False Then Exit Function
            'since we are using the same paper matrix it apllies for all so need to get the previous one
            Dim CLine1 As cLine2D = CLine
            Dim BaseOffset As Double = xApp.GetBasicArrowSize
            Dim L2 As Double = xApp.GetBasicArrowSize

            Dim L3 As Double = CLine1.Length
            '*********** Get Text props  ***************
            Dim Caption1 As String = Caption
            If TextProps.AllCaps Then Caption1 = Caption1.ToUpper
            Dim Shape As Integer
            If MembTag = "" Then Shape = 0 Else Shape = CInt(MembTag)
            Dim MyMarkStart As SectionMarkTypes = xApp.GetSectSymbStart(Shape)
            Select Case MyMarkStart
                Case SectionMarkTypes.NoMark
                    Dim Pts As Integer = 5
                    Dim S As cLines2D = New cLines2D(Pts)
                    Dim L5, L4 As Double
                    L4 = BaseOffset / 4
                    L5 = -L2 * 2
                    S(1) = New cLine2D(-L4, 0, L3 + L4, 0)
                    S(2) = New cLine2D(-L4, 0, -L4, L5)
                    S(3) = New cLine2D(L4, 0, L4, L5)
                    S(4) = New cLine2D(L3 - L4, 0, L3 - L4, L5)
                    S(5) = New cLine2D(L3 + L4, 0, L3 + L4, L5)
                    For I As Integer = 1 To Pts
                        S(I).Rotate(l)
                        S(I).Move(CLine.Pt1.X, CLine.Pt1.Y)
                        inGRF.WriteLine2D(S(I))
                    Next
                    'Print the tescat
                    L5 = -L2 * 2.5
                    Dim MyPt As New sPoint2D(L4, L5)
                    MyPt.Rotate(l)
                    MyPt.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    Dim MyTxt As New cTextBox(Caption1, MyPt, l, False)
                    ' Each section caption text box gets the symbol's own TextProps.
                    MyTxt.TextProps = Me.TextProps
                    inGRF.WriteTextBox2D(MyTxt)
                    ' The width comes from TextProps rather than a Graphics measurement, so the
                    ' end caption is still right-aligned to the inner tick as on screen.
                    Dim TextW As Double = TextProps.GetTextWidth(Caption1)
                    MyPt = New sPoint2D(L3 - L4 - TextW, L5)
                    MyTxt = New cTextBox(Caption1, MyPt, l, False)
                    MyTxt.TextProps = Me.TextProps
                    inGRF.WriteTextBox2D(MyTxt)
                Case SectionMarkTypes.CircTri, SectionMarkTypes.CircTriLine
                    Dim Pts As Integer = 3
                    Dim S As cLines2D = New cLines2D(Pts)
                    Dim L4 As Double = -L2 * 2
                    S(1) = New cLine2D(0, 0, L3, 0)
                    S(2) = New cLine2D(0, 0, 0, L4)
                    S(3) = New cLine2D(L3, 0, L3, L4)
                    ' All three pieces are turned and placed first, so each mark receives a stem
                    ' already in model coordinates and reads its direction from it.
                    For I As Integer = 1 To 3
                        S(I).Rotate(l)
                        S(I).Move(CLine1.Pt1.X, CLine1.Pt1.Y)
                    Next
                    inGRF.WriteLine2D(S(1))
                    WriteCicleTriangleTextMarkToGrFile(inGRF, S(2), BaseOffset, MyMarkStart)
                    WriteCicleTriangleTextMarkToGrFile(inGRF, S(3), BaseOffset, MyMarkStart)
                Case Else
            End Select
        End Function

        ''' <summary>
        ''' File version of the mark routine: it builds the same six pieces around a stem along -y,
        ''' then rotates them to the stem's direction and moves them to its start before writing.
        ''' </summary>
        Private Function WriteCicleTriangleTextMarkToGrFile(ByVal inGRF As cGraphicFileWriter, ByRef inLine As cLine2D, ByRef inMarkW As Double, ByVal inType As SectionMarkTypes) As Boolean
            Dim CircH As Double
            Dim TriaW As Double
            Dim TextW As Double
            ' TextH holds the width of "Z" and TextW 1.1 times the text height, the same
            ' quantities the screen version takes from MeasureString.
            Dim TextH As Double = TextProps.GetTextWidth("Z")
            'get text Height
            Dim TextRad As Double = 0.5 * TextH

            TextW = TextProps.GetTextHeight * 1.1
            Dim PenOffset As Double = inMarkW / 4
            '**** Now check for the length of line such that to accopmadate the mark
            Dim L5 As Double = inLine.Length
            Dim CT As Integer = 6
            Dim S As cLines2D = New cLines2D(CT)
            Select Case inType
                Case SectionMarkTypes.NoMark
                Case SectionMarkTypes.CircTriLine
                    CircH = Sqrt((TextRad ^ 2) + ((TextW) ^ 2))
                    TriaW = Sqrt(2 * ((CircH + PenOffset) ^ 2))
                    If L5 < TriaW Then L5 = TriaW
                    S(1) = New cLine2D(0, 0, 0, -(L5 - CircH))
                Case SectionMarkTypes.CircTri
                    CircH = Sqrt((TextRad ^ 2) + ((TextW) ^ 2))
                    TriaW = Sqrt(2 * ((CircH) ^ 2))
                    If L5 < 0.5 * TriaW Then L5 = 0.5 * TriaW
                    S(1) = New cLine2D(0, 0, 0, -L5)
                Case Else

            End Select
            'Now draw the mark triangle
            TextRad = 0.5 * TextH
            S(2) = New cLine2D(-TriaW, -L5, TriaW, -L5)
            S(3) = New cLine2D(-TriaW, -L5, 0, -(L5 + TriaW))
            S(4) = New cLine2D(0, -(L5 + TriaW), TriaW, -L5)
            'baz zero
            S(5) = New cLine2D(0, -L5, -TextRad, -(L5 + TextW))
            TextRad = 0.5 * TextH * 0.75
            S(6) = New cLine2D(-TextRad, L5, 0, 0)
            Dim Az As Double = inLine.AngleDeg
            ' The caption anchor's offset from the stem start is negated, as the screen draw does
            ' in its frame at the line start.
            Dim MyPt As New sPoint2D(S(CT).Pt1.X, -S(CT).Pt1.Y - TextH)
            ' The pieces are built with the stem along -Y (270 degrees) and turned with the stem.
            ' Rotate turns clockwise, so a stem at Az takes 270 - Az.
            S.Rotate(270 - Az)
            MyPt.Rotate(270 - Az)
            S.Move(inLine.Pt1.X, inLine.Pt1.Y)
            MyPt.Move(inLine.Pt1.X, inLine.Pt1.Y)
            ' As on screen, the last two pieces are only anchors and are not written.
            For I As Integer = 1 To CT - 2
                inGRF.WriteLine2D(S(I))
            Next
            If inType = SectionMarkTypes.CircTriLine Then
                ' After the rotation and move, S(5).Pt1 is the base centre in model coordinates
                ' and is written as the centre of a circle of radius CircH.
                Dim mX As Single = S(CT - 1).Pt1.X
                Dim mY As Single = S(CT - 1).Pt1.Y
                Dim ppt As New sPoint2D(mX, mY)
                inGRF.WriteCircle2D(ppt, CircH, DrawProps)
            End If
            ' The caption box takes the stem angle Az itself, not 270 - Az.
            Dim MyTxt As New cTextBox(Caption, MyPt, Az, False)
            inGRF.WriteTextBox2D(MyTxt)
        End Function

        ''' <summary>
        ''' Writes only non-empty strings and scales other than 1, then the enum name of SymbType,
        ''' both property blocks, and CLine's end points as X1, Y1, X2, Y2 attributes.
        ''' </summary>
        Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            ' An unset tag becomes "Symbol2D" and is kept in XMLTag, so ReadFromXML on the same
            ' object recognizes the closing tag.
            If XMLTag = "" Then XMLTag = "Symbol2D"
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
                If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
                If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
                If MembTag <> "" Then .WriteValueLine("MembTag", MembTag, inTabs + 1)
                If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)

                If ScaleX <> 1 Then .WriteValueLine("ScaleX", xApp.DblToStr(ScaleX), inTabs + 1)
                If ScaleY <> 1 Then .WriteValueLine("ScaleY", xApp.DblToStr(ScaleY), inTabs + 1)
                .WriteValueLine("SymbType", SymbType.ToString, inTabs + 1)
                DrawProps.WriteToXML(inFile, inTabs + 1, "DrawProperties")
                TextProps.WriteToXML(inFile, inTabs + 1)
                .WriteAttributeLine("CLine", inTabs + 1, "X1", xApp.DblToStr(CLine.Pt1.X), "Y1", xApp.DblToStr(xApp.DblToStr(CLine.Pt1.Y)), "X2", xApp.DblToStr(CLine.Pt2.X), "Y2", xApp.DblToStr(xApp.DblToStr(CLine.Pt2.Y)))

                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub

        ''' <summary>
        ''' Reads line by line and assigns fields by tag name, skipping unknown tags. Only the
        ''' closing tag marks the symbol alive, so a file that ends before it leaves Alive
        ''' unchanged.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Do Until inFile.EOF
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "Caption"
                        Me.Caption = inFile.ValString
                    Case "IDName"
                        Me.IDName = inFile.ValString
                    Case "DispTag"
                        Me.DispTag = inFile.ValString
                    Case "MembTag"
                        Me.MembTag = inFile.ValString
                    Case "Tag"
                        Me.Tag = inFile.ValString
                    Case "ScaleX"
                        Me.ScaleX = inFile.ValDouble
                    Case "ScaleY"
                        Me.ScaleY = inFile.ValDouble
                    Case "SymbType"
                        ' Enum.Parse raises an error on a name that is not a Symbol2DTypes member.
                        Me.SymbType = CInt([Enum].Parse(GetType(Symbol2DTypes), inFile.ValString))
                    Case "CLine"
                        Me.CLine = New cLine2D(inFile.AttributesDouble(","))
                    Case "DrawProperties"
                        ' Assigns through the DrawProperties property, which stores into
                        ' DrawProps.
                        Me.DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                    Case "TextProperties"
                        Me.TextProps.FromAttrPairList(inFile.AttributesPairString)
                    Case "/" + XMLTag, inEndTag
                        ' Zero scales mean the tags were absent, because WriteToXML skips the
                        ' value 1.
                        If Me.ScaleX = 0 Then Me.ScaleX = 1
                        If Me.ScaleY = 0 Then Me.ScaleY = 1
                        Me.Alive = True
                        Exit Sub
                End Select
            Loop

        End Sub


#Region "Properties iGraphicEntity2D"

#Region "Borders and Related"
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

#End Region

#Region "Status"
        ''' <summary>object used or not</summary>
        Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
            Get
                Return Alive
            End Get
            Set(ByVal Value As Boolean)
                Alive = Value
            End Set
        End Property

        ''' <summary>
        ''' Maps the interface's Tag onto the public Tag field.
        ''' </summary>
        Private Property iGraphicEntity2D_Tag() As String Implements iGraphicEntity2D.Tag
            Get
                Return Tag
            End Get
            Set(ByVal Value As String)
                Tag = Value
            End Set
        End Property


        Public Property Edited As Boolean Implements iGraphicEntity2D.Edited
            Get

            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

#End Region

#Region "Draw related"
        Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                Return TextProps
            End Get
            Set(ByVal Value As sTextProperties)
                TextProps = Value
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
#End Region

#End Region


#Region "Support Function"
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            ' Starts from fresh bounds, so the result holds this symbol's extent alone.
            GetBounds = New sBounds2D(0.0) : UpdateBounds(GetBounds)
        End Function

        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

            'a staright symbol lies on line
            Select Case Me.SymbType
                ' North symbols report the stored myBounds; all other types report the extent of
                ' CLine.
                Case Common.Symbol2DTypes.NorthSymbol
                    inBound.Update(myBounds)
                Case Else
                    Me.CLine.UpdateBounds(inBound)
            End Select
        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        End Function


#End Region
        ''' <summary>
        ''' Stored in DispTag, which XML keeps under "DispTag".
        ''' </summary>
        Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
            Get
                Return DispTag
            End Get
            Set(ByVal Value As String)
                DispTag = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the fixed entity code "11".
        ''' </summary>
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            Return CStr(11)
        End Function


        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

        End Sub
    End Class

End Namespace
