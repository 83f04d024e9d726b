Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

''' <summary>
''' cGraphicModel is the model a cGraphicViewerGDI shows: it holds the graphic objects, the
''' selection and the projected bounds
''' </summary>
''' <remarks>
'''   Objects are hit-tested, moved and drawn through their own methods; the model keeps the lists.
'''   NewSelection holds the hits of the last SelectAtPoint, SelectedObjects the current selection.
''' </remarks>
<ZENLELIXCommon.cClassIDAttribute("0b6f3c2e-5d2a-4f7e-9a41-6c3e8d1f2b75")> Public Class cGraphicModel
    Inherits cBaseObject

    Private myGrObjects As cGraphicObjects
    Private mySelected As cGraphicObjects
    Private myNewSelection As cGraphicObjects
    Private myProjectedBounds As sBounds2D
    Private myUseFixedBounds As Boolean
    Private myAllowMultiSelect As Boolean

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Me.Initialize()
    End Sub

    Public Sub New(ByVal value As cGraphicModel)
        MyBase.New(False)
        InitializeMeFrom(value)
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim NewObject As Boolean = True
        If Not value Is Nothing Then
            Dim d0 As cGraphicModel = TryCast(value, cGraphicModel)
            If d0 IsNot Nothing Then
                NewObject = False
                Me.myGrObjects = New cGraphicObjects
                For i As Integer = 0 To d0.myGrObjects.Count - 1
                    Me.myGrObjects.Add(CType(d0.myGrObjects(i).Clone, cGraphicObject))
                Next
                Me.myProjectedBounds = d0.myProjectedBounds
                Me.myUseFixedBounds = d0.myUseFixedBounds
                Me.myAllowMultiSelect = d0.myAllowMultiSelect
                Me.mySelected = New cGraphicObjects
                Me.myNewSelection = New cGraphicObjects
                UpdateSelectedObjectsList()
            End If
        End If
        If NewObject Then
            Me.myGrObjects = New cGraphicObjects
            Me.mySelected = New cGraphicObjects
            Me.myNewSelection = New cGraphicObjects
            Me.myProjectedBounds = New sBounds2D(0)
            Me.myUseFixedBounds = False
            Me.myAllowMultiSelect = False
            Me.ClassName = "GraphicModel"
            Me.XMLTag = "GraphicModel"
        End If
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cGraphicModel(Me)
    End Function

