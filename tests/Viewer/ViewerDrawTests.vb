''' <summary>
''' Draw by mouse and by keyboard, constraints and the draw-controls form: through the
''' viewer on a PictureBox with clicks raised on it.
''' </summary>
Public Class ViewerDrawTests
    Inherits ViewerKit

    Private myPaths As New List(Of sPath2D)

    ''' <summary>A viewer over an empty model showing 0..100 both ways on a 400 x 400 box.</summary>
    Private Function NewViewer() As cGraphicViewerGDI
        OpenViewer(400, 400)
        myViewer.CurrentViewBounds = New sBounds2D(0, 0, 100, 100)
        AddHandler myViewer.DrawEnded, Sub(s As cGraphicViewerGDI, p As sPath2D) myPaths.Add(p.Duplicate)
        Return myViewer
    End Function

    Private Sub TypeText(inText As String)
        For Each aChar As Char In inText
            myViewer.OnKeyPress(myPic, New KeyPressEventArgs(aChar))
        Next
    End Sub

    ''' <summary>Each line end marker draws, fills a triangle with its own colour (white when hollow) and leaves the paper's transform as it found it.</summary>
    <Fact>
    Public Sub LineMarkersDrawAndLeaveThePaperTransform()
        Dim v As cGraphicViewerGDI = MakeViewer(New sBounds2D(0, 0, 4, 4), 200, 200)
        For Each aType As DimMarkerTypes In [Enum].GetValues(GetType(DimMarkerTypes))
            Using bm As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(bm)
                g.Clear(Color.White)
                v.DrawLineMarker(g, aType, P(1, 1), 40, 20, True, 30.0, Color.Blue)
                Assert.True(g.Transform.IsIdentity, aType.ToString)
                ' A filled triangle takes the marker's colour and a hollow one stays white inside.
                Dim aFill As Rectangle = Extent(bm, Function(c) c.B > 200 And c.R < 50)
                Assert.Equal(aType.ToString.Contains("Filled") Or aType = DimMarkerTypes.FullAuto, aFill.Width > 4)
                Assert.True(Extent(bm, Function(c) c.ToArgb = Color.RosyBrown.ToArgb).IsEmpty, aType.ToString)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Each mouse draw mode collects its clicks, previews on the moves between them, and ends by
    ''' double-click, Enter or Esc (in turn) with DrawEnded carrying the clicked points. Errors
    ''' in the previews are let through (not release) so they fail the test.
    ''' </summary>
    <Fact>
    Public Sub EachMouseModeEndsWithTheClickedPath()
        NewViewer()
        xApp.ForRelease = False
        Try
            Dim aModes() As GrViewerModes = {GrViewerModes.DrawArbPolyline, GrViewerModes.DrawArbPoly, GrViewerModes.DrawRectangle,
                GrViewerModes.DrawAngledRectangle, GrViewerModes.DrawCurve, GrViewerModes.DrawCircle2Point,
                GrViewerModes.DrawCircle3Point, GrViewerModes.Draw3PointArc, GrViewerModes.DrawDimLine3Point}
            For i As Integer = 0 To aModes.Length - 1
                myPaths.Clear()
                myViewer.DrawMode = aModes(i)
                ClickAt(10, 10)
                Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, 20, 15))
                ClickAt(30, 10)
                Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, 35, 30))
                Select Case i Mod 3
                    Case 0
                        DoubleClickAt(30, 40)
                    Case 1
                        ClickAt(30, 40)
                        Key(Keys.Enter)
                    Case 2
                        ClickAt(30, 40)
                        Key(Keys.Escape)
                End Select
                Assert.True(1 = myPaths.Count, aModes(i).ToString & " ended " & myPaths.Count & " times")
                AssertPoint(10, 10, myPaths(0)(1), 2)
                AssertPoint(30, 10, myPaths(0)(2), 2)
                AssertPoint(30, 40, myPaths(0)(3), 2)
                Assert.Equal(0, myViewer.MousTrack.Count)
            Next
        Finally
            xApp.ForRelease = True
        End Try
    End Sub

    ''' <summary>
    ''' Backspace drops the last point; the right button cancels the draw and says so, and so does
    ''' Enter in a two-point object draw.
    ''' </summary>
    <Fact>
    Public Sub BackspaceDropsTheLastPointAndTheRightButtonCancels()
        Dim aCancelled As Integer
        NewViewer()
        AddHandler myViewer.CancelContinuousDrawByRightClick, Sub(s As cGraphicViewerGDI) aCancelled += 1
        myViewer.DrawMode = GrViewerModes.DrawArbPolyline
        ClickAt(10, 10)
        ClickAt(30, 10)
        ClickAt(50, 50)
        Key(Keys.Back)
        Key(Keys.Enter)
        Assert.Equal(1, myPaths.Count)
        Assert.Equal(2, myPaths(0).Count)
        AssertPoint(30, 10, myPaths(0)(2), 2)

        ClickAt(10, 10)
        ClickAt(30, 10)
        ClickAt(60, 60, MouseButtons.Right)
        Assert.Equal(1, aCancelled)
        Assert.Equal(0, myViewer.MousTrack.Count)
        ClickAt(70, 70)
        ClickAt(80, 70)
        Key(Keys.Enter)
        Assert.Equal(2, myPaths.Count)
        Assert.Equal(2, myPaths(1).Count)
        AssertPoint(70, 70, myPaths(1)(1), 2)

        ' Enter in a two-point object draw cancels it the same way
        myViewer.SetDrawObjectMode(New cGrEntRectangle(5, 5), GrDrawEndModes.SingleClick_PreviewEnd)
        ClickAt(10, 10)
        Key(Keys.Enter)
        Assert.Equal(2, aCancelled)
        Assert.Equal(0, myViewer.MousTrack.Count)
        Assert.Equal(2, myPaths.Count)
    End Sub

    ''' <summary>
    ''' SetDrawObjectMode: the object is sized from the clicks its end mode asks for, and the draw
    ''' ends on the last of them (two clicks again and again, one, three, N points by Enter, press
    ''' and release, which with AutoAddToModel also puts it in the model). DrawText ends the same
    ''' way.
    ''' </summary>
    <Fact>
    Public Sub SetDrawObjectModeEndsOnTheClicksItsEndModeAsksFor()
        NewViewer()
        Dim aRect As New cGrEntRectangle()
        myViewer.SetDrawObjectMode(aRect, GrDrawEndModes.TwoClick)
        ClickAt(10, 10)
        Assert.Equal(0, myPaths.Count)
        ClickAt(30, 20)
        Assert.Equal(1, myPaths.Count)
        Assert.Equal(20.0, aRect.Width, 2)
        Assert.Equal(10.0, aRect.Height, 2)
        ClickAt(40, 40)
        ClickAt(45, 60)
        Assert.Equal(2, myPaths.Count)
        Assert.Equal(5.0, aRect.Width, 2)
        Assert.Equal(20.0, aRect.Height, 2)
        Assert.Equal(0, myViewer.GraphicModel.GrObjects.Count)

        Dim aEnds() As GrDrawEndModes = {GrDrawEndModes.OneClick, GrDrawEndModes.ThreeClick, GrDrawEndModes.NPointsByEnter}
        Dim aClicks() As Integer = {1, 3, 4}
        For i As Integer = 0 To aEnds.Length - 1
            myPaths.Clear()
            myViewer.SetDrawObjectMode(New cGrEntRectangle(5, 5), aEnds(i))
            For j As Integer = 1 To aClicks(i)
                Assert.True(0 = myPaths.Count, aEnds(i).ToString & " ended before click " & j)
                ClickAt(10 * j, 10)
            Next
            If aEnds(i) = GrDrawEndModes.NPointsByEnter Then
                Assert.Equal(0, myPaths.Count)
                Key(Keys.Enter)
            End If
            Assert.True(1 = myPaths.Count, aEnds(i).ToString & " ended " & myPaths.Count & " times")
            AssertPoint(10, 10, myPaths(0)(1), 2)
            AssertPoint(10 * aClicks(i), 10, myPaths(0)(myPaths(0).Count), 2)
        Next

        myPaths.Clear()
        myViewer.SetDrawObjectMode(aRect, GrDrawEndModes.TwoEndedByPoints, True)
        Raise(myPic, "OnMouseDown", Args(MouseButtons.Left, 1, 10, 10))
        Raise(myPic, "OnMouseMove", Args(MouseButtons.Left, 0, 20, 30))
        Raise(myPic, "OnMouseUp", Args(MouseButtons.Left, 1, 30, 50))
        Assert.Equal(1, myPaths.Count)
        Assert.Equal(20.0, aRect.Width, 2)
        Assert.Equal(40.0, aRect.Height, 2)
        Assert.Equal(1, myViewer.GraphicModel.GrObjects.Count)
        Assert.Same(aRect, myViewer.GraphicModel.GrObjects(0))

        myPaths.Clear()
        myViewer.DrawMode = GrViewerModes.DrawText
        myViewer.ObjectDrawEndMode = GrDrawEndModes.TwoClick
        ClickAt(10, 10)
        ClickAt(60, 20)
        Assert.Equal(1, myPaths.Count)
        AssertPoint(10, 10, myPaths(0)(1), 2)
        AssertPoint(60, 20, myPaths(0)(2), 2)
    End Sub

    ''' <summary>
    ''' Typed input: "P x,y" + Enter adds a point and the draw goes on, a bare Enter ends it; the
    ''' five draw text boxes show the live segment and take typed values on Return.
    ''' </summary>
    <Fact>
    Public Sub TypedPointAndTheDrawTextBoxes()
        Dim aEcho As String = Nothing
        NewViewer()
        AddHandler myViewer.KeyPressed, Sub(k As String) aEcho = k
        myViewer.DrawMode = GrViewerModes.DrawArbPolyline
        TypeText("P20,30")
        Assert.Equal("P20,30", aEcho)
        Key(Keys.Enter)
        Assert.Equal("", aEcho)
        Assert.Equal(0, myPaths.Count)
        ClickAt(40, 30)
        Key(Keys.Enter)
        Assert.Equal(1, myPaths.Count)
        Assert.Equal(2, myPaths(0).Count)
        AssertPoint(20, 30, myPaths(0)(1), 2)
        AssertPoint(40, 30, myPaths(0)(2), 2)

        Dim aTBs(4) As TextBox
        For i As Integer = 0 To 4
            aTBs(i) = New TextBox()
        Next
        myViewer.SetDrawTextBoxes(aTBs(0), aTBs(1), aTBs(2), aTBs(3), aTBs(4))
        ClickAt(10, 10)
        Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, 40, 50))
        Assert.Equal("10.00,10.00", aTBs(0).Text)
        Assert.Equal("40.00,50.00", aTBs(1).Text)
        Assert.Equal("30.00,40.00", aTBs(2).Text)
        Assert.Equal("50.00", aTBs(3).Text)
        Assert.Equal("53.1", aTBs(4).Text)
        ' length at the angle box's angle, a point, a step, angle at the length box's length,
        ' and X1Y1 moves the last point
        aTBs(4).Text = "90" : aTBs(3).Text = "25" : Raise(aTBs(3), "OnKeyUp", New KeyEventArgs(Keys.Return))
        aTBs(1).Text = "60,35" : Raise(aTBs(1), "OnKeyUp", New KeyEventArgs(Keys.Return))
        aTBs(2).Text = "0,-10" : Raise(aTBs(2), "OnKeyUp", New KeyEventArgs(Keys.Return))
        aTBs(3).Text = "10" : aTBs(4).Text = "180" : Raise(aTBs(4), "OnKeyUp", New KeyEventArgs(Keys.Return))
        aTBs(0).Text = "50,20" : Raise(aTBs(0), "OnKeyUp", New KeyEventArgs(Keys.Return))
        Key(Keys.Escape)
        Assert.Equal(2, myPaths.Count)
        Dim aExpected(,) As Double = {{10, 10}, {10, 35}, {60, 35}, {60, 25}, {50, 20}}
        Assert.Equal(5, myPaths(1).Count)
        For i As Integer = 0 To 4
            AssertPoint(aExpected(i, 0), aExpected(i, 1), myPaths(1)(i + 1), 2)
        Next
    End Sub

    ''' <summary>
    ''' Esc drops what was typed before it (a constraint letter, the Esc) and a
    ''' lone clicked point, so the typed points are read as a path of their own.
    ''' </summary>
    <Fact>
    Public Sub TypedPointsAfterEscAreRead()
        NewViewer()
        myViewer.DrawMode = GrViewerModes.DrawArbPolyline
        ClickAt(5, 5)
        TypeText("x" & ChrW(27))
        Key(Keys.Escape)
        TypeText("P20,30") : Key(Keys.Enter)
        TypeText("P40,10") : Key(Keys.Enter)
        Key(Keys.Enter)
        Assert.Equal(1, myPaths.Count)
        Assert.Equal(2, myPaths(0).Count)
        AssertPoint(20, 30, myPaths(0)(1), 2)
        AssertPoint(40, 10, myPaths(0)(2), 2)
    End Sub

    ''' <summary>The example host's menus take no plain letter, so S, D and the rest go on to the viewer.</summary>
    <Fact>
    Public Sub HostMenusLeavePlainLettersToTheViewer()
        StartupTests.StartApp()
        Using aForm As New LorvoLixExample.MainForm()
            aForm.Show()
            For Each aChar As Char In "sdvef"
                Assert.False(aForm.PreProcessMessage(Message.Create(aForm.Handle, &H102, New IntPtr(AscW(aChar)), IntPtr.Zero)), aChar)
            Next
        End Using
    End Sub

    ''' <summary>A polyline drawn in the example host and then selected still puts ink on its line.</summary>
    <Fact>
    Public Sub HostKeepsASelectedPolylineOnScreen()
        StartupTests.StartApp()
        Using aForm As New LorvoLixExample.MainForm()
            aForm.Show()
            Dim aFlags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            myViewer = CType(GetType(LorvoLixExample.MainForm).GetField("_myViewer", aFlags).GetValue(aForm), cGraphicViewerGDI)
            myPic = CType(GetType(LorvoLixExample.MainForm).GetField("_myPic", aFlags).GetValue(aForm), PictureBox)
            myViewer.DrawMode = GrViewerModes.DrawArbPolyline
            ClickAt(1, 1) : ClickAt(3, 1) : ClickAt(3.5, -1.5)
            Key(Keys.Escape)
            myViewer.DrawMode = GrViewerModes.ObjectEdit
            ClickAt(3.25, -0.25)
            Assert.True(myViewer.GraphicModel.GrObjects(2).Selected)
            ' Samples along the second leg, clear of the box's edges and handles.
            Dim aImage As Bitmap = myViewer.DrawnImage
            For Each f As Double In {0.2, 0.35, 0.65, 0.8}
                Dim aAt As New Rectangle(CInt(myViewer.ProjectedToDeviceX(3 + 0.5 * f)) - 1, CInt(myViewer.ProjectedToDeviceY(1 - 2.5 * f)) - 1, 3, 3)
                Assert.True(CountInk(aImage.Clone(aAt, aImage.PixelFormat)) > 0, f.ToString())
            Next
        End Using
    End Sub

    ''' <summary>Sets one value in the draw-controls grid the way a user edit does.</summary>
    Private Sub EditCell(inForm As UI.frmGRDrawControls, inName As String, inText As String)
        Dim aGrid As DataGridView = CType(inForm.Controls(0), DataGridView)
        For Each aRow As DataGridViewRow In aGrid.Rows
            If CStr(aRow.Cells(0).Value) = inName Then
                aGrid.CurrentCell = aRow.Cells(1)
                aGrid.BeginEdit(True)
                aGrid.EditingControl.Text = inText
                aGrid.EndEdit()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Constraints: DrawConstraint holds the next point horizontal or vertical; values edited in
    ''' frmGRDrawControls raise DataChanged and reach the viewer, and the keys A/X/Y/S/D/L pick the
    ''' constraint that gives the point they name.
    ''' </summary>
    <Fact>
    Public Sub ConstraintsHoldTheNextPointAndTheFormRaisesDataChanged()
        NewViewer()
        myViewer.DrawMode = GrViewerModes.DrawArbPolyline
        myViewer.DrawConstraint = GrDrawContraintTypes.Horizontal
        ClickAt(10, 10)
        ClickAt(40, 13)
        myViewer.DrawConstraint = GrDrawContraintTypes.Vertical
        ClickAt(43, 30)
        Key(Keys.Enter)
        AssertPoint(40, 10, myPaths(0)(2), 2)
        AssertPoint(40, 30, myPaths(0)(3), 2)
        ' VH holds the axis of the larger motion, leftward and downward too.
        myViewer.DrawConstraint = GrDrawContraintTypes.VH
        ClickAt(80, 80)
        ClickAt(50, 83)
        ClickAt(53, 60)
        Key(Keys.Enter)
        AssertPoint(50, 80, myPaths(1)(2), 2)
        AssertPoint(50, 60, myPaths(1)(3), 2)

        Dim aForm As New UI.frmGRDrawControls()
        aForm.DrawData = New sDrawConstraintData(GrDrawContraintTypes.None, 0, 0, 0, 0)
        myViewer.DrawControlForm = aForm
        aForm.Show()
        Dim aChanged As Integer
        AddHandler aForm.DataChanged, Sub(s As Object, d As sDrawConstraintData) aChanged += 1
        EditCell(aForm, "DrawType", "Vertical")
        Assert.Equal(1, aChanged)
        Assert.Equal(GrDrawContraintTypes.Vertical, myViewer.DrawConstraint)
        EditCell(aForm, "Length", "5")
        EditCell(aForm, "Angle", "90")
        EditCell(aForm, "Dx", "3")
        EditCell(aForm, "Dy", "4")
        EditCell(aForm, "X2", "70")
        EditCell(aForm, "Y2", "80")
        Assert.Equal(7, aChanged)

        myViewer.SnapAngles = True
        Dim aKeys() As Keys = {Keys.L, Keys.S, Keys.D, Keys.X, Keys.Y, Keys.A}
        Dim aClicks(,) As Double = {{20, 10}, {20, 12}, {20, 12}, {20, 12}, {20, 12}, {20.25, 10.25}}
        Dim aExpected(,) As Double = {{15, 10}, {10, 15}, {13, 14}, {70, 12}, {20, 80}, {20, 10}}
        For i As Integer = 0 To aKeys.Length - 1
            myPaths.Clear()
            Key(aKeys(i))
            ClickAt(10, 10)
            ClickAt(aClicks(i, 0), aClicks(i, 1))
            Key(Keys.Enter)
            Assert.True(1 = myPaths.Count, aKeys(i).ToString)
            Assert.True(Math.Abs(aExpected(i, 0) - myPaths(0)(2).X) < 0.01 And Math.Abs(aExpected(i, 1) - myPaths(0)(2).Y) < 0.01,
                        aKeys(i).ToString & " gave " & myPaths(0)(2).X & "," & myPaths(0)(2).Y)
        Next
        Assert.Equal("Angle", CStr(CType(aForm.Controls(0), DataGridView).Rows(0).Cells(1).Value))
        aForm.Close()
    End Sub

End Class
