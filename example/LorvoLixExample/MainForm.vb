''' <summary>
''' The host's main window: the library's 2D viewer on a picture box, a menu over the viewer's
''' modes and members, and a status strip for the mouse coordinates. The viewer adds nothing to
''' the model itself: a finished draw is turned into an entity here (DrawEnded).
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so myViewer_DrawEnded receives the viewer's DrawEnded event; the viewer
    ''' is created in the constructor, after the picture box it draws on.
    ''' </summary>
    Private WithEvents myViewer As cGraphicViewerGDI
    ''' <summary>
    ''' WithEvents lets the form handle the picture box's Resize and DoubleClick.
    ''' </summary>
    Private WithEvents myPic As New PictureBox
    ''' <summary>
    ''' Handed to the viewer as its in-place editor. While it has focus, the form stops passing keys
    ''' to the viewer, so typing goes only into the text.
    ''' </summary>
    Private myTB As New TextBox
    Private myMenu As New MenuStrip
    Private myStatus As New StatusStrip
    Private myCords As New ToolStripStatusLabel

    Public Sub New()
        Text = "LorvoLix example"
        ClientSize = New Size(900, 600)
        ' The form sees every key before the focused control, which is how the key overrides below
        ' reach the viewer at all.
        KeyPreview = True

        ' The in-place text box lies on the same parent as the picture box, hidden until used.
        myPic.Dock = DockStyle.Fill
        myPic.BackColor = Color.White
        myTB.Visible = False
        ' The fill-docked picture box goes in before the status strip and menu. WinForms docks the
        ' later-added controls first, so they take their edges and the picture box fills what is
        ' left.
        Controls.Add(myTB)
        Controls.Add(myPic)
        myStatus.Items.Add(myCords)
        Controls.Add(myStatus)
        Controls.Add(myMenu)
        MainMenuStrip = myMenu
        ' The status label and strip go to the library's application object; this form never
        ' writes the coordinates itself.
        xApp.StatusCordsPanel = myCords
        xApp.StatusBar = myStatus

        myViewer = New cGraphicViewerGDI(myPic)
        myViewer.TextBox = myTB
        ' The model must exist before AddToModel runs, because AddToModel appends to
        ' myViewer.GraphicModel.GrObjects.
        myViewer.GraphicModel = New cGraphicModel
        ' The two starting entities go through AddToModel, so they get the default black pen and
        ' green selected pen just like drawn ones.
        AddToModel(New cGrEntRectangle(0, 0, 10, 5))
        AddToModel(New cGrEntLine(-6, -4, 6, 4))
        myViewer.ViewSettings = New cViewSettings("Main")
        myViewer.PaperGrid = New cPaperGrid(-20, -20, 20, 20, 1, 10, 1, 10)
        myViewer.AllowHorizontalMove = True
        myViewer.AllowVerticalMove = True
        ' Starting in ObjectEdit matters because ArmTextEditing does nothing in any other mode.
        myViewer.DrawMode = GrViewerModes.ObjectEdit

        ' Built last because each Snaps item reads its starting check state from the viewer, which
        ' must already exist.
        BuildMenus()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The view is first fitted once the form is shown at its final size; before that the
        ' Resize handler skips the reset.
        myViewer.ResetView()
    End Sub

    Private Sub myPic_Resize(sender As Object, e As EventArgs) Handles myPic.Resize
        ' Resize can fire while the constructor docks and adds the picture box, before myViewer
        ' exists and while the form is not yet visible; both checks skip that case.
        If myViewer IsNot Nothing AndAlso Visible Then myViewer.ResetView(False)
    End Sub

#Region "Keys: a PictureBox takes no focus, so the form passes them on"

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Keys go to the viewer only while the in-place text box lacks focus, so typing into it
        ' does not also drive the viewer.
        If Not myTB.Focused Then myViewer.OnKeyDown(Me, e)
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Not myTB.Focused Then myViewer.OnKeyPress(Me, e)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Enter arms text editing before the key-up is forwarded below, so the viewer's own Enter
        ' handling finds the text already handed to EditTextBox.
        If e.KeyCode = Keys.Enter And Not myTB.Focused Then ArmTextEditing()
        If Not myTB.Focused Then myViewer.OnKeyUp(Me, e)
    End Sub

    ' The menus' letters need Alt: under Mono a plain letter would open them and keep it from the viewer.
    Protected Overrides Function ProcessMnemonic(charCode As Char) As Boolean
        ' Without Alt, the AndAlso stops before the base call and returns False. The letter is
        ' then not taken as a mnemonic and goes on as an ordinary key.
        Return (ModifierKeys And Keys.Alt) = Keys.Alt AndAlso MyBase.ProcessMnemonic(charCode)
    End Function

    ''' <summary>
    ''' A double-click or Enter on one selected text opens the viewer's in-place editor over it: the
    ''' host hands the text to EditTextBox just before the viewer's own double-click or Enter runs.
    ''' </summary>
    Private Sub ArmTextEditing()
        ' Nothing opens when zero or several objects are selected, or in any mode but ObjectEdit.
        If myViewer.DrawMode <> GrViewerModes.ObjectEdit OrElse myViewer.GraphicModel.SelectedObjects.Count <> 1 Then Exit Sub
        ' TryCast gives Nothing for any other kind of entity, so a single selected line or
        ' rectangle is left alone.
        Dim aText As cGrEntTextInRect = TryCast(myViewer.GraphicModel.SelectedObjects(0), cGrEntTextInRect)
        If aText IsNot Nothing Then myViewer.EditTextBox(aText.TextBox, aText)
    End Sub

    Private Sub myPic_DoubleClick(sender As Object, e As EventArgs) Handles myPic.DoubleClick
        ArmTextEditing()
    End Sub

#End Region

#Region "Menus"

    ''' <summary>
    ''' Each item gets its name from xApp.AddMenuItem through Item, and its action as a lambda over
    ''' myViewer.
    ''' </summary>
    Private Sub BuildMenus()
        Dim mnu As ToolStripMenuItem

        mnu = TopMenu("&View")
        Item(mnu, "Zoom in", Sub() myViewer.ZoomIn())
        Item(mnu, "Zoom out", Sub() myViewer.ZoomOut())
        ' Zoom window and Pan only switch the viewer's mode; the zoom or pan itself then happens
        ' with the mouse in the viewer.
        Item(mnu, "Zoom window", Sub() myViewer.DrawMode = GrViewerModes.ZoomDiagonalBox)
        Item(mnu, "Zoom all", Sub() myViewer.ZoomAll())
        Item(mnu, "Zoom previous", Sub() myViewer.ZoomPrevious())
        Item(mnu, "Zoom width", Sub() myViewer.ZoomWidth())
        Item(mnu, "Zoom 200 %", Sub() myViewer.ZoomByPercentage(200))
        Item(mnu, "Zoom selection", Sub() myViewer.ZoomSelection())
        Item(mnu, "Pan", Sub() myViewer.DrawMode = GrViewerModes.MovePan)
        Item(mnu, "Pan left", Sub() myViewer.PanLeft())
        Item(mnu, "Pan right", Sub() myViewer.PanRight())
        Item(mnu, "Pan up", Sub() myViewer.PanUp())
        Item(mnu, "Pan down", Sub() myViewer.PanDown())
        ' Toggling ShowGrid alone does not repaint; RefreshDisplay shows the change at once.
        Item(mnu, "Grid", Sub()
                              myViewer.ShowGrid = Not myViewer.ShowGrid
                              myViewer.RefreshDisplay()
                          End Sub)
        Item(mnu, "Back image...", AddressOf LoadBackImage)
        ' After the rotation the view is reset, so the rotated model is fitted again.
        Item(mnu, "Rotate 90", Sub()
                                   myViewer.RotateZ(90)
                                   myViewer.ResetView()
                               End Sub)

        mnu = TopMenu("&Draw")
        DrawItem(mnu, "Polyline", GrViewerModes.DrawArbPolyline)
        DrawItem(mnu, "Polygon", GrViewerModes.DrawArbPoly)
        DrawItem(mnu, "Rectangle", GrViewerModes.DrawRectangle)
        DrawItem(mnu, "Angled rectangle", GrViewerModes.DrawAngledRectangle)
        DrawItem(mnu, "Curve", GrViewerModes.DrawCurve)
        DrawItem(mnu, "Circle, 2 points", GrViewerModes.DrawCircle2Point)
        DrawItem(mnu, "Circle, 3 points", GrViewerModes.DrawCircle3Point)
        DrawItem(mnu, "Arc, 3 points", GrViewerModes.Draw3PointArc)
        DrawItem(mnu, "Dimension line", GrViewerModes.DrawDimLine3Point)
        ' A text takes its corners from the clicks; Enter or a double-click ends it.
        Item(mnu, "Text", Sub()
                              myViewer.DrawMode = GrViewerModes.DrawText
                              ' Only this item sets ObjectDrawEndMode; the DrawItem entries above
                              ' leave whatever end mode was set last.
                              myViewer.ObjectDrawEndMode = GrDrawEndModes.NPointsByEnter
                          End Sub)

        mnu = TopMenu("&Edit")
        Item(mnu, "Select / edit", Sub() myViewer.DrawMode = GrViewerModes.ObjectEdit)
        Item(mnu, "Cut", Sub() myViewer.SelectionCut())
        Item(mnu, "Copy", Sub() myViewer.SelectionCopy())
        Item(mnu, "Paste", Sub() myViewer.SelectionPaste())
        Item(mnu, "Delete", Sub() myViewer.SelectionDelete())
        Item(mnu, "Rotate left 90", Sub() myViewer.SelectionRotateLeft90())
        Item(mnu, "Rotate right 90", Sub() myViewer.SelectionRotateRight90())
        Dim mnuAlign As ToolStripMenuItem = xApp.AddMenuItem(mnu, "mnuAlign", "Align")
        For Each aAlign As ObjectAlignTypes In [Enum].GetValues(GetType(ObjectAlignTypes))
            ' Copied into a variable of the loop body, so each Align item's lambda captures its
            ' own alignment type.
            Dim aType As ObjectAlignTypes = aAlign
            Item(mnuAlign, aType.ToString, Sub() myViewer.AlignObjects(aType))
        Next
        Item(mnu, "Stack vertical", Sub() myViewer.StackObjectsVertical(myViewer.PaperGrid.DivX))
        Item(mnu, "Stack horizontal", Sub() myViewer.StackObjectsHorizontal(myViewer.PaperGrid.DivX))
        Item(mnu, "Undo", Sub() myViewer.UndoOperation())
        Item(mnu, "Redo", Sub() myViewer.RedoOperation())

        ' Each snap item switches the viewer property of the same name.
        mnu = TopMenu("&Snaps")
        ' The two arrays are parallel: caption i belongs to property i, so both must keep the same
        ' length and order.
        Dim aCaps() As String = {"Grid", "Points", "Mid-points", "Lines", "Intersections", "Normals", "Angles", "Show snaps"}
        Dim aProps() As String = {"SnapGrid", "SnapPoints", "SnapLineMids", "SnapLines", "SnapIntersections", "SnapNormals", "SnapAngles", "ShowSnaps"}
        For i As Integer = 0 To aProps.Length - 1
            Dim aProp As String = aProps(i)
            Dim aItem As ToolStripMenuItem = xApp.AddMenuItem(mnu, "mnu" & aProp, aCaps(i))
            aItem.CheckOnClick = True
            ' Reading the viewer's current value keeps the check in step with it. This is set
            ' before the handler is added, so building the menu writes nothing back.
            aItem.Checked = CallByName(myViewer, aProp, CallType.Get)
            ' CallByName resolves the property name at run time, so a misspelled name fails only
            ' when the menu is built or clicked. aProp is declared inside the loop, so each
            ' handler keeps its own name.
            AddHandler aItem.CheckedChanged, Sub(s, e) CallByName(myViewer, aProp, CallType.Let, CType(s, ToolStripMenuItem).Checked)
        Next

        mnu = TopMenu("&File")
        Item(mnu, "Print...", AddressOf PrintModel)
        Item(mnu, "Save metafile...", AddressOf SaveMetafile)
        xApp.AddSeperaterLine(mnu)
        Item(mnu, "Exit", Sub() Close())

        mnu = TopMenu("&Tools")
        Item(mnu, "Draw controls", Sub()
                                       ' A closed draw-controls form is disposed, so a new one is
                                       ' made; an open one is reused and shown again.
                                       If myViewer.DrawControlForm Is Nothing OrElse myViewer.DrawControlForm.IsDisposed Then
                                           myViewer.DrawControlForm = New UI.frmGRDrawControls()
                                       End If
                                       myViewer.DrawControlForm.Show(Me)
                                   End Sub)
        Item(mnu, "3D settings", Sub()
                                     ' The settings dialogs are modal and are disposed by Using
                                     ' when they close.
                                     Using aForm As New fEdit3DSettings()
                                         aForm.ShowDialog(Me)
                                     End Using
                                 End Sub)
        Item(mnu, "Shape parameters", Sub()
                                          Using aForm As New fXSShapeParamEdior()
                                              aForm.ShowDialog(Me)
                                          End Using
                                      End Sub)
    End Sub

    Private Sub LoadBackImage()
        Using aDlg As New OpenFileDialog()
            aDlg.Filter = "Images|*.png;*.jpg;*.bmp;*.gif"
            ' Cancelling leaves the current back image and its display setting unchanged.
            If aDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            myViewer.BackImage = Image.FromFile(aDlg.FileName)
            ' The image shows only with ShowBackImage on and after a repaint.
            myViewer.ShowBackImage = True
            myViewer.RefreshDisplay()
        End Using
    End Sub

    ''' <summary>
    ''' Top menus are appended in call order, so the bar reads View, Draw, Edit, Snaps, File, Tools.
    ''' </summary>
    Private Function TopMenu(ByVal inText As String) As ToolStripMenuItem
        Dim aMnu As New ToolStripMenuItem(inText)
        myMenu.Items.Add(aMnu)
        Return aMnu
    End Function

    Private Sub Item(ByVal inParent As ToolStripMenuItem, ByVal inText As String, ByVal inAction As Action)
        ' The item name is "mnu" plus the caption without spaces: "Rotate left 90" becomes
        ' "mnuRotateleft90".
        Dim aItem As ToolStripMenuItem = xApp.AddMenuItem(inParent, "mnu" & inText.Replace(" ", ""), inText)
        AddHandler aItem.Click, Sub() inAction()
    End Sub

    Private Sub DrawItem(ByVal inParent As ToolStripMenuItem, ByVal inText As String, ByVal inMode As GrViewerModes)
        ' inMode is a parameter, so each Draw item's lambda keeps its own mode.
        Item(inParent, inText, Sub() myViewer.DrawMode = inMode)
    End Sub

    Private Sub PrintModel()
        ' The printer is given the viewer's own model and view settings, so it prints what the
        ' viewer holds.
        Dim aPrinter As New cGraphicsPrinter()
        aPrinter.GraphicModel = myViewer.GraphicModel
        aPrinter.ViewSettings = myViewer.ViewSettings
        Using aDlg As New PrintDialog()
            aDlg.Document = aPrinter.PrintDoc
            ' Printing runs only when the dialog is confirmed.
            If aDlg.ShowDialog(Me) = DialogResult.OK Then aPrinter.Print()
        End Using
    End Sub

    Private Sub SaveMetafile()
        Using aDlg As New SaveFileDialog()
            aDlg.Filter = "Enhanced metafile (*.emf)|*.emf"
            ' Cancelling creates no writer and writes nothing.
            If aDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim aWriter As New cGraphicsMetaFileWriter()
            aWriter.GraphicModel = myViewer.GraphicModel
            aWriter.ViewSettings = myViewer.ViewSettings
            aWriter.GraphicModel.GenerateProjectedView(aWriter.ViewSettings)
            aWriter.WriteFile(aDlg.FileName)
        End Using
    End Sub