#Region "Properties"
    ''' <summary>
    ''' The graphic objects of this model
    ''' </summary>
    Public Property GrObjects() As cGraphicObjects
        Get
            Return myGrObjects
        End Get
        Set(ByVal value As cGraphicObjects)
            myGrObjects = value
            UpdateSelectedObjectsList()
        End Set
    End Property
    ''' <summary>
    ''' The objects currently selected (0-based)
    ''' </summary>
    Public ReadOnly Property SelectedObjects() As cGraphicObjects
        Get
            Return mySelected
        End Get
    End Property
    ''' <summary>
    ''' The objects hit by the last SelectAtPoint (0-based)
    ''' </summary>
    Public ReadOnly Property NewSelection() As cGraphicObjects
        Get
            Return myNewSelection
        End Get
    End Property
    ''' <summary>
    ''' When False, SelectAtPoint keeps only the topmost object hit
    ''' </summary>
    Public Property AllowMultiSelect() As Boolean
        Get
            Return myAllowMultiSelect
        End Get
        Set(ByVal value As Boolean)
            myAllowMultiSelect = value
        End Set
    End Property
    ''' <summary>
    ''' Bounds of the model as projected for the viewer
    ''' </summary>
    Public Property ProjectedBounds() As sBounds2D
        Get
            Return myProjectedBounds
        End Get
        Set(ByVal value As sBounds2D)
            myProjectedBounds = value
        End Set
    End Property
    ''' <summary>
    ''' When True, GenerateProjectedView keeps ProjectedBounds as set
    ''' </summary>
    Public Property UseFixedBounds() As Boolean
        Get
            Return myUseFixedBounds
        End Get
        Set(ByVal value As Boolean)
            myUseFixedBounds = value
        End Set
    End Property
    ''' <summary>
    ''' Union of the projected bounds of the selected objects; not valid when nothing is selected
    ''' </summary>
    Public ReadOnly Property SelectedBounds() As sBounds2D
        Get
            Dim outB As New sBounds2D(0)
            For i As Integer = 0 To mySelected.Count - 1
                If mySelected(i).Alive Then outB.Update(mySelected(i).ProjectedBounds)
            Next
            Return outB
        End Get
    End Property
#End Region

#Region "Drawing and view"
    Public Overridable Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        myGrObjects.Draw2D(inPaper, inViewer)
    End Sub

    ''' <summary>
    ''' Computes ProjectedBounds from the alive objects, unless UseFixedBounds is set or there are none
    ''' </summary>
    Public Overridable Function GenerateProjectedView(ByVal inSettings As cViewSettings) As FunctionResponse
        If Not myUseFixedBounds Then
            Dim aB As New sBounds2D(0)
            Dim Found As Boolean = False
            For i As Integer = 0 To myGrObjects.Count - 1
                If myGrObjects(i).Alive And myGrObjects(i).Visible Then
                    Dim oB As sBounds2D = myGrObjects(i).ProjectedBounds
                    If oB.IsValid Then
                        aB.Update(oB)
                        Found = True
                    End If
                End If
            Next
            If Found Then myProjectedBounds = aB
        End If
        Return FunctionResponse.OK
    End Function

    Public Overridable Sub RotateZ(ByVal inAngle As Double)
        myGrObjects.RotateZ(inAngle)
    End Sub

    Public Overridable Function GetSnapPoints() As cPoints2D
        Dim outPts As New cPoints2D(0)
        For i As Integer = 0 To myGrObjects.Count - 1
            If myGrObjects(i).Alive And myGrObjects(i).Visible Then
                Dim aPts As cPoints2D = myGrObjects(i).GetSnapPoints
                If aPts IsNot Nothing Then outPts.Add(aPts)
            End If
        Next
        Return outPts
    End Function

    Public Overridable Function GetSnapLines() As cLines2D
        Dim outLins As New cLines2D(0)
        For i As Integer = 0 To myGrObjects.Count - 1
            If myGrObjects(i).Alive And myGrObjects(i).Visible Then
                Dim aLins As cLines2D = myGrObjects(i).GetSnapLines
                If aLins IsNot Nothing Then outLins.Add(aLins)
            End If
        Next
        Return outLins
    End Function
#End Region

