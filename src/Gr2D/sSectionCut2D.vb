' Stores a section-cut marker for a 2D drawing and draws it: a cut line with a mark at each end, a
' caption and an optional reference tag. It also reads and writes its settings as XML. Draw2D
' hands off to DrawSectionLine, which builds a GDI frame whose origin is the device start point of
' CLine and whose x axis runs along the cut. It draws the line, then picks the start and end mark
' types from xApp using the number held in MembTag; circle-and-triangle marks go through
' DrawCicleTriangleTextMark in that same frame. Move, rotate, scale and bounds work on CLine
' alone, and WriteToXML and ReadFromXML share tag names, so a written node reads back into these
' fields.
Imports ZENLELIX.ZENLELIXCommon
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
    ''' <summary>
    ''' a structure to store and manipulate section cut data
    ''' </summary>
    <cClassIDAttribute("1f76ae31-cd40-42a3-936b-640f33da9897")> _
    Public Class sSectionCut2D
        Implements iGraphicEntity2D, IComparable, ZENLELIX.LorvoLix.Common.iXMLDataFile

        Public IDName As String
        ''' <summary>
        ''' Identifier of the view this cut is taken from; set by the model-type constructor and
        ''' written to and read from XML, but not read by the drawing code.
        ''' </summary>
        Public BaseViewID As String

        ''' <summary>
        ''' Drawn beside Simple180 marks and with circle-triangle marks; it is upper-cased at draw
        ''' time when TextProps.AllCaps is set, and the stored value is left as it is.
        ''' </summary>
        Public Caption As String
        ''' <summary>
        ''' Cut line in model coordinates; move, rotate and scale act on it, and the viewer maps it
        ''' to device space on each draw.
        ''' </summary>
        Public CLine As cLine2D
        ''' <summary>
        ''' Written to and read from XML, but drawing takes the mark types from
        ''' xApp.GetSectSymbStart and GetSectSymbEnd and does not read this field or EndSymb.
        ''' </summary>
        Public StartSymb As SectionMarkTypes
        Public EndSymb As SectionMarkTypes
        ''' <summary>
        ''' Its Visible flag decides whether anything is drawn at all, and its pen draws both the
        ''' cut line and the marks.
        ''' </summary>
        Public DrawProps As sDrawProperties
        Public TextProps As sTextProperties
        ''' <summary>
        ''' Set by one constructor; drawing picks mark types through MembTag, not through this
        ''' field.
        ''' </summary>
        Public ModelType As Integer
        ''' <summary>
        ''' ViewDepth and Flipped are only stored and serialized; each is written only when it is
        ''' not 0 or False.
        ''' </summary>
        Public ViewDepth As Double
        Public Flipped As Boolean
        ''' <summary>
        ''' ScaleX and ScaleY are set to 1 by the parameter constructors and written only when they
        ''' differ from 1; Scale does not change them.
        ''' </summary>
        Public ScaleX As Double
        Public ScaleY As Double
        ''' <summary>
        ''' Converted with CInt at draw time to choose the mark types: empty means 0, and text that
        ''' is not a number makes the conversion throw.
        ''' </summary>
        Public MembTag As String
        ''' <summary>
        ''' Drawn inside the circle of a CircTriLine mark when it is not empty.
        ''' </summary>
        Public RefTag As String
        Public DispTag As String
        ''' <summary>
        ''' Set True by the parameter constructors and when ReadFromXML reaches its closing tag.
        ''' </summary>
        Public Alive As Boolean
        ''' <summary>
        ''' Name of the XML node; WriteToXML fills in SectionCut2D when it is empty, and ReadFromXML
        ''' stops on its closing form.
        ''' </summary>
        Public XMLTag As String
        Public Tag As String


        ''' <summary>
        ''' Leaves every field at its default, so ScaleX and ScaleY are 0, Alive is False and the
        ''' line, strings and symbols stay unset until assigned or read from XML.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Builds a live cut for a given model type and base view, with Simple symbols at both ends
        ''' and unit scale.
        ''' </summary>
        Sub New(ByVal inCap As String, ByVal inModelType As Integer, ByVal inBaseViewID As String, ByVal inLine As cLine2D)
            '***************************
            Caption = inCap
            CLine = inLine
            ModelType = inModelType
            ScaleX = 1
            ScaleY = 1
            Alive = True
            StartSymb = SectionMarkTypes.Simple
            EndSymb = SectionMarkTypes.Simple
            BaseViewID = inBaseViewID
            ' Str puts a leading space before a non-negative number, so model type 3 becomes " 3";
            ' CInt in DrawSectionLine reads it back as 3.
            MembTag = Str(inModelType)
            ModelType = inModelType
            '***************************
        End Sub

        ''' <summary>
        ''' Builds a live cut with explicit start and end symbols; MembTag, ModelType and BaseViewID
        ''' stay unset, so drawing uses member number 0.
        ''' </summary>
        Sub New(ByVal inStartSymb As SectionMarkTypes, ByVal inEndSymb As SectionMarkTypes, ByVal inCap As String, ByVal inLine As cLine2D)
            '***************************
            Caption = inCap
            CLine = inLine
            StartSymb = inStartSymb
            EndSymb = inEndSymb
            ScaleX = 1
            ScaleY = 1
            Alive = True
            '***************************
        End Sub

        ''' <summary>
        ''' drawing section cut
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Draw2D
            '**********************************************************************
            Call DrawSectionLine(inPaper, inViewer)
            '**********************************************************************
        End Sub  'draw

        ''' <summary>
        ''' draws the section cut line with its start and end marks
        ''' </summary>
        Private Function DrawSectionLine(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            '***********************************************************************
            Dim ang As Double
            Dim langth As Double
            Dim tform As System.Drawing.Drawing2D.Matrix
            Dim hBrush As System.Drawing.Brush
            Dim strDisp As String
            Dim hFont As System.Drawing.Font
            Dim nlines As Integer
            Dim LSection As cLine2D
            Dim ltmp As cLine2D
            Dim dev_L1 As cLine2D
            Dim hPen As System.Drawing.Pen
            Dim ang1 As Double
            Dim ang2 As Double
            Dim ptempF As New PointF()
            Dim Lsh As System.Drawing.SizeF
            Dim symb As SectionMarkTypes
            ''****************************
            ang = CLine.AngleDeg
            ' The rotation angle comes from the model line and is negated before it goes to the
            ' GDI matrix, while the length comes from the device line, so distances along the
            ' local x axis are in device units.
            ang = -ang
            ' When the draw properties are not visible, nothing is drawn and no font, pen or brush
            ' is created.
            If DrawProps.Visible Then
                dev_L1 = inViewer.DeviceLineFromLine2D(CLine)
                ' Both values come from the same arrow size: ang2 serves as the mark width and
                ' ang1 as the unit for mark height and text offset, so size 10 gives marks 5 wide
                ' and 20 high.
                ang2 = ZENLELIX.LorvoLix.Common.xApp.GetBasicArrowSize()
                ang1 = ZENLELIX.LorvoLix.Common.xApp.GetBasicArrowSize()
                langth = dev_L1.Length()

                ' The font, brush and pen fetched here are disposed at the end of this branch, so
                ' none of them may be kept past this call.
                hFont = TextProps.GetFont
                hBrush = TextProps.GetBrush
                hPen = DrawProps.GetPen
                strDisp = Caption
                If TextProps.AllCaps Then
                    strDisp = strDisp.ToUpper
                End If

                ' The frame goes on top of the paper's own transform (a printer moves the page to
                ' its margin), and Restore at the end brings that transform back.
                tform = New System.Drawing.Drawing2D.Matrix()
                ' Translate then Rotate puts the origin at the device start point with the x axis
                ' along the cut, so every mark below uses plain local coordinates: the start is at
                ' x = 0 and the end at x = langth.
                tform.Translate(dev_L1.Pt1.X, dev_L1.Pt1.Y)
                tform.Rotate(ang)
                Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
                inPaper.MultiplyTransform(tform)

                Dim ic As Integer
                ' An empty MembTag selects entry 0 for both mark lookups.
                If MembTag = "" Then
                    ic = 0
                Else
                    ic = CInt(MembTag)
                End If

                ' The cut line runs along the local x axis from the origin to the device length
                ' and is drawn with the pen at its original width, before any mark changes that
                ' width.
                LSection = New cLine2D(0.0#, 0.0#, langth, 0.0#)
                inPaper.DrawLine(hPen, LSection.Pt1F(), LSection.Pt2F())

                ' The start mark type comes from xApp keyed by the member number; a type not
                ' listed in this Select draws no start mark.
                symb = Common.xApp.GetSectSymbStart(ic)
                Select Case symb
                    Case SectionMarkTypes.Simple
                        nlines = 2
                        Dim lineArr As New cLines2D(nlines)
                        Dim dx As Double
                        Dim dy As Double
                        Dim i As Integer
                        ' Simple start mark: a tick two units high on the negative-y side and a
                        ' diagonal from half a unit along the line to the tick's tip; with arrow
                        ' size 10 the lines are (0,0)-(0,-20) and (5,0)-(0,-20).
                        dx = ang2 / 2
                        dy = (-ang1 * 2)
                        ' This changes the shared pen, so every later mark in this call, including
                        ' the end mark, is drawn 1 wide.
                        hPen.Width = 1
                        lineArr(1) = New cLine2D(0, 0, 0, dy)
                        lineArr(2) = New cLine2D(dx, 0, 0, dy)
                        For i = 1 To nlines
                            inPaper.DrawLine(hPen, lineArr(i).Pt1F(), lineArr(i).Pt2F)
                        Next
                    Case SectionMarkTypes.Simple180 : '180 degree cut
                        nlines = 2
                        Dim lineArr As New cLines2D(nlines)
                        Dim dx As Double
                        Dim dy As Double
                        Dim i As Integer
                        ' Simple180 start: two parallel ticks half a unit apart, with the
                        ' caption's top-left at (dx, -2.5 units); arrow size 10 gives ticks at x =
                        ' 0 and 5 and text at (5,-25), drawn with the pen at the width DrawProps
                        ' gave it.
                        dx = ang2 / 2
                        dy = (-ang1 * 2)
                        lineArr(1) = New cLine2D(0.0#, 0.0#, 0.0#, dy)
                        lineArr(2) = New cLine2D(dx, 0, dx, dy)
                        For i = 1 To nlines
                            inPaper.DrawLine(hPen, lineArr(i).Pt1F(), lineArr(i).Pt2F())
                        Next
                        dy = (-ang1 * 2.5#)
                        ptempF = New PointF(dx, dy)
                        inPaper.DrawString(strDisp, hFont, hBrush, ptempF)
                    Case SectionMarkTypes.CircTri, _
                     SectionMarkTypes.CircTriLine : 'triangle on a circle
                        Dim dy As Double
                        dy = (-ang1 * 2)
                        ' The circle-triangle symbol stands on a stem from the origin to two units
                        ' out, which the helper may lengthen so the symbol fits.
                        ltmp = New cLine2D(0, 0, 0, dy)
                        hPen.Width = 1

                        DrawCicleTriangleTextMark(inPaper, inViewer, ltmp, hPen, hBrush, hFont, ang2, symb)

                End Select

                ' The end type is looked up the same way with the same member number and does not
                ' depend on the start type.
                symb = Common.xApp.GetSectSymbEnd(ic)
                Select Case symb
                    Case SectionMarkTypes.Simple
                        nlines = 2
                        Dim lineArr As New cLines2D(nlines)
                        Dim dx As Double
                        Dim dy As Double
                        Dim i As Integer
                        dx = ang2 / 2
                        dy = (-ang1 * 2)
                        hPen.Width = 1
                        ' Mirror of the Simple start mark at the far end: the diagonal starts half
                        ' a unit back from the end and meets the tick's tip at x = langth.
                        lineArr(1) = New cLine2D(langth - dx, 0, langth, dy)
                        lineArr(2) = New cLine2D(langth, 0, langth, dy)
                        For i = 1 To nlines
                            inPaper.DrawLine(hPen, lineArr(i).Pt1F(), lineArr(i).Pt2F)
                        Next
                    Case SectionMarkTypes.Simple180 : '180 degree cut
                        nlines = 2
                        Dim lineArr As New cLines2D(nlines)
                        Dim dx As Double
                        Dim dy As Double
                        Dim i As Integer
                        dx = ang2 / 2
                        dy = (-ang1 * 2)
                        ' Ticks sit at langth - dx and langth; their width is whatever the pen has
                        ' after the start mark, 1 if that mark narrowed it.
                        lineArr(1) = New cLine2D(langth - dx, 0.0#, langth - dx, dy)
                        lineArr(2) = New cLine2D(langth, 0, langth, dy)
                        For i = 1 To nlines
                            inPaper.DrawLine(hPen, lineArr(i).Pt1F(), lineArr(i).Pt2F())
                        Next
                        dy = (-ang1 * 2.5#)
                        ptempF = New PointF(dx, dy)
                        Lsh = inPaper.MeasureString(strDisp, hFont)
                        ' The end caption is right-aligned so its right edge touches the inner
                        ' tick; length 200, arrow size 10 and a caption 30 wide give x = 200 - 5 -
                        ' 30 = 165.
                        ptempF = New PointF(langth - dx - Lsh.Width, dy)
                        inPaper.DrawString(strDisp, hFont, hBrush, ptempF)
                    Case SectionMarkTypes.CircTri, _
                          SectionMarkTypes.CircTriLine : 'triangle on a circle
                        Dim dy As Double
                        dy = (-ang1 * 2)
                        ' Same circle-triangle symbol as at the start, with its stem standing at
                        ' the end of the cut.
                        ltmp = New cLine2D(langth, 0, langth, dy)
                        hPen.Width = 1
                        DrawCicleTriangleTextMark(inPaper, inViewer, ltmp, hPen, hBrush, hFont, ang2, symb)

                End Select

                ' Disposed only on this path. Restored so later entities drawn on the same Graphics
                ' are not rotated into this frame.
                hFont.Dispose()
                hPen.Dispose()
                hBrush.Dispose()
                inPaper.Restore(iPaperState)
            End If 'visible

            '***********************************************************************
        End Function 'draw secion line

        ''' <summary>
        ''' draw an empty circle in a triangle with the text Caption below the circle
        '''
        ''' </summary>

        Public Function DrawCicleTriangleTextMark(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, _
                ByRef inLine As cLine2D, ByVal inPen As System.Drawing.Pen, ByVal inBr As System.Drawing.Brush, ByVal inFont As System.Drawing.Font, _
                ByRef inMarkW As Double, ByVal inType As SectionMarkTypes) As Boolean
            '**************************************************************************
            Dim tsize As SizeF
            Dim p0 As PointF
            Dim w As Double  'width
            Dim h As Double  'height
            Dim dxy As Double
            Dim depth As Double  'for depth
            Dim nlines As Integer
            Dim CL As cLines2D
            Dim r1 As Double
            Dim r2 As Double

            'text width
            tsize = inPaper.MeasureString("Z", inFont)
            ' Sizes come from one letter Z in the caption font, with w half its width and h 1.1
            ' times its height, so the symbol scales with the font and not with the caption
            ' length.
            w = 0.5 * tsize.Width
            h = (tsize.Height) * 1.1
            ' dxy is a quarter of the caller's mark width and is used as clearance between circle
            ' and triangle.
            dxy = inMarkW / 4
            ' depth starts as the caller's stem length and ends as the distance from the stem foot
            ' to the circle centre and triangle base.
            depth = inLine.Length()

            nlines = 6
            CL = New cLines2D(nlines)

            Select Case inType
                Case SectionMarkTypes.Simple180
                    'nothing
                Case SectionMarkTypes.CircTriLine
                    ' r1, the circle radius, is the diagonal of a w by h box; r2 = (r1 + dxy) *
                    ' sqrt 2 is the triangle's half-base and height, and depth grows to at least
                    ' r2. A Z 8 by 12, mark width 10 and stem 20 give r1 about 13.79, r2 about
                    ' 23.04 and depth 23.04; the stem stops at -(depth - r1), the circle's near
                    ' edge.
                    r1 = Math.Sqrt((w ^ 2.0#) + (h ^ 2.0#))
                    r2 = Math.Sqrt((2.0# * (r1 + dxy) ^ 2.0#))
                    If depth < r2 Then depth = r2
                    CL(1) = New cLine2D(0, 0, 0.0#, -(depth - r1))
                Case SectionMarkTypes.CircTri
                    ' CircTri uses a box 0.8 times as wide and no clearance, so r2 = r1 * sqrt 2,
                    ' depth grows only to half of r2, and the stem runs all the way to the
                    ' triangle base.
                    w *= 0.8
                    r1 = Math.Sqrt((w ^ 2.0#) + (h ^ 2.0#))
                    r2 = Math.Sqrt((2.0# * (r1) ^ 2.0#))
                    If depth < 0.5 * r2 Then depth = 0.5 * r2
                    CL(1) = New cLine2D(0, 0, 0, -depth)
            End Select

            ' Restores the full half-width of Z, undoing the CircTri narrowing before the anchor
            ' lines are built.
            w = 0.5 * tsize.Width

            ' Triangle: the base passes through (0, -depth) and spans 2 * r2, and the sides meet
            ' at an apex r2 further from the cut.
            CL(2) = New cLine2D(-r2, -depth, r2, -depth)
            CL(3) = New cLine2D(-r2, -depth, 0.0#, -(depth + r2))
            CL(4) = New cLine2D(0.0#, (-(depth + r2)), r2, -depth)

            ' Not drawn; its first point is the circle centre used for the ellipse.
            CL(5) = New cLine2D(0.0#, -depth, (-w), -(depth + h))
            w = 0.5 * tsize.Width * 0.75 'make arrow a bit thinner than text
            ' Not drawn either; its first point anchors the caption, and its +depth becomes -depth
            ' once the y value is negated when the text is placed.
            CL(6) = New cLine2D(-w, depth, 0.0#, 0.0#)

            ' Shifts the whole symbol to the caller's stem foot; both callers pass stems that
            ' start at y = 0, and the text placement below relies on that when it negates a y
            ' value.
            CL.Move(inLine.Pt1.X, inLine.Pt1.Y)

            Dim j As Integer
            ' Draws only the stem and the three triangle sides; the last two lines serve as
            ' anchors.
            For j = 1 To nlines - 2
                inPaper.DrawLine(inPen, CL(j).Pt1F, CL(j).Pt2F)
            Next

            'full circle
            If inType = SectionMarkTypes.CircTriLine Then
                ' The circle's bounding box is its centre minus r1 on each axis and 2 * r1 square;
                ' in the example, centre (0,-23.04) gives a box starting at (-13.79,-36.83).
                Dim rx As Single = CL(nlines - 1).Pt1.X - r1
                Dim ry As Single = CL(nlines - 1).Pt1.Y - r1
                inPaper.DrawEllipse(inPen, rx, ry, CSng(r1 * 2), CSng(r1 * 2))
            End If

            'text
            Dim x As Single = CL(nlines).Pt1.X
            ' The caption's top-left sits 0.375 of a Z width left of the stem and one text height
            ' above the circle centre, so its bottom rests on the centre line; in the example y =
            ' -23.04 - 12 = -35.04.
            Dim y As Single = (-CL(nlines).Pt1.Y - tsize.Height)
            p0 = New PointF(x, y)
            inPaper.DrawString(Caption, inFont, inBr, p0)

            'for full circle mark draw the reference tag inside the circle
            If inType = SectionMarkTypes.CircTriLine Then
                If RefTag <> "" Then
                    Dim nf As sTextProperties = TextProps
                    ' The tag font shrinks with tag length: up to 5 characters get size 8, longer
                    ' tags get 40 / length with a floor of 6, so 6 characters give about 6.67 and
                    ' 8 give 6.
                    If RefTag.Length <= 5 Then
                        nf.Size = 8
                    Else
                        nf.Size = 40 / RefTag.Length
                    End If
                    If nf.Size < 6 Then
                        nf.Size = 6
                    End If
                    nf.Bold = False
                    Dim rf As Font = nf.GetFont
                    Dim br As Brush = nf.GetBrush
                    tsize = inPaper.MeasureString(RefTag, rf)
                    ' The tag moves left by 0.9 of its half width from the caption's x, and its
                    ' top sits on the circle centre line, on the other side of that line from the
                    ' caption.
                    x -= CSng(0.9 * (tsize.Width / 2.0F))
                    y = (-CL(nlines).Pt1.Y)
                    p0 = New PointF(x, y)

                    inPaper.DrawString(RefTag, rf, br, p0)
                End If
            End If

            '**************************************************************************
        End Function

        ''' <summary>
        ''' Only CLine moves; the marks and text are rebuilt from it on every draw, so nothing else
        ''' needs shifting.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Move
            '******************************
            CLine.Move(inDx, inDy)
            '******************************
        End Sub

        ''' <summary>
        ''' Rotation comes first, then translation to the line's start; AlignFromLineToOrigin runs
        ''' the same two steps in the opposite order with opposite signs.
        ''' </summary>
        Public Sub AlignFromOriginToLine(ByVal inLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.AlignFromOriginToLine
            '******************************
            Rotate(-inLine.AngleDeg)
            Move(inLine.Pt1.X, inLine.Pt1.Y)
            '******************************
        End Sub

        ''' <summary>
        ''' Translates by the negated start point, then rotates by the positive line angle, the
        ''' reverse order of AlignFromOriginToLine.
        ''' </summary>
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.AlignFromLineToOrigin
            '******************************
            Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Rotate(inRefLine.AngleDeg)
            '******************************
        End Sub

        Public Sub FlipAboutAxis(ByVal inAxis As ZENLELIX.LorvoLix.Common.FlipAxisTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.FlipAboutAxis
            '******************************************************************************
            '******************************************************************************
        End Sub

        Public Sub FlipAboutLine(ByVal inLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.FlipAboutLine
            '******************************************************************************
            '******************************************************************************
        End Sub

        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Clip
            '******************************************************************************
        End Sub

        Public Sub Clip(ByVal inPg As ZENLELIX.LorvoLix.Gr2D.cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Clip
            '******************************************************************************

            '******************************************************************************
        End Sub

        Public Sub Clip(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Clip
            '******************************************************************************
            '******************************************************************************
        End Sub

        Public Sub Rotate(ByVal inAngle As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Rotate
            '******************************************************************************
            CLine.Rotate(inAngle)
            '******************************************************************************
        End Sub

        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Rotate
            '******************************************************************************
            CLine.Rotate(inCX, inCY)
            '******************************************************************************
        End Sub

        ''' <summary>
        ''' Scales the cut line only; the ScaleX and ScaleY fields keep their values.
        ''' </summary>
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Scale
            '******************************************************************************
            CLine.Scale(inDx, inDy)
            '******************************************************************************
        End Sub

        ''' <summary>
        ''' scales this entity and its contents so that it best fits
        ''' proportionally within this rectangle
        ''' the entity is always scaled so that its depth and height are in the same
        ''' proportion as the super rectangle's
        ''' </summary>
        ''' <param name="inRect"></param>
        ''' <param name="inKeepAspect"></param>
        ''' <remarks></remarks>
        Public Sub ScaleToFitInRectangle(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D, ByVal inKeepAspect As Boolean) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ScaleToFitInRectangle
            '*************************************************************
            '*************************************************************
        End Sub

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.SelectAtPoint
            '******************************************
            '******************************************
        End Function

        Public Function SelectInRectangle(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D) As Boolean Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.SelectInRectangle
            '******************************************
            '******************************************
        End Function

        Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) Implements ZENLELIX.LorvoLix.Common.iXMLDataFile.WriteToXML, iGraphicEntity2D.WriteToXML
            '********************************************************************************************
            If XMLTag = "" Then XMLTag = "SectionCut2D"
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                ' Text fields are written only when non-empty, and numbers only when not at their
                ' default, so a reader keeps its own value for any field left out.
                If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
                If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
                If BaseViewID <> "" Then .WriteValueLine("BaseViewID", BaseViewID, inTabs + 1)
                If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
                If MembTag <> "" Then .WriteValueLine("MembTag", MembTag, inTabs + 1)
                If RefTag <> "" Then .WriteValueLine("RefTag", RefTag, inTabs + 1)
                If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
                If Me.ScaleX <> 1 Then .WriteValueLine("ScaleX", xApp.DblToStr(Me.ScaleX), inTabs + 1)
                If Me.ScaleY <> 1 Then .WriteValueLine("ScaleY", xApp.DblToStr(Me.ScaleY), inTabs + 1)
                If Me.Flipped Then .WriteValueLine("Flipped", Str(Me.Flipped), inTabs + 1)
                If Me.ViewDepth <> 0 Then .WriteValueLine("ViewDepth", xApp.DblToStr(Me.ViewDepth), inTabs + 1)
                ' Both symbols are always written, as enum names that ReadFromXML turns back into
                ' values with Enum.Parse.
                .WriteValueLine("StartSymb", StartSymb.ToString, inTabs + 1)
                .WriteValueLine("EndSymb", EndSymb.ToString, inTabs + 1)
                ' Only the draw properties get a node; TextProps is not written, so a cut read
                ' back keeps whatever text properties it already had.
                DrawProps.WriteToXML(inFile, inTabs + 1, "DrawProperties")

                ' The line goes out as one CLine element with X1, Y1, X2 and Y2 attributes.
                .WriteAttributeLine("CLine", inTabs + 1, "X1", xApp.DblToStr(CLine.Pt1.X), "Y1", xApp.DblToStr(CDbl(xApp.DblToStr(CLine.Pt1.Y))), "X2", xApp.DblToStr(CLine.Pt2.X), "Y2", xApp.DblToStr(CDbl(xApp.DblToStr(CLine.Pt2.Y))))

                .WriteNodeEnd(XMLTag, inTabs)
            End With
            '********************************************************************************************
        End Sub

        Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements ZENLELIX.LorvoLix.Common.iXMLDataFile.ReadFromXML, iGraphicEntity2D.ReadFromXML
            '********************************************************************************************
            With inFile
                ' Reads line by line until a closing tag matches or the file ends; tags not listed
                ' below are skipped.
                Do While Not .EOF
                    .ReadNextLine()
                    Dim s1 As String = inFile.TagText
                    Select Case s1
                        Case "Caption" : Caption = .ValString
                        Case "IDName" : IDName = .ValString
                        Case "BaseViewID" : BaseViewID = .ValString
                        Case "DispTag" : DispTag = .ValString
                        Case "MembTag" : MembTag = .ValString
                        Case "RefTag" : RefTag = .ValString
                        Case "Tag" : Tag = .ValString
                        Case "ScaleX" : Me.ScaleX = .ValDouble()
                        Case "ScaleY" : Me.ScaleY = .ValDouble()
                        Case "ViewDepth" : Me.ViewDepth = .ValDouble()
                        Case "Flipped" : Me.Flipped = .ValBool
                        ' Enum.Parse throws when the stored name is not a SectionMarkTypes member.
                        Case "StartSymb" : StartSymb = [Enum].Parse(GetType(SectionMarkTypes), .ValString)
                        Case "EndSymb" : EndSymb = [Enum].Parse(GetType(SectionMarkTypes), .ValString)
                        Case "CLine" : CLine = New cLine2D(.AttributesDouble(","))
                        ' Goes through the DrawProperties property, which stores the value in
                        ' DrawProps.
                        Case "DrawProperties" : DrawProperties = New sDrawProperties(.AttributesString(","))
                        ' On a fresh object XMLTag is empty, so the loop ends on inEndTag; Alive
                        ' becomes True only here, so a read that reaches end of file first leaves
                        ' it as it was.
                        Case "/" & XMLTag, inEndTag
                            Alive = True
                            Exit Sub
                    End Select
                Loop
            End With
            '********************************************************************************************
        End Sub

        Public Function WriteToGraphicFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.WriteToGraphicFile
            '**************************************
        End Function

        Public Function ReadFromGraphicFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ReadFromGraphicFile
            '**************************************
        End Function

        '**************************************
        '**************************************

        Public Property TextProperties() As ZENLELIX.LorvoLix.Gr2D.sTextProperties Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.TextProperties
            '**************************************
            Get
                Return TextProps
            End Get
            Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sTextProperties)
                '****************************************************
                TextProps = Value
                '****************************************************
            End Set
        End Property
        Public Property DrawProperties() As ZENLELIX.LorvoLix.Gr2D.sDrawProperties Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.DrawProperties
            '**************************************
            Get
                Return DrawProps
            End Get
            Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sDrawProperties)
                '****************************************************
                DrawProps = Value
                '****************************************************
            End Set
        End Property
        Public Property IsAlive() As Boolean Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.IsAlive
            Get
                IsAlive = Alive
            End Get
            Set(ByVal Value As Boolean)
                '****************************************************
                Alive = Value
                '****************************************************
            End Set
        End Property

        ''' <summary>
        ''' Private, so the interface's Tag member is reachable only through iGraphicEntity2D; it
        ''' uses the same storage as the public Tag field.
        ''' </summary>
        Private Property EntityTag() As String Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Tag
            Get
                EntityTag = Tag
            End Get
            Set(ByVal value As String)
                Tag = value
            End Set
        End Property

        Public Property Edited() As Boolean Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.Edited
            Get
                '********************************
                '********************************
            End Get
            Set(ByVal value As Boolean)
                '********************************
                '********************************
            End Set
        End Property
        ''' <summary>
        ''' head arrow line attached, no arrow- head is returend if not defined
        ''' </summary>
        Public Property ArrowEnd() As ZENLELIX.LorvoLix.Gr2D.sArrowHead Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ArrowEnd
            Get
                '********************************
                '********************************
            End Get
            Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sArrowHead)
                '********************************
                '********************************
            End Set
        End Property
        ''' <summary>
        ''' tail arrow line attached, no arrow- head is returend if not defined
        ''' </summary>
        Public Property ArrowStart() As ZENLELIX.LorvoLix.Gr2D.sArrowHead Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ArrowStart
            Get
                '********************************
                '********************************
            End Get
            Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sArrowHead)
                '********************************
                '********************************
            End Set
        End Property
        ''' <summary>
        ''' returns the bounds of this shape
        ''' </summary>
        Public Function GetBounds() As ZENLELIX.LorvoLix.Gr2D.sBounds2D Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.GetBounds
            '**********************************************
            '**********************************************
        End Function
        ''' <summary>
        ''' circle, picture, bitmap, text, line, dimline
        ''' </summary>
        Public Function EntityType() As String Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.EntityType
            '*****************************************************************
            Return CInt(Common.GraphicEntityTypes.SectionCut2D)
            '*****************************************************************
        End Function

        ''' <summary>
        ''' The bounds grow by the cut line only; the marks, captions and reference tag, sized in
        ''' device units at draw time, are not included.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As ZENLELIX.LorvoLix.Gr2D.sBounds2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.UpdateBounds
            '********************************************************************
            CLine.UpdateBounds(inBound)
            '********************************************************************
        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            '********************************************************************
        End Function

        ''' <summary>
        ''' Uses the same storage as DispTag, which WriteToXML writes when it is not empty.
        ''' </summary>
        Public Property DisplayTag() As String Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.DisplayTag
            '********************************************************************
            Get
                Return DispTag
            End Get
            Set(ByVal Value As String)
                '********************************************************************
                DispTag = Value
                '********************************************************************
            End Set
        End Property
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.CopyCurrentToPrevious
            '********************************************************************
            '********************************************************************
        End Sub
    End Class 'class

End Namespace 'namespace
