' Models a report page as a graphic model and lays out its header title block, client area,
' tables, images, annotation texts and graphic views. The sized constructor records page size,
' margins and style and then calls Initialize, which places the header and the client area
' according to the style. The centering and stacking methods move views relative to that client
' area or to the page size. Draw2D paints the page in a fixed back-to-front order, and WriteToXML
' saves size, style and margins. Two typed collections hold pages and reports, and a small record
' class holds a named variant value.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.ZENLELIXCommon


Namespace Common

    ''' <summary>
    ''' Page content is split between its own fields (tables, images, texts, header, footer) and the
    ''' inherited GrObjects list, which is also exposed as GrViews.
    ''' </summary>
    <cClassIDAttribute("4fe3ea49-da70-4bfa-99c9-25cc3792f9bb")> Public Class cReportPageOld
        Inherits cGraphicModel

        ''' <summary>
        ''' Page outline rectangle. Its Width and Height are the page size used by CenterObjects and
        ''' WriteToXML, and it stays unset when the parameterless constructor is used.
        ''' </summary>
        Protected mySize As cGrEntRectangle
        Protected myMargins As sMargins2D
        Protected myTables As cGrEntTables
        Protected myImages As cGrEntImages
        Protected myTexts As New sAnnotations2D(0)


        ''' <summary>
        ''' Region left for content. Initialize fills it only for the CalcReport and ReportPage
        ''' styles, so DesignReport pages keep the default rectangle.
        ''' </summary>
        Private myClientArea As New cRectangle2D

        Private myStyle As ReportPageStyles
        Private myHeader As New cGrView2D
        Private myFooter As New cGrView2D
        Private myHeadHeight As Double
        Private myFootHeight As Double
        Private myShowBorder As Boolean = True

        ''' <summary>
        ''' Creates empty table and image lists only; size, margins and style are not set and
        ''' Initialize is not run.
        ''' </summary>
        Public Sub New()
            myTables = New cGrEntTables
            myImages = New cGrEntImages
        End Sub

        Public Sub New(ByVal inW As Double, _
                       ByVal inH As Double, _
                       ByVal inMar As sMargins2D, _
                       ByVal inStyle As ReportPageStyles)

            ' The rectangle is given by its centre and size, so an 8 by 10.5 page is centred at
            ' (4, 5.25) and starts at the origin.
            mySize = New cGrEntRectangle(0.5 * inW, 0.5 * inH, inW, inH)
            Dim Pb As New sBounds2D(0, 0, inW, inH)
            ProjectedBounds = Pb

            myMargins = inMar
            myStyle = inStyle
            Initialize(inW, inH)

        End Sub

        ''' <summary>
        ''' Picks header height HH and the title block by style. CalcReport puts a title block of
        ''' height 1 on the bottom margin with the client area above it, ReportPage puts a header
        ''' band at the top with the client area below it, and DesignReport places nothing. No
        ''' footer block is ever built here, so FH stays 0 and the footer remains the empty view
        ''' made at field initialisation.
        ''' </summary>
        Private Function Initialize(ByVal inW As Double, _
                                    ByVal inH As Double) As FunctionResponse

            XMLTag = "ReportPage"

            Dim HH As Double = 0
            Dim FH As Double = 0
            Dim myTB As cGrEntTitleBlock = Nothing
            Dim myFB As cGrEntTitleBlock = Nothing

            'Space Chunk for Header Text
            Select Case myStyle
                Case ReportPageStyles.DesignReport
                Case ReportPageStyles.CalcReport
                    HH = 1
                    Dim LW As Double = myMargins.GetNetWidth(inW)
                    Dim LY As Double = myMargins.Bottom
                    Dim LX As Double = myMargins.Left

                    myTB = New cGrEntTitleBlock(LX, LY, LW, HH, PageTitleBlockStyles.ViewTitleBottom, True)
                    myFB = Nothing

                    With myClientArea
                        .X1 = myMargins.Left
                        .Y1 = myMargins.Bottom + HH
                        .Width = LW
                        .Height = (myMargins.GetNetHeight(inH) - HH)
                    End With

                Case ReportPageStyles.ReportPage
                    HH = 1
                    ' A page taller than 100 gets a header band of 100 instead of 1.
                    If inH > 100 Then HH *= 100
                    Dim LW As Double = myMargins.GetNetWidth(inW)
                    ' The header sits just under the top margin: with inH 11, Top 0.5 and HH 1 it
                    ' starts at Y 9.5.
                    Dim LY As Double = inH - myMargins.Top - HH
                    Dim LX As Double = myMargins.Left

                    myTB = New cGrEntTitleBlock(LX, LY, LW, HH, PageTitleBlockStyles.ReportPageHeader, True)
                    myFB = Nothing

                    With myClientArea
                        .X1 = myMargins.Left
                        .Y1 = myMargins.Bottom
                        .Width = LW
                        .Height = (myMargins.GetNetHeight(inH) - HH)
                    End With

            End Select

            myHeadHeight = HH : myFootHeight = FH

            If Not (myTB Is Nothing) Then
                myHeader = myTB.GetGrView2D
            End If
            If Not (myFB Is Nothing) Then
                myFooter = myFB.GetGrView2D
            End If

            ' Tables and images are recreated here, discarding any set before Initialize ran.
            Me.myTables = New cGrEntTables
            Me.myImages = New cGrEntImages

            Return FunctionResponse.OK

        End Function

        ''''''''''''''''''''''''''''''''''''''''''''
        '   Properties
        ''''''''''''''''''''''''''''''''''''''''''''
        Public Property ShowBorder() As Boolean
            Get
                Return Me.myShowBorder
            End Get
            Set(ByVal value As Boolean)
                Me.myShowBorder = value
            End Set
        End Property


        Public Property BackColor() As Color
            Get
                Return mySize.FillColor
            End Get
            Set(ByVal value As Color)
                mySize.FillColor = value
            End Set
        End Property

        Public Property Tables() As cGrEntTables
            Get
                Return myTables
            End Get
            Set(ByVal value As cGrEntTables)
                Me.myTables = value
            End Set
        End Property

        Public Property Images() As cGrEntImages
            Get
                Return myImages
            End Get
            Set(ByVal value As cGrEntImages)
                Me.myImages = value
            End Set
        End Property

        Public Property Header() As cGrView2D
            Get
                Return myHeader
            End Get
            Set(ByVal value As cGrView2D)
                Me.myHeader = value
            End Set
        End Property

        Public Property Footer() As cGrView2D
            Get
                Return myFooter
            End Get
            Set(ByVal value As cGrView2D)
                Me.myFooter = value
            End Set
        End Property

        Public Property GrViews() As cGraphicObjects
            Get
                Return GrObjects
            End Get
            Set(ByVal value As cGraphicObjects)
                Me.GrObjects = value
            End Set
        End Property

        Public Property Margins() As sMargins2D
            Get
                Return myMargins
            End Get
            Set(ByVal value As sMargins2D)
                Me.myMargins = value
            End Set
        End Property

        Public Property Border() As cGrEntRectangle
            Get
                Return mySize
            End Get
            Set(ByVal value As cGrEntRectangle)
                mySize = value
            End Set
        End Property

        Public Overridable Property ClientArea() As cRectangle2D
            Get
                Return myClientArea
            End Get
            Set(ByVal value As cRectangle2D)
                Me.myClientArea = value
            End Set
        End Property

        ''' <summary>
        ''' Default property: page("Name") reads or writes the footer's text entry with that ID,
        ''' while header text must go through HeaderText explicitly.
        ''' </summary>
        Default Public Overloads Property FooterText(ByVal inIDName As String) As String
            Get
                Return myFooter(inIDName)
            End Get
            Set(ByVal Value As String)
                myFooter(inIDName) = Value
            End Set
        End Property

        Public Overloads Property HeaderText(ByVal inIDName As String) As String
            Get
                Return myHeader(inIDName)
            End Get
            Set(ByVal Value As String)
                myHeader(inIDName) = Value
            End Set
        End Property

        '''''''''''''''''''''''''''''''''''''''''''''''
        '   Methods
        '''''''''''''''''''''''''''''''''''''''''''''''
        Public Sub AddToAnnotations(ByVal inTxt As cTextBox)
            myTexts.Add(inTxt)
        End Sub

        ''' <summary>
        ''' Unites the projected bounds of live objects and shifts them so the union's midpoint
        ''' lands on the page centre, using the page size rather than the client area. With page
        ''' width 8 and bounds MidX 3, dX is -1 and every live object moves right by 1. Objects that
        ''' are not Alive neither count nor move.
        ''' </summary>
        Public Sub CenterObjects()
            'Calculate Object Limits
            Dim bds As New sBounds2D(0)
            Dim EndOB As Integer = GrObjects.Count - 1
            If EndOB >= 0 Then
                For Index As Integer = 0 To EndOB
                    If GrObjects(Index).Alive Then
                        Dim tPB As sBounds2D = GrObjects.Item(Index).ProjectedBounds
                        bds.Update(tPB)
                    End If
                Next
                Dim dX As Double = bds.MidX - mySize.Width / 2
                Dim dY As Double = bds.MidY - mySize.Height / 2

                'Move Objects
                For index As Integer = 0 To EndOB

                    If GrObjects(index).Alive Then
                        GrObjects(index).Move(-dX, -dY, 0)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Moves the view so its outline is centred in the client area. With client X1 1, width 6
        ''' and an outline of width 2 at X1 0, the target X is 3 and the view moves right by 3.
        ''' </summary>
        Public Function CenterView(ByVal inView As cGrView2D) As Boolean
            Dim lB As cRectangle2D = ClientArea
            Dim X As Double = lB.X1 + (lB.Width - inView.Outline.Width) / 2
            Dim Y As Double = lB.Y1 + (lB.Height - inView.Outline.Height) / 2
            inView.Move(X - inView.Outline.X1, Y - inView.Outline.Y1, 0)
        End Function

        ''' <summary>
        ''' Works in three passes. It centres each view on its own in the client area, stacks them
        ''' bottom to top with a 0.5 gap, then shifts the whole stack so the centre of its combined
        ''' bounds meets the client area's vertical centre. Horizontal centring from the first pass
        ''' is kept because the later passes move only in Y.
        ''' </summary>
        Public Function CenterViews(ByVal inViews As cGrViews2D) As Boolean
            'Center Views Vertically
            Dim lB As cRectangle2D = ClientArea
            For dex As Integer = 0 To inViews.Count - 1
                Dim xdif As Double = (lB.Width - inViews(dex).Outline.Width) / 2
                Dim xo As Double = lB.X1 + xdif

                Dim ydif As Double = (lB.Height - inViews(dex).Outline.Height) / 2
                Dim yo As Double = lB.Y1 + ydif
                inViews(dex).Move(xo - inViews(dex).Outline.X1, yo - inViews(dex).Outline.Y1, 0)
            Next

            Me.StackViewsVertical(inViews, 0.5)

            Dim B As New sBounds2D(1)
            For index As Integer = 0 To inViews.Count - 1
                B.Update(inViews(index).ProjectedBounds)
            Next
            Dim Dx As Double = 0
            ' Dy is the client area's centre Y minus the centre Y of the union of the stacked
            ' views' projected bounds.
            Dim Dy As Double = -B.MinY - B.Height / 2 + lB.Height / 2 + lB.Y1
            For dex As Integer = 0 To inViews.Count - 1
                inViews(dex).Move(Dx, Dy, 0)
            Next
        End Function

        ''' <summary>
        ''' Does nothing for fewer than two views. Views are ordered by their current MinY and the
        ''' lowest stays put; each following view is moved so its bottom sits inGap above the
        ''' previous one's top. Views with equal MinY may come out in either order, since Array.Sort
        ''' is not stable.
        ''' </summary>
        Public Sub StackViewsVertical(ByVal inViews As cGrViews2D, ByVal inGap As Double)
            Dim VB As New sBounds2D(0)

            Dim EndVW As Integer = inViews.Count - 1
            If EndVW > 0 Then
                Dim bDesc As Double()
                ReDim bDesc(EndVW)
                Dim bAsc As Double()
                ReDim bAsc(EndVW)
                Dim Hs As Double()
                ReDim Hs(EndVW)
                Dim dX As Integer()
                ReDim dX(EndVW)
                Dim Os As Double()
                ReDim Os(EndVW)
                Dim Dy As Double
                For Index As Integer = 0 To EndVW
                    Vb = inViews(Index).ProjectedBounds
                    bdesc(index) = Vb.MinY
                    bAsc(index) = Vb.MinY
                    Hs(index) = Vb.Height
                    Dx(index) = index
                Next
                ' Sorting the MinY keys carries the index array along, so Dx lists view indices
                ' from lowest to highest.
                Array.Sort(bdesc, dx)

                Dim vdex As Integer = Dx(0)
                ' Example: A at MinY 0 with height 2 and B at MinY 1 with height 3, gap 0.5. A
                ' stays, B moves up 1.5 to MinY 2.5, and yp0 becomes 6.
                Dim yp0 As Double = bAsc(vdex) + Hs(vdex) + inGap
                For index As Integer = 1 To EndVW
                    Vdex = Dx(index)
                    Dy = yp0 - bAsc(vdex)
                    inViews(vdex).Move(0, Dy, 0)
                    yp0 += Hs(Vdex) + inGap
                    Os(index - 1) = Dy
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same algorithm as StackViewsVertical, along X. Views are ordered by MinX and the
        ''' leftmost stays; each next view is moved so its left edge is inGap past the previous
        ''' right edge. Hs holds widths here.
        ''' </summary>
        Public Sub StackViewsHorizontal(ByVal inViews As cGrViews2D, ByVal inGap As Double)
            Dim VB As New sBounds2D(0)

            Dim EndVW As Integer = inViews.Count - 1
            If EndVW > 0 Then
                Dim bDesc As Double()
                ReDim bDesc(EndVW)
                Dim bAsc As Double()
                ReDim bAsc(EndVW)
                Dim Hs As Double()
                ReDim Hs(EndVW)
                Dim dx As Integer()
                ReDim dx(EndVW)
                Dim Os As Double()
                ReDim Os(EndVW)
                Dim DeltaX As Double


                For index As Integer = 0 To EndVW
                    Vb = inviews.Item(Index).ProjectedBounds
                    bdesc(index) = vb.MinX
                    bAsc(index) = vb.MinX
                    Hs(index) = vb.Width
                    dx(index) = index
                Next

                Array.Sort(bdesc, dx)
                Dim vdex As Integer = dx(0)
                Dim yp0 As Double = bAsc(vdex) + Hs(vdex) + inGap
                For index As Integer = 1 To EndVW
                    Vdex = dx(index)
                    DeltaX = Yp0 - bAsc(vdex)
                    inViews(vdex).Move(DeltaX, 0, 0)
                    Yp0 += Hs(Vdex) + inGap
                    Os(index - 1) = DeltaX
                Next
            End If
        End Sub

        ''' <summary>
        ''' Lists the ViewType name of every live object. Each live object in GrObjects must be a
        ''' cGrView2D, or the CType cast throws; GrViews and GrObjects are the same list.
        ''' </summary>
        Public Function GetViewTypeList() As sSelectableList
            Dim Lst As New sSelectableList(0)
            For index As Integer = 0 To GrObjects.Count - 1
                If GrViews(index).Alive Then
                    Dim aView As cGrView2D = CType(GrObjects(index), cGrView2D)
                    Lst.Add(aView.ViewType.ToString, True, aView.ViewType.ToString, True)
                End If
            Next

            Return Lst
        End Function

        ''' <summary>
        ''' Selects live views whose ViewType name matches any entry in inList. Views that do not
        ''' match keep their current selection rather than being cleared, and the selected-objects
        ''' list is refreshed once at the end.
        ''' </summary>
        Public Sub SelectForViwlistTypes(ByVal inList() As String)
            For index As Integer = 0 To GrObjects.Count - 1
                If GrViews(index).Alive Then
                    Dim aView As cGrView2D = CType(GrObjects(index), cGrView2D)
                    Dim aViewType As String = aView.ViewType.ToString
                    For vdex As Integer = 0 To inList.GetUpperBound(0)
                        If aViewType = inList(vdex) Then
                            aView.Selected = True
                        End If
                    Next
                End If
            Next
            UpdateSelectedObjectsList()
        End Sub

        ''' <summary>
        ''' Paints back to front in this order: page edge (skipped on the printer), then the
        ''' client-area border when ShowBorder is set, then header and footer. Tables, images, live
        ''' graphic views and live annotation texts follow, with the logo last on top.
        ''' </summary>
        Public Overrides Sub Draw2D(ByVal inPaper As Graphics, _
                                    ByVal inViewer As cGraphicViewerGDI)

            Dim lDP As New sDrawProperties(Color.Black, 1, Color.White, True, True)

            If App.OutputDevice <> OutputDevices.Printer Then
                'Draw the Page Edge
                mySize.DrawProperties = lDP
                mySize.Draw2D(inPaper, inViewer)
            End If

            'Draw the Client Area
            If myShowBorder Then
                ' The same draw properties are reused unfilled, so the border is outlined only.
                lDP.Filled = False
                With Me.ClientArea
                    .DrawProps = lDP
                    .Draw2D(inPaper, inViewer)
                End With
            End If

            'Draw the Heading
            Try
                ' Errors while drawing the header or footer are swallowed so the rest of the page
                ' still draws.
                If Not (Me.myHeader Is Nothing) Then
                    If myHeader.Visible Then
                        Me.myHeader.Draw2D(inPaper, inViewer)
                    End If
                End If

                If Not (Me.myFooter Is Nothing) Then
                    If myFooter.Visible Then
                        myFooter.Draw2D(inPaper, inViewer)
                    End If
                End If
            Catch ex As Exception
            End Try

            'Draw the Tables
            If Not (Me.myTables Is Nothing) Then
                myTables.Draw2D(inPaper, inViewer)
            End If

            If Not (Me.myImages Is Nothing) Then
                myImages.Draw2D(inPaper, inViewer)
            End If
            'Draw the Graphic Views
            For index As Integer = 0 To GrViews.Count - 1
                If GrViews(index).Alive Then
                    GrViews(index).Draw2D(inPaper, inViewer)
                End If
            Next

            'Draw the Text 
            For index As Integer = 1 To myTexts.Count
                If myTexts.Items(index).IsAlive Then
                    Dim aTxt As cTextBox = CType(myTexts.Items(index), cTextBox)
                    aTxt.Draw2D(inPaper, inViewer)
                End If
            Next

            'Draw the Logo
            If myHeader.Visible Then
                'Add the logo if applicable
                Try
                    ' The logo file is loaded on every draw and fitted into the bounds of the
                    ' header's "Logo" table after Inflate(-0.1, -0.1). A missing file or table
                    ' just leaves the logo out.
                    Using aLogo As Image = New Bitmap(App.ReportLogoFile)
                        Dim lView As sView2D = myHeader.View2D
                        Dim lTbl As cTextTable = lView.Tables.FindTable("Logo")
                        Dim lB As New sBounds2D(0)
                        lTbl.UpdateBounds(lB)
                        lB.Inflate(-0.1, -0.1, True)

                        inViewer.DrawImageFitBounds(inPaper, aLogo, lB)
                    End Using

                Catch ex As Exception
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Saves only width, height, style and margins; tables, views and texts are not written.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
            inFile.WriteNodeStart(XMLTag, inTabs)
            inFile.WriteValueLine("Width", DblToStr(mySize.Width, 4), inTabs + 1)
            inFile.WriteValueLine("Height", DblToStr(mySize.Height, 4), inTabs + 1)
            inFile.WriteValueLine("Style", myStyle.ToString, inTabs + 1)
            myMargins.WriteAttributesToXML(inFile, inTabs + 1, "Margins")
            inFile.WriteNodeEnd(XMLTag, inTabs)
        End Sub

        Public Overrides Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        End Sub

    End Class

    <cClassIDAttribute("7634fc4a-00f2-4dd8-815c-0c7ab8e15e0e")> Public Class cReportPagesOld
        Inherits cBaseObjectCollection

        Public Sub New()
        End Sub

        Public Function NewDesignOutPage() As cReportPageOld
            ' Builds an 8 by 10.5 DesignReport page without adding it to the collection, so the
            ' caller must Add it.
            Dim aRep As New cReportPageOld(8, 10.5, New sMargins2D(1, 0.5, 0.5, 0.25), ReportPageStyles.DesignReport)

            Return aRep

        End Function

        ''' <summary>
        ''' A page with no IDName is named after the collection count once added, so the third page
        ''' becomes "3".
        ''' </summary>
        Public Overloads Sub Add(ByVal inObj As cReportPageOld, Optional ByVal inKey As String = "")
            If inKey = "" Then inKey = inObj.IDName
            MyBase.Add(inObj)
            If inObj.IDName = "" Then inObj.IDName = CStr((Me.Count))
        End Sub

        Public Function AddNew() As cReportPageOld
            Dim aRP As New cReportPageOld
            MyBase.Add(aRP)
            Return aRP
        End Function

        ''' <summary>
        ''' Out-of-range indexes are ignored silently rather than raising.
        ''' </summary>
        Public Shadows Sub Remove(ByVal Index As Integer)
            'remove a object from the CLn at the given index
            If Index > Me.Count - 1 Or Index < 0 Then Exit Sub

            Me.RemoveAt(Index)
        End Sub

        ''' <summary>
        ''' Typed 0-based access; the cast throws if the stored item is not a cReportPageOld.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cReportPageOld
            Get
                Item = CType(MyBase.Item(Index), cReportPageOld)
            End Get
        End Property
    End Class

    <cClassIDAttribute("1f48747e-99e0-47b6-ae40-569e9436adfa")> Public Class cReportsOld
        Inherits cBaseObjectCollection

        Public Overloads Sub Add(ByVal inObj As cReportOld, _
            Optional ByVal inKey As String = "")

            MyBase.Add(inObj)
        End Sub

        Public Shadows Sub Remove(ByVal Index As Integer)
            'remove a object from the CLn at the given index
            If Index > Me.Count - 1 Or Index < 0 Then Exit Sub

            Me.RemoveAt(Index)
        End Sub

        ''' <summary>
        ''' Typed access; the cast throws if the stored item is not a cReportOld.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cReportOld
            Get
                Item = CType(MyBase.Item(Index), cReportOld)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Plain record pairing a name and a declared variant type with its value.
    ''' </summary>
    <cClassIDAttribute("484cd82b-d486-4b27-9077-509d3cb78e67")> Public Class CVariable
        Public Name As String
        Public VarType_Renamed As VariantType
        Public Value As Object
    End Class

End Namespace