#Region "Selection"
    ''' <summary>
    ''' Deselects every object and empties the selection list; with inClearNewSelection the list of
    ''' the last hits is emptied too
    ''' </summary>
    Public Overridable Sub ClearSelection(ByVal inClearNewSelection As Boolean)
        For i As Integer = 0 To myGrObjects.Count - 1
            myGrObjects(i).Selected = False
        Next
        mySelected.Clear()
        If inClearNewSelection Then myNewSelection.Clear()
    End Sub

    Public Overridable Sub SelectAll()
        myGrObjects.SelectAll()
        UpdateSelectedObjectsList()
    End Sub

    ''' <summary>
    ''' Rebuilds SelectedObjects from the alive objects whose Selected is set
    ''' </summary>
    Public Sub UpdateSelectedObjectsList()
        If mySelected Is Nothing Then mySelected = New cGraphicObjects
        mySelected.Clear()
        If myGrObjects Is Nothing Then Exit Sub
        For i As Integer = 0 To myGrObjects.Count - 1
            If myGrObjects(i).Alive And myGrObjects(i).Selected Then mySelected.Add(myGrObjects(i))
        Next
    End Sub

    ''' <summary>
    ''' Puts the alive, visible, selectable objects hit at the point into NewSelection. Without
    ''' AllowMultiSelect only the topmost (highest ZOrder) hit is kept.
    ''' </summary>
    Public Overridable Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Integer
        myNewSelection.Clear()
        Dim aTop As cGraphicObject = Nothing
        Dim aTopWasSelected As Boolean = False
        For i As Integer = 0 To myGrObjects.Count - 1
            Dim aObj As cGraphicObject = myGrObjects(i)
            If aObj.Alive And aObj.Visible And aObj.Selectable Then
                Dim WasSelected As Boolean = aObj.Selected
                If aObj.SelectAtPoint(inX, inY) Then
                    If myAllowMultiSelect Then
                        myNewSelection.Add(aObj)
                    Else
                        'a hit below the topmost one gets its former state back
                        If aTop Is Nothing OrElse aObj.ZOrder >= aTop.ZOrder Then
                            If aTop IsNot Nothing Then aTop.Selected = aTopWasSelected
                            aTop = aObj
                            aTopWasSelected = WasSelected
                        Else
                            aObj.Selected = WasSelected
                        End If
                    End If
                End If
            End If
        Next
        If aTop IsNot Nothing Then myNewSelection.Add(aTop)
        Return myNewSelection.Count
    End Function

    ''' <summary>
    ''' Selects the objects lying fully inside the rectangle and adds them to the selection
    ''' </summary>
    Public Overridable Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Integer
        Dim x1 As Double = Math.Min(inX1, inX2), x2 As Double = Math.Max(inX1, inX2)
        Dim y1 As Double = Math.Min(inY1, inY2), y2 As Double = Math.Max(inY1, inY2)
        myNewSelection.Clear()
        For i As Integer = 0 To myGrObjects.Count - 1
            Dim aObj As cGraphicObject = myGrObjects(i)
            If aObj.Alive And aObj.Visible And aObj.Selectable Then
                If aObj.SelectInRectangle(x1, y1, x2, y2) Then myNewSelection.Add(aObj)
            End If
        Next
        AddNewSelectionToSelection()
        Return myNewSelection.Count
    End Function

    ''' <summary>
    ''' Shift-click: picks a sizing handle of a selected object at the point; when no handle is
    ''' there, the objects at the point are toggled in or out of the selection
    ''' </summary>
    Public Overridable Sub SelectAtSizingHandles(ByVal inX As Double, ByVal inY As Double)
        Dim HandleHit As Boolean = False
        For i As Integer = 0 To mySelected.Count - 1
            Dim aObj As cGraphicObject = mySelected(i)
            If aObj.Alive And aObj.Sizeable And aObj.SizingHandles IsNot Nothing Then
                For h As Integer = 0 To aObj.SizingHandles.Count - 1
                    aObj.SizingHandles(h).Selected = False
                Next
                If Not HandleHit Then
                    For h As Integer = 0 To aObj.SizingHandles.Count - 1
                        If aObj.SizingHandles(h).Visible AndAlso aObj.SizingHandles(h).SelectAtPoint(inX, inY) Then
                            HandleHit = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        If HandleHit Then Exit Sub

        'toggle the objects under the point
        Dim Hits As New List(Of cGraphicObject)
        For i As Integer = 0 To myGrObjects.Count - 1
            Dim aObj As cGraphicObject = myGrObjects(i)
            If aObj.Alive And aObj.Visible And aObj.Selectable Then
                Dim WasSelected As Boolean = aObj.Selected
                If aObj.SelectAtPoint(inX, inY) Then
                    aObj.Selected = WasSelected
                    Hits.Add(aObj)
                End If
            End If
        Next
        If Not myAllowMultiSelect And mySelected.Count > 0 And Hits.Count > 0 Then
            'without multi select only the objects hit may stay selected
            For i As Integer = 0 To mySelected.Count - 1
                If Not Hits.Contains(mySelected(i)) Then mySelected(i).Selected = False
            Next
        End If
        For Each aObj As cGraphicObject In Hits
            aObj.Selected = Not aObj.Selected
        Next
        UpdateSelectedObjectsList()
    End Sub

    ''' <summary>
    ''' Selects every object of NewSelection and adds it to SelectedObjects
    ''' </summary>
    Public Overridable Sub AddNewSelectionToSelection()
        For i As Integer = 0 To myNewSelection.Count - 1
            myNewSelection(i).Selected = True
        Next
        UpdateSelectedObjectsList()
    End Sub

    ''' <summary>
    ''' Takes the selection from the Selected flags set on NewSelection (e.g. by a pick list)
    ''' </summary>
    Public Overridable Sub UpdateSelectionFromNewSelection()
        UpdateSelectedObjectsList()
    End Sub
