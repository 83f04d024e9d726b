' Defines a small draggable marker and a typed list of such markers. Each handle keeps a centre
' (myX, myY), a size, a base angle and a polygon mesh. The mesh is kept with the centre by moving
' it by the same delta whenever the centre changes through Move or SetPosition. When the
' application's regeneration flag is set, drawing rebuilds the mesh from the current size, turns
' it by the base angle and places it at the centre. The list assigns index-based IDs and offers
' selection queries and bulk show and hide, which owners such as shapes use during hit testing and
' mouse moves.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' A sizing handle class.
''' </summary>
''' <remarks></remarks>
<cClassIDAttribute("87aabcdf-7b97-4e1d-82f7-20d50802c008")> _
Partial Public Class cGRSizingHandle
    Inherits cGraphicObject

    Dim myX As Double
    Dim myY As Double
    Dim mySize As Double
    ''' <summary>
    ''' Used both to turn the mesh on regeneration and to pick the cursor file while the handle is
    ''' selected.
    ''' </summary>
    Dim myBaseAngle As Double
    Dim myShape As BasicShapeTypes
    Dim mySizingDir As SizingDirectionTypes
    Dim mFillColor As Color
    ''' <summary>
    ''' The mesh that is drawn and whose fill colour shows selection. It must be shifted whenever
    ''' myX or myY changes, or it drifts away from the stored centre.
    ''' </summary>
    Dim myPg As cPolygon2D
    ''' <summary>
    ''' Copies every field; the mesh is copied through its Duplicate method, so the clone gets its
    ''' own polygon.
    ''' </summary>
    Public Function Clone() As cGRSizingHandle
        Dim retSizingHandle As New cGRSizingHandle
        retSizingHandle.myX = myX
        retSizingHandle.myY = myY
        retSizingHandle.mySize = mySize
        retSizingHandle.myBaseAngle = myBaseAngle
        retSizingHandle.myShape = myShape
        retSizingHandle.mySizingDir = mySizingDir
        retSizingHandle.mFillColor = mFillColor
        retSizingHandle.myPg = myPg.Duplicate
        retSizingHandle.myDrawProps = myDrawProps
        Return retSizingHandle
    End Function

    ''' <summary>
    ''' When xApp.SizingHandleRegen is set, the mesh is rebuilt at the origin from the current
    ''' application size. It is then turned by the negated base angle and moved to the centre, which
    ''' replaces any earlier rotation or offset of the old mesh. The mesh is drawn either way.
    ''' </summary>
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        'recompute if flag is set
        If xApp.SizingHandleRegen Then
            'recompute size
            mySize = xApp.SizingHandleSize
            'recompute mesh
            GenerateMesh()
            ''rotate if needed
            If myBaseAngle <> 0 Then
                'rotate
                myPg.Rotate(-myBaseAngle)
            End If
            'move to location
            myPg.Move(myX, myY)
        End If
        myPg.Draw2D(inPaper, inViewer)
        ' While the handle is selected, the viewer cursor is loaded from the file chosen by
        ' GetCursorFile.
        If Selected Then inViewer.PicBox.Cursor = xApp.GetCursorFromResources(GetCursorFile)
    End Sub
    ''' <summary>
    ''' Labels the handle with its centre as "x,y", both values formatted as lengths, drawn at the
    ''' centre itself.
    ''' </summary>
    Public Sub DrawCoordinates(ByVal inPaper As Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, ByVal inScaleFact As Double, ByVal inTP As sTextProperties, ByVal inDp As sDrawProperties)
        Dim retStr As String
        Dim xy As sPoint2D = GetPoint()
        retStr = xApp.FormatValue(xy.X, eDataTypes.Length)
        retStr += "," & xApp.FormatValue(xy.Y, eDataTypes.Length)
        inViewer.DrawTextAtPoint(inPaper, retStr, inTP, xy, True, inDp)
    End Sub
    Public Property BaseAngle As Double
        Get
            Return myBaseAngle
        End Get
        Set(ByVal value As Double)
            myBaseAngle = value
        End Set
    End Property
    'METHODS________________________________
    Public Overrides Sub RotateZLocal(ByVal Angle As Double)
        ' The base rotates first. The mesh is then turned about the handle's own centre by moving
        ' it to the origin and back, so the centre itself does not change.
        MyBase.RotateZLocal(Angle)
        myPg.Move(-myX, -myY) 'go to origin
        myPg.Rotate(Angle) 'rotate
        myPg.Move(myX, myY) 'move back
    End Sub
    Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal inDz As Double)
        ' The base object, the mesh and the stored centre all move by the same delta, which keeps
        ' the mesh with myX and myY; inDz reaches only the base.
        MyBase.Move(Dx, Dy, inDz)
        myPg.Move(Dx, Dy) 'move
        myX += Dx
        myY += Dy
    End Sub

    Public Overrides Sub RotateZ(ByVal Angle As Double)
        ' Rotates about the global origin. The mesh and the centre point are turned by the same
        ' angle, so they stay together.
        MyBase.RotateZ(Angle)
        myPg.Rotate(Angle)
        Dim pnt As New sPoint2D(myX, myY)
        pnt.Rotate(Angle)
        myX = pnt.X
        myY = pnt.Y

    End Sub
    ''' <summary>
    ''' Builds the mesh centred on the origin. The default is a square from (-a,-a) with side
    ''' mySize; for circles, a polygon is built from a circle of radius 1.25a with the count
    ''' argument 8. Example: size 10 gives a square from (-5,-5) to (5,5), or a circle of radius
    ''' 6.25. The mesh takes the handle's draw properties.
    ''' </summary>
    Private Function GenerateMesh() As Boolean
        Dim a As Double = 0.5 * mySize
        Select Case myShape
            Case BasicShapeTypes.Circle
                myPg = New cPolygon2D(New cCircle2D(a * 1.25), 8)
            Case Else
                myPg = New cPolygon2D(New cRectangle2D(-a, -a, mySize, mySize))
        End Select
        myPg.DrawProps = myDrawProps
    End Function
    ''' <summary>
    ''' Moves the mesh by the difference between the new and old centres, then stores the new
    ''' centre, so mesh and centre stay together when they were together before.
    ''' </summary>
    Public Overloads Sub SetPosition(ByVal inP As sPoint2D)
        'NOTES: Does not handle rotation
        myPg.Move(inP.X - myX, inP.Y - myY)
        myX = inP.X
        myY = inP.Y
    End Sub
    Public Overloads Sub SetPosition(ByVal inX As Double, ByVal inY As Double)
        myPg.Move(inX - myX, inY - myY)
        myX = inX
        myY = inY
    End Sub
    ''' <summary>
    ''' Also records inAng as the base angle, but the mesh is not turned here. The angle takes
    ''' effect at the next regeneration in Draw2D, and at once in the cursor choice.
    ''' </summary>
    Public Overloads Sub SetPosition(ByVal inX As Double, ByVal inY As Double, ByVal inAng As Double)
        myPg.Move(inX - myX, inY - myY)
        myX = inX
        myY = inY
        myBaseAngle = inAng
    End Sub
    Public Function GetPoint() As sPoint2D
        Dim retP As New sPoint2D(myX, myY)
        Return retP
    End Function
    ''' <summary>
    ''' Maps the base angle to a cursor file in the Cursors folder. The angle is truncated to an
    ''' integer, made positive, shifted by 90, folded into 0..180, then binned to the nearest named
    ''' step. Example: -30 becomes 30, then 120, which lands in 116..125 and picks 120.cur; 200
    ''' becomes 290, then 110, which picks 110.cur. A value still above 185 after the folding, such
    ''' as 700 (becoming 790, then 430, then 250), matches no case and keeps 0.cur.
    ''' </summary>
    Private Function GetCursorFile() As String
        Dim retStr As String
        Dim Angle As Integer
        Dim FileName As String
        retStr = xApp.App.ResurcePath & "Cursors\"
        FileName = "0.cur"
        Angle = Math.Abs(CInt(myBaseAngle))
        Angle += 90
        If Angle > 360 Then Angle -= 360
        If Angle > 180 Then Angle -= 180
        Select Case Angle
            Case 0 To 5
                FileName = "0.cur"
            Case 6 To 15
                FileName = "10.cur"
            Case 16 To 25
                FileName = "20.cur"
            Case 26 To 35
                FileName = "30.cur"
            Case 36 To 42
                FileName = "40.cur"
            Case 43 To 47
                FileName = "45.cur"
            Case 48 To 55
                FileName = "50.cur"
            Case 56 To 65
                FileName = "60.cur"
            Case 66 To 75
                FileName = "70.cur"
            Case 76 To 85
                FileName = "80.cur"
            Case 86 To 95
                FileName = "90.cur"
            Case 96 To 105
                FileName = "100.cur"
            Case 106 To 115
                FileName = "110.cur"
            Case 116 To 125
                FileName = "120.cur"
            Case 126 To 132
                FileName = "130.cur"
            Case 133 To 137
                FileName = "135.cur"
            Case 138 To 145
                FileName = "140.cur"
            Case 146 To 155
                FileName = "150.cur"
            Case 156 To 165
                FileName = "160.cur"
            Case 166 To 175
                FileName = "170.cur"
            Case 176 To 185
                FileName = "180.cur"
        End Select
        retStr += FileName
        Return retStr
    End Function
    ''' <summary>
    ''' Only a selected, visible handle changes the viewer cursor, based on its sizing direction.
    ''' Diagonal shares the XY cursor, other directions leave the cursor as it is, and any exception
    ''' from the viewer is caught and ignored.
    ''' </summary>
    Public Overrides Sub OnMouseHover(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        If Selected And Visible Then
            Try
                Select Case mySizingDir
                    Case SizingDirectionTypes.XY
                        inArgs.Viewer.SetCursorType(GrCursorTypes.SizeXY)
                    Case SizingDirectionTypes.Rotate
                        inArgs.Viewer.SetCursorType(GrCursorTypes.SizeRotate)
                    Case SizingDirectionTypes.X
                        inArgs.Viewer.SetCursorType(GrCursorTypes.SizeX)
                    Case SizingDirectionTypes.Diagonal
                        inArgs.Viewer.SetCursorType(GrCursorTypes.SizeXY)
                    Case SizingDirectionTypes.Y
                        inArgs.Viewer.SetCursorType(GrCursorTypes.SizeY)
                End Select
            Catch ex As Exception
            End Try
        End If
    End Sub
    'PROPERTIES______________________________________________________
    Public Property SizingDirection() As SizingDirectionTypes
        Get
            Return mySizingDir
        End Get
        Set(ByVal value As SizingDirectionTypes)
            mySizingDir = value
        End Set
    End Property
    ''' <summary>
    ''' Setting X0 or Y0 changes the stored centre without moving the mesh, unlike SetPosition, so
    ''' the two differ until the next regeneration.
    ''' </summary>
    Public Property X0() As Double
        Get
            Return myX
        End Get
        Set(ByVal value As Double)
            myX = value
        End Set
    End Property
    Public Property Y0() As Double
        Get
            Return myY
        End Get
        Set(ByVal value As Double)
            myY = value
        End Set
    End Property
    ''' <summary>
    ''' Hit area is a square of half-width 0.6 times the size around the centre, slightly larger
    ''' than the drawn square; size 10 accepts points within 6 of the centre on each axis. The fill
    ''' turns Lime on a hit and LightGreen otherwise. A miss reaches the end without Return, so the
    ''' function yields False.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Dim x1 As Double = 0.6 * mySize
        If inX >= myX - x1 And inX <= myX + x1 And inY >= myY - x1 And inY <= myY + x1 Then
            Selected = True
        Else
            Selected = False
        End If
        If Selected Then
            myPg.DrawProps.FillColor1 = Color.Lime
            Return True
        Else
            myPg.DrawProps.FillColor1 = Color.LightGreen
        End If
    End Function