#End Region

#Region "Drawn path to entity"

    ''' <summary>
    ''' No entity sizes itself from a mouse path (SizeByMousePoints is the base hook, overridden
    ''' nowhere), so the path is turned here into the entity the draw mode names, through the
    ''' entities' own constructors and SizeByRefLine.
    ''' </summary>
    Private Sub myViewer_DrawEnded(Sender As cGraphicViewerGDI, Path As sPath2D) Handles myViewer.DrawEnded
        ' The path is 1-based; a double-click repeats its last point, so repeats are dropped.
        Dim aPts As New List(Of sPoint2D) From {New sPoint2D(0, 0)}
        ' The path is read from 1 to Count. Slot 0 of aPts is a placeholder, so p comes out
        ' 1-based like the path.
        For i As Integer = 1 To Path.Count
            ' The first point is always kept; a later one is kept only if it is not on the last
            ' kept point. Clicks A, B, B give p = {placeholder, A, B} and n = 2.
            If aPts.Count = 1 OrElse Not Path(i).CheckOnPoint(aPts(aPts.Count - 1)) Then aPts.Add(Path(i))
        Next
        Dim p() As sPoint2D = aPts.ToArray
        Dim n As Integer = p.Length - 1
        ' With fewer than two kept points, such as a single click, nothing is made.
        If n < 2 Then Exit Sub

        Dim aEnt As cGraphicObject = Nothing
        Select Case Sender.DrawMode
            Case GrViewerModes.DrawArbPolyline
                aEnt = New cGrEntPolyLine(p)
            Case GrViewerModes.DrawArbPoly
                ' A polygon needs three points, so a two-point path adds nothing in this mode,
                ' while a polyline accepts two.
                If n > 2 Then aEnt = New cGrEntPolygon(p)
            Case GrViewerModes.DrawRectangle
                Dim aRect As New cGrEntRectangle()
                ' Only the first and last kept points size the rectangle; any points between them
                ' are ignored.
                aRect.SizeByRefLine(p(1).X, p(1).Y, p(n).X, p(n).Y)
                aEnt = aRect
            Case GrViewerModes.DrawAngledRectangle
                ' Points 1 and 2 are one side; point 3 sets the other side, square to it.
                If n > 2 Then
                    Dim ux As Double = p(2).X - p(1).X, uy As Double = p(2).Y - p(1).Y
                    ' t is the projection of p3 - p1 on the side u, and (ox, oy) is what is left
                    ' of it, square to u. With p1 (0,0), p2 (4,0), p3 (1,3): t = 4/16 = 0.25, the
                    ' offset is (0,3), and the corners are (0,0), (4,0), (4,3), (0,3).
                    Dim t As Double = ((p(3).X - p(1).X) * ux + (p(3).Y - p(1).Y) * uy) / (ux * ux + uy * uy)
                    Dim ox As Double = p(3).X - p(1).X - t * ux, oy As Double = p(3).Y - p(1).Y - t * uy
                    ' The Nothing in slot 0 keeps the polygon's point array 1-based like p.
                    aEnt = New cGrEntPolygon(New sPoint2D() {Nothing, p(1), p(2),
                        New sPoint2D(p(2).X + ox, p(2).Y + oy), New sPoint2D(p(1).X + ox, p(1).Y + oy)})
                End If
            Case GrViewerModes.DrawCurve
                aEnt = New cGrEntCurveGeneral(p, CurveTypes.Cardinal)
            Case GrViewerModes.DrawCircle2Point
                ' The preview is the box from the first point to the mouse: the circle in it.
                Dim aCircle As New cGrEntCircleInRect(0, 0, 0)
                ' As for the rectangle, the first and last kept points give the box.
                aCircle.SizeByRefLine(p(1).X, p(1).Y, p(n).X, p(n).Y)
                aEnt = aCircle
            Case GrViewerModes.DrawCircle3Point
                If n > 2 Then
                    Dim aArc As New cCircularArc(p(1), p(2), p(3))
                    ' The arc through the three points supplies C0 and Radius; the entity gets C0
                    ' and the point one Radius to its +X side.
                    aEnt = New cGrEntCircleByLine(aArc.C0.X, aArc.C0.Y, aArc.C0.X + aArc.Radius, aArc.C0.Y)
                End If
            Case GrViewerModes.Draw3PointArc
                ' As the viewer's preview: centre, start point, then the end angle, counterclockwise.
                ' No entity draws an arc, so it goes in as a polyline along the arc.
                If n > 2 Then
                    Dim aStart As New cLine2D(p(1), p(2))
                    Dim aSweep As Double = New cLine2D(p(1), p(3)).AngleDeg - aStart.AngleDeg
                    ' The sweep is kept between 0 and 360: a start at 300 degrees and an end at 30
                    ' give -270, which becomes 90.
                    If aSweep < 0 Then aSweep += 360
                    Dim aArc As New cCircularArc(p(1), aStart.Length, aStart.AngleDeg, aSweep)
                    aEnt = New cGrEntPolyLine(aArc.GetPoints(24, True, True).Points)
                End If
            Case GrViewerModes.DrawDimLine3Point
                ' The dimension text is the p1 to p2 length, formatted by xApp as a length.
                If n > 2 Then aEnt = New cGrEntDimLine(p(1), p(2), p(3), xApp.FormatValue(New cLine2D(p(1), p(2)).Length, eDataTypes.Length))
            Case GrViewerModes.DrawText
                ' Width and height run from p1 to the last point and come out negative when
                ' dragged left or down: p1 (2,5) and last (6,3) give width 4, height -2.
                aEnt = New cGrEntTextInRect(p(1).X, p(1).Y, p(n).X - p(1).X, p(n).Y - p(1).Y, "Text")
        End Select
        ' Modes not listed, and listed modes with too few points, leave aEnt Nothing.
        If aEnt Is Nothing Then Exit Sub

        AddToModel(aEnt)
        Sender.RefreshDisplay()
    End Sub

    ''' <summary>
    ''' Most new entities have no pen, selected pen or text colour of their own (empty colour, width 0): the host gives them one.
    ''' </summary>
    Private Sub AddToModel(ByVal inEnt As cGraphicObject)
        ' An empty line colour marks an entity with no pen of its own; only then are black and
        ' width 1 set, so a pen already given is kept.
        If inEnt.DrawProperties.LineColor.IsEmpty Then inEnt.DrawProperties = New sDrawProperties(Color.Black, 1)
        ' A text colour that is already set is kept; only an empty one gets the black Arial
        ' properties.
        If inEnt.TextProperties.Color.IsEmpty Then inEnt.TextProperties = New sTextProperties(Color.Black, "Arial", 0)
        Dim aEnt As cGraphicEntity = TryCast(inEnt, cGraphicEntity)
        ' Only a cGraphicEntity has a selected pen; other cGraphicObjects skip this step.
        If aEnt IsNot Nothing AndAlso aEnt.SelectedDrawProps.LineColor.IsEmpty Then aEnt.SelectedDrawProps = New sDrawProperties(Color.Green, 1)
        ' Appending does not repaint; DrawEnded calls RefreshDisplay after it.
        myViewer.GraphicModel.GrObjects.Add(inEnt)
    End Sub

#End Region

End Class