#End Region

#Region "Moving and mouse"
    ''' <summary>
    ''' Moves every selected, moveable object; inRecordUndo adds a "Move" entry to the undo list
    ''' </summary>
    Public Overridable Sub MoveSelected(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double, ByVal inRecordUndo As Boolean)
        Dim Moved As New cGraphicObjects
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive And mySelected(i).Moveable Then
                mySelected(i).Move(inDx, inDy, inDz)
                Moved.Add(mySelected(i))
            End If
        Next
        If inRecordUndo And Moved.Count > 0 Then
            xApp.App.UndoList.AddNew("Move", Moved, inDx, inDy)
        End If
    End Sub

    Public Overridable Sub OnMouseDown(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive Then mySelected(i).OnMouseDown(inArgs, inDrawMode)
        Next
    End Sub

    ''' <summary>
    ''' Each selected object handles the move itself (drag or resize through a handle)
    ''' </summary>
    Public Overridable Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive And mySelected(i).Moveable Then mySelected(i).OnMouseMove(inArgs, inDrawMode)
        Next
    End Sub

    Public Overridable Sub OnMouseUp(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive Then mySelected(i).OnMouseUp(inArgs, inDrawMode)
        Next
    End Sub

    Public Overridable Sub OnMouseHover(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive And mySelected(i).Visible Then mySelected(i).OnMouseHover(inArgs, inDrawMode)
        Next
    End Sub

    Public Overridable Sub OnDoubleClick(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        For i As Integer = 0 To mySelected.Count - 1
            If mySelected(i).Alive Then mySelected(i).OnDoubleClick(inArgs, inDrawMode)
        Next
    End Sub
#End Region

#Region "XML"
    ''' <summary>
    ''' Writes the bounds and every alive object; each object is preceded by its class name so
    ''' ReadFromXML can recreate it
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            .WriteValueLine("Caption", Caption, inTabs + 1)
            .WriteValueLine("UseFixedBounds", myUseFixedBounds.ToString, inTabs + 1)
            myProjectedBounds.WriteAttributesToXML(inFile, inTabs + 1, "ProjectedBounds")
            .WriteNodeStart("GrObjects", inTabs + 1)
            For i As Integer = 0 To myGrObjects.Count - 1
                If myGrObjects(i).Alive Then
                    .WriteValueLine("ObjectClass", myGrObjects(i).GetType.FullName, inTabs + 2)
                    myGrObjects(i).WriteToXML(inFile, inTabs + 2)
                End If
            Next
            .WriteNodeEnd("GrObjects", inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Sub

    Public Overrides Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim lTag As String
        myGrObjects.Clear()
        mySelected.Clear()
        myNewSelection.Clear()
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            lTag = inFile.TagText
            Select Case lTag
                Case "Caption"
                    Caption = inFile.ValString
                Case "UseFixedBounds"
                    myUseFixedBounds = inFile.ValBool
                Case "ProjectedBounds"
                    Dim aList() As String = inFile.AttributesPairString
                    myProjectedBounds = New sBounds2D(cXMLFile.FindDblAttrFromPairList(aList, "X1", 0), _
                                                      cXMLFile.FindDblAttrFromPairList(aList, "Y1", 0), _
                                                      cXMLFile.FindDblAttrFromPairList(aList, "X2", 0), _
                                                      cXMLFile.FindDblAttrFromPairList(aList, "Y2", 0))
                Case "ObjectClass"
                    Dim aType As Type = Type.GetType(inFile.ValString)
                    If aType IsNot Nothing AndAlso GetType(cGraphicObject).IsAssignableFrom(aType) Then
                        Dim aObj As cGraphicObject = CType(Activator.CreateInstance(aType), cGraphicObject)
                        'the object's opening tag follows
                        inFile.ReadNextLine()
                        aObj.ReadFromXML(inFile, "/" & inFile.TagText)
                        myGrObjects.Add(aObj)
                    End If
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select
        Loop
        UpdateSelectedObjectsList()
    End Sub
#End Region

End Class
End Namespace