End Class
''' <summary>
''' A list of sizing handles.
''' </summary>
''' <remarks></remarks>
<cClassIDAttribute("820a4fc4-5c78-45ca-9b1b-400385bb7045")> _
Public Class cGRSizingHandles
    Inherits cGraphicObjects

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Each handle is copied through its own Clone, in the same order.
    ''' </summary>
    Public Function Clone() As cGRSizingHandles
        Dim retsizinghandles As New cGRSizingHandles
        For i As Integer = 0 To Me.Count - 1
            retsizinghandles.Add(Me.Item(i).Clone)
        Next
        Return retsizinghandles
    End Function
    ''' <summary>
    ''' Only visible handles get a coordinate label.
    ''' </summary>
    Public Sub DrawCoordinates(ByVal inPaper As Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, ByVal inScaleFact As Double, ByVal inTP As sTextProperties, ByVal inDp As sDrawProperties)
        Dim Cnt As Integer = Me.Count
        For i As Integer = 0 To Cnt - 1
            If Me.Item(i).Visible Then
                Me.Item(i).DrawCoordinates(inPaper, inViewer, inScaleFact, inTP, inDp)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the index of the first selected handle, or -1 when none is selected or the list is
    ''' empty.
    ''' </summary>
    Public Function SelectedIndex() As Integer
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Selected Then Return i
        Next
        Return -1
    End Function
    Public Function IsAnyVisible() As Boolean
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Visible Then Return True
        Next
        Return False
    End Function
    Public Function IsAnySelected() As Boolean
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Selected Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Hides all the sizing handles.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub HideAll()
        For i As Integer = 0 To Me.Count - 1
            Me.Item(i).Visible = False
        Next
    End Sub
    ''' <summary>
    ''' Shows all the sizing handles.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowAll()
        For i As Integer = 0 To Me.Count - 1
            Me.Item(i).Visible = True
        Next
    End Sub
    ''' <summary>
    ''' Results go into a 1-based point collection, so handle i lands at index i+1.
    ''' </summary>
    Public Function GetPositions() As cPoints2D
        Dim Cnt As Integer = Me.Count
        Dim retPoints As New cPoints2D(Cnt)
        For i As Integer = 0 To Cnt - 1
            retPoints(i + 1) = New sPoint2D(Me.Item(i).X0, Me.Item(i).Y0)
        Next
        Return retPoints
    End Function

    ''' <summary>
    ''' Unlike ShowAll and HideAll, this changes only handles whose Alive flag is set.
    ''' </summary>
    Public Sub SetVisible(ByVal isVisible As Boolean)
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Alive Then Me.Item(i).Visible = isVisible
        Next
    End Sub
    Public Overloads Function WriteToXML(ByVal inFileNo As Integer, ByVal inIndent As String) As Boolean

    End Function
    Public Overloads Function ReadFromXML(ByVal inFileNo As Integer) As Boolean


    End Function
    ''' <summary>
    ''' Casts each stored object, so the list must hold only cGRSizingHandle instances.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cGRSizingHandle
        Get
            Return CType(MyBase.Item(Index), cGRSizingHandle)
        End Get
    End Property
    ''' <summary>
    ''' Forwards mouse moves only to visible handles.
    ''' </summary>
    Public Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Visible Then
                Me.Item(i).OnMouseMove(inArgs, inDrawMode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the first selected handle, or Nothing when none is selected.
    ''' </summary>
    Public Function SelectedHandle() As cGRSizingHandle
        Dim retSizingHandle As cGRSizingHandle = Nothing
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Selected Then Return Me.Item(i)
        Next
        Return Nothing
    End Function
    Public Overloads Sub Add(ByVal inObj As cGRSizingHandle, Optional ByVal inKey As String = "")
        ' A handle without an ID gets the current count as its ID, which is its zero-based
        ' position once added.
        If inObj.IDName = "" Then inObj.IDName = Me.Count
        If inKey = "" Then inKey = inObj.IDName
        ' The base collection is always given an empty key.
        MyBase.Add(inObj, "")
    End Sub
    ''' <summary>
    ''' Creates a handle at the given centre and size, adds it with the ID rule of Add, and returns
    ''' it so the caller can configure it.
    ''' </summary>
    Public Function AddNew(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double) As cGRSizingHandle
        Dim retHandle As New cGRSizingHandle(inX, inY, inSize)
        Add(retHandle)
        Return retHandle
    End Function
    Public Function AddNew(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double, ByVal inShape As BasicShapeTypes) As cGRSizingHandle
        Dim retHandle As New cGRSizingHandle(inX, inY, inSize, inShape)
        Add(retHandle)
        Return retHandle
    End Function
    Public Function AddNew(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double, ByVal inShape As BasicShapeTypes, ByVal inDir As SizingDirectionTypes) As cGRSizingHandle
        Dim retHandle As New cGRSizingHandle(inX, inY, inSize, inShape, inDir)
        Add(retHandle)
        Return retHandle
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer)
        ' Out-of-range indexes are ignored without error.
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        Me.RemoveAt(Index)
    End Sub
End Class

End Namespace
