' Holds a 2D drawing view as a value type: a caption, outline and bounds, and typed collections of
' points, lines, polylines, areas, grids, dimensions, annotations, tables and rebar callouts. Most
' operations go through the Entities array, which UpdateEntitiesList fills with the collection
' fields in a fixed draw order. The loops skip empty slots, so a collection that is not registered
' is not drawn, moved or restyled. FinalizeView runs the cleanup, registration, bounds and styling
' steps in the order they depend on, and Duplicate copies a view by writing it to a temporary XML
' file and reading it back. Captions are placed below the view's bounds by one vertical offset
' rule, shared by bounds calculation, screen drawing and graphic-file output.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Common.xApp
Imports ZENLELIX.LorvoLix.Common.xApp.Tol
Namespace Gr2D


Partial Public Structure sView2D
    Implements iGraphicEntity2D, IComparable

    Public IDName As String                                             'System ID that can be used by program to easily locate veiw and objects inside view
    Public Caption As sViewCaption                                      'Title to used for that view
    Public ViewType As String                                           'User defined string to catagorize type of view, i.e. PortalFrame, Slabs, Columns, Reactions
    Public ObjType As String                                            'User defined string to catagorize objects in a view, i.e. Girders, Johnsons,...
    Public ObjMatType As Integer                                        'Can be used to assign a material type to a view2d , one of the eMatType enumerations
    Public BaseViewID As String                                         'Base view from which this object is constructed from, blank if defined from ground up
    ''' <summary>
    ''' ScaleX is the drawing scale. Draw2D publishes it as the application's current draw scale, an
    ''' empty caption sub-text is formatted from it, and ScaleToFitInRectangle overwrites it with
    ''' the horizontal factor it applies.
    ''' </summary>
    Public ScaleX As Double
    ''' <summary>
    ''' ScaleY enters only ComputeBoundsWithCaption, which multiplies the caption allowance by it
    ''' when pre-scaling bounds are requested. The constructor starts both scales at 1.
    ''' </summary>
    Public ScaleY As Double
    'Dimensions
    Public Outline As cRectangle2D                                      'Boundaries of the object, can be more than the members of this view 
    Public Bounds As sBounds2D                                          'Bounds of all objects includingt he caption but not the view frame, should equal to the outline
    Public BoundsPrev As sBounds2D                                      'Bounds before editing.
    'Entities make up the drawing
    Public GridLines As cGridLines2D
    Public GridSystems As cGridSystems2D
    Public Points As cPoints2D
    Public Lines As cLines2D
    Public Plines As cPolyLines2D
    Public Areas As cPolygons2D
    Public Annotations As sAnnotations2D
    Public DimLines As cDimLines2D
    Public Tables As cTextTables
    Public RebarCalls As cLineDotCalls
    'Properties
    'Editing properties
    Public DrawObjectMode As GraphicObjectsDrawModes
    Public IsChild As Boolean
    'XML IO
    Public XMLTag As String
    Public MembTag As String
    ''' <summary>
    ''' When True, WriteToXML also saves the Edited flag and BoundsPrev. Otherwise neither is
    ''' written.
    ''' </summary>
    Public Edited As Boolean
    Public Tag As String
    Public UnitsType As String                     'Reference to the unit type in which the data is stored in
    Public BasicTextH As Double                     'This value is used to decide how to scale a view.
    Public BasicSymbH As Double
    Public BasicLineTh As Double
    ''' <summary>
    ''' Slot numbers in Entities. Every loop walks the slots from 0 upward, so these values are also
    ''' the drawing and file-writing order, with rebar calls last.
    ''' </summary>
    Private Enum EntTypes
        Areas = 0                       'Areas's index must be 0 since it is always drawn first.
        GridLines = 1
        GridSystems = 2
        Points = 3
        Lines = 4
        PLines = 5
        DimLines = 6
        Tables = 7
        Annotations = 8                 'Text and Symbols and Texts that are attached to them must be drawn last
        RebarCalls = 9
    End Enum
    ''' <summary>
    ''' Holds whatever UpdateEntitiesList assigned when it last ran. After a collection field is
    ''' replaced, the list must be refreshed, or the loops keep working on the old collection. The
    ''' GridLines slot is never filled and stays Nothing.
    ''' </summary>
    Public Entities() As iGraphicEntities2D
    Public Params As sParameterInTextSet            'Not Saved, Used to store last used parameter for assignment
    ''' <summary>
    ''' Upper bound of Entities, set to 9 in the constructor, so ReDim gives ten slots numbered 0 to
    ''' 9, one per EntTypes value. A structure created without this constructor leaves this at 0 and
    ''' leaves Entities unallocated.
    ''' </summary>
    Private myNEnts As Integer

    ''' <summary>
    ''' Structure fields cannot have initializers, so this constructor is what creates every
    ''' collection, the outline and the ten-slot Entities array. The slots themselves stay empty
    ''' until UpdateEntitiesList runs. Text, arrow and line sizes come from the application's
    ''' current settings in inches, which matches UnitsType "in".
    ''' </summary>
    Sub New(ByVal inCap As String)
        With Me
            .Caption.MainText = inCap
            Dim i As Integer = 0
            .GridLines = New cGridLines2D(i)
            .DimLines = New cDimLines2D(i)
            .Lines = New cLines2D(i)
            .Areas = New cPolygons2D(i)
            .Plines = New cPolyLines2D(i)
            .Points = New cPoints2D(i)
            .Annotations = New sAnnotations2D(i)
            .RebarCalls = New cLineDotCalls(i)
            .Tables = New cTextTables(i)
            .Outline = New cRectangle2D
            .GridSystems = New cGridSystems2D(i)
            .XMLTag = "View2D"
            .myNEnts = 9
            ReDim .Entities(myNEnts)
            .Caption.Visible = True
            .UnitsType = "in"
            .BasicTextH = App.CurrentTextSizeInInch
            .BasicSymbH = App.CurrentArrowSizeInInch
            .BasicLineTh = App.CurrentLineThicknessInInch
            .ScaleX = 1.0
            .ScaleY = 1.0
            .DrawObjectMode = GraphicObjectsDrawModes.DefaultBehaviour
        End With
    End Sub
    ''' <summary>
    ''' Builds a copy by writing this view to a temporary XML file and reading it into a new view.
    ''' The same file name is reused on every call, and the file is deleted only when ForRelease is
    ''' set. If any step throws, the current view is returned in place of the copy.
    ''' </summary>
    Public Function Duplicate() As sView2D
        Try
            Dim myFileName As String = App.TempPath & "a1.xml"
            Dim myFile As New cXMLFile(myFileName, OpenMode.Output)
            WriteToXML(myFile, 1)
            myFile.CloseFile()
            myFile = New cXMLFile(myFileName, OpenMode.Input)
            Dim myView As New sView2D("A")
            myView.ReadFromXML(myFile, "/View2d")
            myFile.CloseFile()
            If ForRelease Then Kill(myFileName)
            ' Registers the copy's collections, so that Entities-based loops such as Draw2D and
            ' Move act on what was read.
            myView.UpdateEntitiesList()
            Return myView
        Catch ex As Exception
            Return Me
        End Try
    End Function
    ''' <summary>
    ''' A box with zero or negative width or height gives an unclipped duplicate. Otherwise the box
    ''' becomes a rectangle and then a polygon, so all three overloads end in the polygon version.
    ''' </summary>
    Public Function GetClip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) As sView2D
        If inBounds.Width > 0.0 And inBounds.Height > 0.0 Then
            Dim myRect As cRectangle2D = inBounds.ToRectangle
            Return GetClip(myRect, inRetain)
        Else
            Return Me.Duplicate
        End If
    End Function
    Public Function GetClip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) As sView2D
        Dim myPg As New cPolygon2D(inRect)
        Return GetClip(myPg, inRetain)
    End Function
    ''' <summary>
    ''' Works on a duplicate, so this view is left unchanged. Only the copy's lines and areas are
    ''' clipped; every other collection is carried over whole, and inRetain is passed through as
    ''' given.
    ''' </summary>
    Public Function GetClip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) As sView2D
        Dim myV2 As sView2D = Me.Duplicate
        myV2.Lines.Clip(inPg, inRetain)
        myV2.Areas.Clip(inPg, inRetain)
        Return myV2
    End Function
    ''' <summary>
    ''' Turns every registered entity off, then turns it back on when its DisplayTag equals one of
    ''' the layer names. Names are read from index 1 up to the upper bound, so inLayers(0) is never
    ''' compared. Example: with inLayers = {"", "Beams", "Text"}, an entity tagged "Beams" stays
    ''' alive and one tagged "Dims" is hidden. Each changed entity is stored back with SetItem.
    ''' </summary>
    Public Function SetAliveForLayers(ByVal inLayers() As String) As Boolean
        Dim myNL As Integer = inLayers.GetUpperBound(0)
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myE As iGraphicEntity2D = Entities(myI).Item(myJ)
                    myE.IsAlive = False
                    For myK = 1 To myNL
                        If Entities(myI).Item(myJ).DisplayTag = inLayers(myK) Then
                            myE.IsAlive = True
                            Exit For
                        End If
                    Next
                    Entities(myI).SetItem(myJ, myE)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Same pattern as SetAliveForLayers, but it compares each entity's EntityType, again starting
    ''' at index 1 of inTypes. An entity whose type is not listed ends up not alive.
    ''' </summary>
    Public Function SetAliveForEntityTypes(ByVal inTypes() As String) As Boolean
        Dim myNL As Integer = inTypes.GetUpperBound(0)
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myE As iGraphicEntity2D = Entities(myI).Item(myJ)
                    myE.IsAlive = False
                    For myK = 1 To myNL
                        If Entities(myI).Item(myJ).EntityType = inTypes(myK) Then
                            myE.IsAlive = True
                            Exit For
                        End If
                    Next
                    Entities(myI).SetItem(myJ, myE)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Copies each registered entity's Tag into its DisplayTag, so that styling by display tag, as
    ''' in AssignDrawPropertiesFromViewOpts, then keys off the Tag values. Each entity is read,
    ''' changed and stored back with SetItem.
    ''' </summary>
    Public Function AssignEntityTagToDisplayTag() As Boolean
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myE As iGraphicEntity2D = Entities(myI).Item(myJ)
                    myE.DisplayTag = myE.Tag
                    Entities(myI).SetItem(myJ, myE)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' An entity stays alive only if its EntityType is in inTypes and its Tag, not its DisplayTag,
    ''' is in inLayers. Both lists are scanned from index 1. Example: with types {"", "A"} and
    ''' layers {"", "Top"}, a type A entity tagged Top stays alive, while a type A entity tagged Bot
    ''' or a type B entity tagged Top is hidden.
    ''' </summary>
    Public Function SetAliveForLayerAndEntityTypes(ByVal inLayers() As String, ByVal inTypes() As String) As Boolean
        Dim myNT As Integer = inTypes.GetUpperBound(0)
        Dim myNL As Integer = inLayers.GetUpperBound(0)
        Dim myLayerOK As Boolean
        Dim myTypeOK As Boolean
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Entities(myI).Item(myJ).IsAlive = False
                    myLayerOK = False
                    myTypeOK = False
                    For myK = 1 To myNT
                        If Entities(myI).Item(myJ).EntityType = inTypes(myK) Then
                            myTypeOK = True
                            Exit For
                        End If
                    Next
                    For myK = 1 To myNL
                        If Entities(myI).Item(myJ).Tag = inLayers(myK) Then
                            myLayerOK = True
                            Exit For
                        End If
                    Next
                    ' The final state is set on an entity read separately and is stored back with
                    ' SetItem.
                    Dim myE As iGraphicEntity2D = Entities(myI).Item(myJ)
                    myE.IsAlive = myLayerOK And myTypeOK
                    Entities(myI).SetItem(myJ, myE)
                    myTypeOK = Entities(myI).Item(myJ).IsAlive
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Sets IsAlive to inVal only for entities whose DisplayTag equals inDispTag; all others keep
    ''' their current state. Repeated calls can therefore switch several display tags on or off
    ''' independently.
    ''' </summary>
    Public Function SetAliveForDispTag(ByVal inDispTag As String, ByVal inVal As Boolean) As Boolean
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myE As iGraphicEntity2D = Entities(myI).Item(myJ)
                    If myE.DisplayTag = inDispTag Then
                        myE.IsAlive = inVal
                        Entities(myI).SetItem(myJ, myE)
                    End If
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns True only when the view has at least one table and at most one line, one area and
    ''' one polyline. Other collections are not counted. Example: 2 tables, 1 line, 0 areas and 0
    ''' polylines give True, and 2 lines give False.
    ''' </summary>
    Public Function CheckOnlyHasTables() As Boolean
        Dim myNT As Integer = Me.Tables.Count
        If myNT > 0 Then
            Dim myNL As Integer = Me.Lines.Count
            Dim myNA As Integer = Me.Areas.Count
            Dim myNP As Integer = Me.Plines.Count
            If myNL > 1 Or myNA > 1 Or myNP > 1 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

#Region "IO Routines"
    ''' <summary>
    ''' Writes the caption, the scalar settings, the outline, the bounds and then the collections
    ''' inside one XMLTag element. Each child is indented one level deeper than inTabs. Duplicate
    ''' relies on ReadFromXML accepting exactly this output.
    ''' </summary>
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            Caption.WriteToXML(inFile, inTabs + 1)
            ' The units string is stored under the key "cDisplayUnit.eType", not under its field
            ' name.
            .WriteValueLine("cDisplayUnit.eType", UnitsType, inTabs + 1)
            .WriteValueLine("BasicTextH", BasicTextH, inTabs + 1)
            .WriteValueLine("BasicSymbH", BasicSymbH, inTabs + 1)
            .WriteValueLine("BasicLineTh", BasicLineTh, inTabs + 1)
            .WriteValueLine("ScaleX", ScaleX, inTabs + 1)
            .WriteValueLine("ScaleY", ScaleY, inTabs + 1)
            .WriteValueLine("ObjectType", ObjType, inTabs + 1)
            .WriteValueLine("ObjMatType", ObjMatType, inTabs + 1)
            .WriteValueLine("ViewType", ViewType, inTabs + 1)
            .WriteValueLine("BaseViewID", BaseViewID, inTabs + 1)
            .WriteValueLine("MembTag", MembTag, inTabs + 1)
            ' Edited and the pre-edit bounds are written only for edited views, so an unedited
            ' view's file carries neither.
            If Edited Then
                .WriteValueLine("Edited", Edited.ToString, inTabs + 1)
                Me.BoundsPrev.WriteAttributesToXML(inFile, inTabs + 1, "Bounds2DPrev")
            End If
            Me.Outline.WriteAttributesToXML(inFile, inTabs + 1, "Outline")
            Me.Bounds.WriteAttributesToXML(inFile, inTabs + 1, "Bounds2D")
            GridSystems.WriteToXML(inFile, inTabs + 1)
            Points.WriteToXML(inFile, inTabs + 1)
            Lines.WriteToXML(inFile, inTabs + 1)
            Areas.WriteToXML(inFile, inTabs + 1)
            Plines.WriteToXML(inFile, inTabs + 1)
            Annotations.WriteToXML(inFile, inTabs + 1)
            DimLines.WriteToXML(inFile, inTabs + 1)
            RebarCalls.WriteToXML(inFile, inTabs + 1)
            Tables.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Sub
#End Region

#Region "Draw Routings"
    ''' <summary>
    ''' Refreshes Bounds, then returns a copy whose MinY is lowered to make room for the caption
    ''' drawn under the view; Bounds itself keeps its computed value. The allowance is the caption
    ''' text height times a line count, plus 1.6 heights.
    ''' </summary>
    Public Function ComputeBoundsWithCaption(ByVal inBeforeScaling As Boolean) As sBounds2D
        Me.ComputeBounds()
        Dim myBounds As sBounds2D = Me.Bounds
        Try
            Dim myOut As OutputDevices = App.OutputDevice
            Dim myMT As String = Me.Caption.MainDispTag
            Dim mySt As String = Me.Caption.SubDispTag
            If myMT = "" Then myMT = "ViewCaption"
            If mySt = "" Then mySt = "ViewCaptionSub"
            Dim myMTP As sTextProperties = GetTextPropertiesFromViewOpts(myMT, myOut)
            Dim mySTP As sTextProperties = GetTextPropertiesFromViewOpts(mySt, myOut)
            ' No room is added when the caption has no main text, its text size from the view
            ' options is zero or less, or it is hidden. Any exception also returns the plain
            ' bounds.
            If Me.Caption.MainText <> "" And myMTP.Size > 0.0 And Me.Caption.Visible Then
                Dim myNV As Double
                ' The line count is 5 for framing and plan view types when grid systems exist, 3
                ' for other views with grid systems, and 2 when there are no grid systems.
                ' DrawCaption and WriteCaptionToGraphicFile use the same rule.
                If Me.GridSystems.Count > 0 Then
                    Select Case Me.ViewType
                        Case MemberDetViewTypes.Framing.ToString, MemberDetViewTypes.PlanAllBars.ToString, MemberDetViewTypes.PlanAllBarsBot.ToString, _
                            MemberDetViewTypes.PlanAllBarsTop.ToString, MemberDetViewTypes.PlanBot.ToString, MemberDetViewTypes.PlanNoBars.ToString, _
                            MemberDetViewTypes.PlanTop.ToString
                            myNV = 5
                        Case Else
                            myNV = 3
                    End Select
                Else
                    myNV = 2
                End If
                ' Example: a current text size of 0.1 and a property size of 10 give myTH = 0.1.
                ' With 3 lines the allowance is 0.3 + 0.16 = 0.46. With inBeforeScaling and ScaleY
                ' = 2 it becomes 0.92, so a view with MinY 0 returns MinY -0.92.
                Dim myTH As Double = App.CurrentTextSizeInInch * myMTP.Size / 10.0
                Dim myNH As Double = myTH * myNV + myTH * 1.6
                If inBeforeScaling Then myNH *= Me.ScaleY
                myBounds.MinY = Me.Bounds.MinY - myNH
            End If
        Catch
            'do nothing
        End Try
        Return myBounds
    End Function

    ''' <summary>
    ''' Appends the other view's grid systems, points, lines, polylines, areas, annotations, rebar
    ''' calls and dimension lines; its tables and grid lines are not added. Bounds are not
    ''' recomputed here.
    ''' </summary>
    Public Sub Add(ByVal inV2 As sView2D)
        GridSystems.Add(inV2.GridSystems)
        Points.Add(inV2.Points)
        Lines.Add(inV2.Lines)
        Plines.Add(inV2.Plines)
        Areas.Add(inV2.Areas)
        Annotations.Add(inV2.Annotations)
        RebarCalls.Add(inV2.RebarCalls)
        DimLines.Add(inV2.DimLines)
    End Sub
    ''' <summary>
    ''' Shifts the outline, the current and previous bounds, and every registered collection by the
    ''' same offset, so the bounds stay valid without recomputation. Collections not in Entities do
    ''' not move. Move1 repeats these steps for the interface.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        Outline.Move(inDx, inDy)
        Bounds.Move(inDx, inDy)
        BoundsPrev.Move(inDx, inDy)
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).Move(inDx, inDy)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Scales only the registered collections; Outline, Bounds and ScaleX are untouched. Callers
    ''' such as ScaleToFitInRectangle therefore recompute bounds afterwards.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double)
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).Scale(inSx, inSy)
            End If
        Next
    End Sub
    Public Function CopyCurrentStateToPrvious(ByVal inDx As Double, ByVal inDy As Double) As FunctionResponse
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).CopyCurrentToPrevious(inDx, inDy)
            End If
        Next
    End Function
    ''' <summary>
    ''' Pulls edits from inView back into this view. For each dimension line, callout, text box and
    ''' rebar call marked Edited in inView, it finds the item here whose current points match the
    ''' edited item's previous points. It replaces that item with the edited one and shifts it by
    ''' minus the lower-left corner of inView.BoundsPrev. The view-level settings and caption are
    ''' then copied from inView.
    ''' </summary>
    Public Function SynchorizeWithEditedView(ByRef inView As sView2D) As FunctionResponse
        Dim myC, myCM, myDx, myDy As Double
        Dim myND1, myND As Integer
        myND1 = Me.DimLines.Count
        myND = inView.DimLines.Count
        ' Example: if inView.BoundsPrev starts at (12, 4), each copied item is moved by (-12, -4).
        myDx = -inView.BoundsPrev.MinX
        myDy = -inView.BoundsPrev.MinY
        ' The point-match tolerance is one thousandth of inView's average bounds size, never below
        ' 0.01. An average size of 5 gives 0.01, and one of 50 gives 0.05. It is set on the shared
        ' App.Tol for the matching below and reset at the end.
        myC = inView.Bounds.AverageSize / 1000.0
        If myC < 0.01 Then myC = 0.01
        App.Tol.SetPointMerge(myC)
        ' Each edited dimension line replaces at most one dimension line here: the first whose two
        ' end points match its previous end points.
        For myI = 1 To myND
            If inView.DimLines.Item(myI).Edited Then
                For myJ = 1 To myND1
                    If (CompareObjectsMatch(DimLines.DimLines(myJ).Pt1, inView.DimLines(myI).Pt1Prev, False) AndAlso CompareObjectsMatch(DimLines.DimLines(myJ).Pt2, inView.DimLines(myI).Pt2Prev, False)) Then
                        DimLines.DimLines(myJ) = inView.DimLines(myI)
                        DimLines.DimLines(myJ).Move(myDx, myDy)
                        Exit For
                    End If
                Next
            End If
        Next
        myND1 = Me.Annotations.Count
        myND = inView.Annotations.Count
        ' Only annotations whose EntityType is "sCallOut2D" or "sTextBox" are matched, and only
        ' against annotations here of the same type; other edited annotations are ignored. There
        ' is no early exit, so every matching annotation here is replaced.
        For myI = 1 To myND
            If inView.Annotations.Items(myI).Edited Then
                Dim myAT As String = inView.Annotations.Items(myI).EntityType
                If myAT = "sCallOut2D" Then
                    Dim myT0 As cCallOut2D = inView.Annotations.Items(myI)
                    For myJ = 1 To myND1
                        Dim myAT1 As String = Me.Annotations.Items(myJ).EntityType
                        If myAT1 = "sCallOut2D" Then
                            Dim myT01 As cCallOut2D = Me.Annotations.Items(myJ)
                            ' Callouts are matched on their whole point list against the edited
                            ' callout's previous points.
                            If CompareObjectsMatch(myT01.Points, myT0.PtsPrev, False) Then
                                Me.Annotations.Items(myJ) = inView.Annotations.Items(myI)
                                Me.Annotations.Items(myJ).Move(myDx, myDy)
                            End If
                        Else
                        End If
                    Next
                ElseIf (myAT = "sTextBox") Then
                    Dim myT0 As cTextBox = inView.Annotations.Items(myI)
                    For myJ = 1 To myND1
                        Dim myAT1 As String = Me.Annotations.Items(myJ).EntityType
                        If myAT1 = "sTextBox" Then
                            Dim myT01 As cTextBox = Me.Annotations.Items(myJ)
                            ' Text boxes are matched on the reference point alone.
                            If CompareObjectsMatch(myT01.RefPoint, myT0.RefPtPrev, False) Then
                                Me.Annotations.Items(myJ) = inView.Annotations.Items(myI)
                                Me.Annotations.Items(myJ).Move(myDx, myDy)
                            End If
                        Else
                        End If
                    Next
                Else
                End If
            End If
        Next
        myND1 = Me.RebarCalls.Count
        myND = inView.RebarCalls.Count
        ' Rebar calls are matched on their callout points. On a match the callout, lines and dots
        ' are copied over separately, and the first match ends the search.
        For myI = 1 To myND
            If inView.RebarCalls.Items(myI).CallOut.Edited Then
                For myJ = 1 To myND1
                    If CompareObjectsMatch(RebarCalls.Items(myJ).CallOut.Points, inView.RebarCalls.Items(myI).CallOut.PtsPrev, False) Then
                        RebarCalls.Items(myJ).CallOut = inView.RebarCalls.Items(myI).CallOut
                        RebarCalls.Items(myJ).Lines = inView.RebarCalls.Items(myI).Lines
                        RebarCalls.Items(myJ).Dots = inView.RebarCalls.Items(myI).Dots
                        RebarCalls.Items(myJ).Move(myDx, myDy)
                        Exit For
                    End If
                Next
            End If
        Next
        ' These view-level values are taken from inView whether or not any item matched.
        Me.ViewType = inView.ViewType
        Me.ObjType = inView.ObjType
        Me.ObjMatType = inView.ObjMatType
        Me.BasicLineTh = inView.BasicLineTh
        Me.BasicSymbH = inView.BasicSymbH
        Me.BasicTextH = inView.BasicTextH
        Me.Caption = inView.Caption
        Me.MembTag = inView.MembTag
        Me.ScaleX = inView.ScaleX
        Me.ScaleY = inView.ScaleY
        Me.Tag = inView.Tag
        App.Tol.ReSetPointMerge()
    End Function
    ''' <summary>
    ''' Gives every registered entity that has a display tag the draw and text styles stored under
    ''' the Ghost view item name. Entities with an empty display tag keep their styles.
    ''' </summary>
    Public Function AssignGhostProperties() As Boolean
        Dim myN As String = ViewItemTypes.Ghost.ToString
        Dim myOut As OutputDevices = App.OutputDevice
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myDN As String = Entities(myI).Item(myJ).DisplayTag
                    If myDN <> "" Then
                        Entities(myI).SetItemDrawProperties(myJ, GetDrawPropertiesFromViewOpts(myN, myOut))
                        Entities(myI).SetItemTextProperties(myJ, GetTextPropertiesFromViewOpts(myN, myOut))
                    End If
                Next
            End If
        Next
        'assign to all the annotaitons
        With Me.RebarCalls
            ' Each rebar call with a display tag also has its polylines, callout and dots restyled
            ' with the Ghost draw properties, and its callout gets the Ghost text properties.
            Dim myCnt As Integer = .Count
            For myI = 1 To myCnt
                Dim myDN As String = .Items(myI).DisplayTag
                If myDN <> "" Then
                    With .Items(myI).Lines
                        Dim myCnt1 As Integer = .Count
                        For myJ = 1 To myCnt1
                            .PLines(myJ).DrawProps = GetDrawPropertiesFromViewOpts(myN, myOut)
                        Next
                    End With
                    .Items(myI).CallOut.DrawProperties = GetDrawPropertiesFromViewOpts(myN, myOut)
                    .Items(myI).CallOut.TextProperties = GetTextPropertiesFromViewOpts(myN, myOut)
                    With .Items(myI).Dots
                        Dim myCnt1 As Integer = .Count
                        For myJ = 1 To myCnt1
                            .Points(myJ).DrawProps = GetDrawPropertiesFromViewOpts(myN, myOut)
                        Next
                    End With
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Looks up draw properties and both arrow heads for each registered entity by its own
    ''' DisplayTag, for the current output device. Entities with an empty display tag are left
    ''' alone.
    ''' </summary>
    Public Function AssignDrawPropertiesFromViewOpts() As Boolean
        Dim myOut As OutputDevices = App.OutputDevice
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myDN As String = Entities(myI).Item(myJ).DisplayTag
                    If myDN <> "" Then
                        Dim myDP As sArrowHead = GetArrow1PropsFromViewOpts(myDN)
                        Dim myDP2 As sArrowHead = GetArrow2PropsFromViewOpts(myDN)
                        Entities(myI).SetItemDrawProperties(myJ, GetDrawPropertiesFromViewOpts(myDN, myOut))
                        Entities(myI).SetItemArrowProperties(myJ, myDP, myDP2)
                    End If
                Next
            End If
        Next
        'assign to all the annotaitons
        With Me.RebarCalls
            Dim myCnt As Integer = .Count
            For myI = 1 To myCnt
                ' Inside rebar calls, polylines and dots are styled by their own display tags. The
                ' callout takes draw properties from its own tag but arrow heads from the rebar
                ' call's tag, held in myDN.
                Dim myDN As String = RebarCalls.Item(myI).DisplayTag
                With .Items(myI).Lines
                    Dim myCnt1 As Integer = .Count
                    For myJ = 1 To myCnt1
                        If .PLines(myJ).DispTag <> "" Then .PLines(myJ).DrawProps = GetDrawPropertiesFromViewOpts(.PLines(myJ).DispTag, myOut)
                    Next
                End With
                If .Items(myI).CallOut.DisplayTag <> "" Then
                    .Items(myI).CallOut.DrawProperties = GetDrawPropertiesFromViewOpts(.Items(myI).CallOut.DisplayTag, myOut)
                    .Items(myI).CallOut.ArrowStart = GetArrow1PropsFromViewOpts(myDN)
                    .Items(myI).CallOut.ArrowEnd = GetArrow2PropsFromViewOpts(myDN)
                End If
                With .Items(myI).Dots
                    Dim myCnt1 As Integer = .Count
                    For myJ = 1 To myCnt1
                        If .Points(myJ).DispTag <> "" Then .Points(myJ).DrawProps = GetDrawPropertiesFromViewOpts(.Points(myJ).DispTag, myOut)
                    Next
                End With
            Next
        End With
    End Function
    ''' <summary>
    ''' Looks up text properties by each registered entity's DisplayTag, and inside rebar calls by
    ''' each polyline's, callout's and dot's own tag. Empty tags are skipped.
    ''' </summary>
    Public Function AssignTextPropertiesFromViewOpts() As Boolean
        Dim myOut As OutputDevices = App.OutputDevice
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Dim myCnt As Integer = Entities(myI).Count
                For myJ = 1 To myCnt
                    Dim myDN As String = Entities(myI).Item(myJ).DisplayTag
                    If myDN <> "" Then
                        Entities(myI).SetItemTextProperties(myJ, GetTextPropertiesFromViewOpts(myDN, myOut))
                    End If
                Next
            End If
        Next
        'assign to all the annotaitons
        With Me.RebarCalls
            Dim myCnt As Integer = .Count
            For myI = 1 To myCnt
                With .Items(myI).Lines
                    Dim myCnt1 As Integer = .Count
                    For myJ = 1 To myCnt1
                        If .PLines(myJ).DispTag <> "" Then .PLines(myJ).TextProperties = GetTextPropertiesFromViewOpts(.PLines(myJ).DispTag, myOut)
                    Next
                End With
                If .Items(myI).CallOut.DisplayTag <> "" Then
                    .Items(myI).CallOut.TextProperties = GetTextPropertiesFromViewOpts(.Items(myI).CallOut.DisplayTag, myOut)
                End If
                With .Items(myI).Dots
                    Dim myCnt1 As Integer = .Count
                    For myJ = 1 To myCnt1
                        If .Points(myJ).DispTag <> "" Then .Points(myJ).TextProperties = GetTextPropertiesFromViewOpts(.Points(myJ).DispTag, myOut)
                    Next
                End With
            Next
        End With
    End Function
    ''' <summary>
    ''' Publishes ScaleX as the application's current draw scale before anything is drawn, so
    ''' drawing code that reads App.CurrentDrawScale sees this view's scale. The caption is drawn
    ''' last, on top of the entities.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        App.CurrentDrawScale = ScaleX
        Select Case DrawObjectMode
            Case GraphicObjectsDrawModes.OutlineOnly
                Me.Outline.Draw2D(inPaper, inViewer)
                Me.DrawCaption(inPaper, inViewer)
            Case Else
                ' Slots are drawn in EntTypes order, and empty slots are skipped.
                For myI = 0 To myNEnts
                    If Not Entities(myI) Is Nothing Then
                        Entities(myI).Draw2D(inPaper, inViewer)
                    End If
                Next
                DrawCaption(inPaper, inViewer)
        End Select
    End Function

    ''' <summary>
    ''' Draws the caption in device coordinates, below Bounds.MinY by the line count times the main
    ''' text height. It draws the main text indented past a short lead segment, an underline
    ''' reaching to the wider of the view and the text, and an optional sub-text below. Any
    ''' exception stops the drawing silently.
    ''' </summary>
    Private Function DrawCaption(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Try
            Dim myOut As OutputDevices = App.OutputDevice
            Dim myMT As String = Me.Caption.MainDispTag
            Dim mySt As String = Me.Caption.SubDispTag
            If myMT = "" Then myMT = "ViewCaption"
            If mySt = "" Then mySt = "ViewCaptionSub"
            Dim myMTP As sTextProperties = GetTextPropertiesFromViewOpts(myMT, myOut)
            Dim mySTP As sTextProperties = GetTextPropertiesFromViewOpts(mySt, myOut)
            If Me.Caption.MainText <> "" And myMTP.Size > 0.0 And Caption.Visible Then
                Dim myNV As Double
                If Me.GridSystems.Count > 0 Then
                    Select Case Me.ViewType
                        Case MemberDetViewTypes.Framing.ToString, MemberDetViewTypes.PlanAllBars.ToString, MemberDetViewTypes.PlanAllBarsBot.ToString, _
                            MemberDetViewTypes.PlanAllBarsTop.ToString, MemberDetViewTypes.PlanBot.ToString, MemberDetViewTypes.PlanNoBars.ToString, _
                            MemberDetViewTypes.PlanTop.ToString
                            myNV = 5
                        Case Else
                            myNV = 3
                    End Select
                Else
                    myNV = 2
                End If
                Dim myBounds As New sBounds2D
                'write the main caption
                Dim myDimH As Double = myMTP.GetTextHeight
                Dim myCapStr As String = Me.Caption.MainText
                Dim myX1 As Single = inViewer.ProjectedToDeviceX(Me.Bounds.MinX)
                Dim myX2 As Single = inViewer.ProjectedToDeviceX(Me.Bounds.MaxX)
                Dim myY1 As Single = inViewer.ProjectedToDeviceY(Me.Bounds.MinY - (myDimH * myNV))
                Dim myFont As System.Drawing.Font = myMTP.GetFont
                Dim myBrush As System.Drawing.Brush = myMTP.GetBrush
                Dim myPen As System.Drawing.Pen = myMTP.GetPen
                If myMTP.AllCaps Then myCapStr = myCapStr.ToUpper
                Dim mySize As SizeF = inPaper.MeasureString(myCapStr, myFont)
                ' The indent is 1.6 measured text heights, and the text starts a further 0.2
                ' indents to the right. Example: a text height of 10 pixels gives a 16-pixel
                ' indent and text 19.2 pixels past the view's left edge.
                Dim myX As Single = mySize.Height * 1.6
                myX1 = myX1 + myX
                Dim myPt As New PointF(myX1 + myX * 0.2, myY1)
                inPaper.DrawString(myCapStr, myFont, myBrush, myPt)
                myBounds.MinX = myX1
                myBounds.MaxX = myX1 + mySize.Width
                myBounds.MaxY = myY1
                ' The underline sits one measured height below the text's drawing origin and runs
                ' from the indent to the far end. The lead segment then fills the indent.
                myY1 = myY1 + mySize.Height
                myX2 = Math.Max(myX2, (myX1 + mySize.Width))
                inPaper.DrawLine(myPen, myX1, myY1, myX2, myY1)
                myX1 -= myX
                inPaper.DrawLine(myPen, myX1, myY1, myX1 + myX, myY1)
                myBounds.MinY = myY1
                myBounds.MinX = myX1
                'Draw the scale factor if required
                Dim myStr As String = Caption.SubText
                ' A sub-text of "<Skip>" suppresses the second line, and an empty one is replaced
                ' by the drawing scale formatted from ScaleX. The sub-text is drawn 1.25 of its
                ' own heights below the underline.
                If myStr <> "<Skip>" Then
                    If myStr = "" Then myStr = FormatDrawingScale(Me.ScaleX)
                    If myStr <> "" Then
                        If mySTP.AllCaps Then myStr = myStr.ToUpper
                        ' The main font is disposed before the sub-text font replaces it, because
                        ' the final Dispose reaches only the font held last.
                        myFont.Dispose()
                        myFont = mySTP.GetFont
                        mySize = inPaper.MeasureString(myStr, myFont)
                        myY1 = myY1 + (mySize.Height * 1.25)
                        myX1 += myX
                        myPt = New PointF(myX1 + myX * 0.2, myY1)
                        inPaper.DrawString(myStr, myFont, myBrush, myPt)
                        myBounds.MinY = myY1
                    End If
                End If
                myPen.Dispose()
                myBrush.Dispose()
                myFont.Dispose()
                ' Caption bounds are converted back to projected coordinates only on the first
                ' draw. MainBoundsUpdated keeps later draws from overwriting them.
                If Not Me.Caption.MainBoundsUpdated Then
                    Me.Caption.Bounds.MinX = inViewer.DeviceToProjectedX(myBounds.MinX)
                    Me.Caption.Bounds.MinY = inViewer.DeviceToProjectedY(myBounds.MinY)
                    Me.Caption.Bounds.MaxX = inViewer.DeviceToProjectedX(myBounds.MaxX)
                    Me.Caption.Bounds.MaxY = inViewer.DeviceToProjectedY(myBounds.MaxY)
                    myBounds = Me.Caption.Bounds
                    Me.Caption.MainBoundsUpdated = True
                End If
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the steps in dependency order. Invalid lines and areas are removed, the collections are
    ''' registered in Entities, and bounds are computed. Draw and text properties are assigned last,
    ''' because that assignment reaches only registered collections.
    ''' </summary>
    Public Sub FinalizeView()
        Me.Lines.RemoveInvalid()
        Me.Areas.RemoveInvalid()
        Me.UpdateEntitiesList()
        Me.ComputeBounds()
        Me.AssignDrawPropertiesFromViewOpts()
        Me.AssignTextPropertiesFromViewOpts()
    End Sub
    ''' <summary>
    ''' Fills nine of the ten slots with the current collection fields; the GridLines slot is not
    ''' filled. Call this again whenever a collection field is replaced.
    ''' </summary>
    Public Sub UpdateEntitiesList()
        Me.Entities(EntTypes.Points) = Me.Points
        Me.Entities(EntTypes.Lines) = Me.Lines
        Me.Entities(EntTypes.Areas) = Me.Areas
        Me.Entities(EntTypes.PLines) = Me.Plines
        Me.Entities(EntTypes.DimLines) = Me.DimLines
        Me.Entities(EntTypes.Tables) = Me.Tables
        Me.Entities(EntTypes.Annotations) = Me.Annotations
        Me.Entities(EntTypes.GridSystems) = Me.GridSystems
        Me.Entities(EntTypes.RebarCalls) = Me.RebarCalls
    End Sub
    ''' <summary>
    ''' Rotates by minus the line's angle, then moves by the line's first point.
    ''' AlignFromLineToOrigin applies the opposite move and rotation in reverse order, so each
    ''' undoes the other. Only registered collections rotate, while Move also shifts Outline and the
    ''' bounds.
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
    ''' Writes every registered collection in slot order, then the caption.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).WriteToGraphicFile(inGRF)
            End If
        Next
        Me.WriteCaptionToGraphicFile(inGRF)
    End Function
    ''' <summary>
    ''' Writes the caption as graphic-file entities in projected coordinates, using the same line
    ''' count rule as DrawCaption. Text is left and bottom aligned. The lines and the circle take
    ''' draw properties from the sub-caption's display tag.
    ''' </summary>
    Private Function WriteCaptionToGraphicFile(ByVal inGRF As cGraphicFileWriter) As Boolean
        Try
            Dim myOut As OutputDevices = App.OutputDevice
            Dim myMT As String = Me.Caption.MainDispTag
            Dim mySt As String = Me.Caption.SubDispTag
            If myMT = "" Then myMT = "ViewCaption"
            If mySt = "" Then mySt = "ViewCaptionSub"
            Dim myMTP As sTextProperties = GetTextPropertiesFromViewOpts(myMT, myOut)
            Dim mySTP As sTextProperties = GetTextPropertiesFromViewOpts(mySt, myOut)
            Dim myD2P As sDrawProperties = GetDrawPropertiesFromViewOpts(mySt, myOut)
            myMTP.HAlign = HorAlignTypes.Left
            mySTP.HAlign = HorAlignTypes.Left
            myMTP.VAlign = VerAlignTypes.Bot
            mySTP.VAlign = VerAlignTypes.Bot
            If Me.Caption.MainText <> "" And myMTP.Size > 0.0 And Me.Caption.Visible Then
                Dim myNV As Double
                If Me.GridSystems.Count > 0 Then
                    Select Case Me.ViewType
                        Case MemberDetViewTypes.Framing.ToString, MemberDetViewTypes.PlanAllBars.ToString, MemberDetViewTypes.PlanAllBarsBot.ToString, _
                            MemberDetViewTypes.PlanAllBarsTop.ToString, MemberDetViewTypes.PlanBot.ToString, MemberDetViewTypes.PlanNoBars.ToString, _
                            MemberDetViewTypes.PlanTop.ToString
                            myNV = 5
                        Case Else
                            myNV = 3
                    End Select
                Else
                    myNV = 2
                End If
                Dim myBounds As New sBounds2D
                Dim myCapStr As String = Me.Caption.MainText
                Dim myStrH As Double = myMTP.GetTextHeight
                ' The text width is estimated as text height times character count, so a
                ' 12-character caption at height 0.1 counts as 1.2 wide.
                Dim myStrW As Double = myStrH * myCapStr.Length
                Dim myX1 As Double = Me.Bounds.MinX
                Dim myX2 As Double = Me.Bounds.MaxX
                ' Example: a text height of 0.1 with 3 lines puts the caption baseline at
                ' Bounds.MinY - 0.3. The indent is 0.16, the underline lies 0.01 lower, and the
                ' lead circle has radius 0.08, centred on the lead segment.
                Dim myY6 As Double = Me.Bounds.MinY - (myStrH * myNV)
                If myMTP.AllCaps Then myCapStr = myCapStr.ToUpper
                Dim myX As Double = myStrH * 1.6
                myX1 = myX1 + myX
                Dim myPt As New sPoint2D(myX1 + myX * 0.2, myY6)
                Dim myTxt As New cTextBox(myCapStr, myPt, 0.0, False)
                myTxt.TextProps = myMTP
                inGRF.WriteTextBox2D(myTxt)
                myBounds.MinX = myX1
                myBounds.MaxX = myX1 + myStrW
                myBounds.MaxY = myY6
                myY6 = myY6 - myStrH * 0.1
                myX2 = Math.Max(myX2, (myX1 + myStrW))
                Dim myL As New cLine2D(myX1, myY6, myX2, myY6)
                myL.DrawProps = myD2P
                inGRF.WriteLine2D(myL)
                'Draw the circle
                myX1 -= myX
                myL = New cLine2D(myX1, myY6, myX1 + myX, myY6)
                myL.DrawProps = myD2P
                inGRF.WriteLine2D(myL)
                inGRF.WriteCircle2D(New sPoint2D(myX1 + myX / 2.0, myY6), myX / 2.0, myD2P)
                myBounds.MinY = myY6
                myBounds.MinX = myX1
                'Draw the scale factor if required
                Dim myStr As String = Caption.SubText
                ' The sub-text rules match DrawCaption, but here the sub-text is placed 1.25 main
                ' text heights lower by subtracting from y.
                If myStr <> "<Skip>" Then
                    If myStr = "" Then myStr = FormatDrawingScale(Me.ScaleX)
                    If myStr <> "" Then
                        If mySTP.AllCaps Then myStr = myStr.ToUpper
                        Dim myTexHt As Double = myMTP.GetTextHeight
                        Dim myMTW As Double = myStrH * myCapStr.Length
                        myY6 = myY6 - (myTexHt * 1.25)
                        myX1 += myX
                        myPt = New sPoint2D(myX1 + myX * 0.2, myY6)
                        myTxt = New cTextBox(myStr, myPt, 0.0, False)
                        myTxt.TextProps = mySTP
                        inGRF.WriteTextBox2D(myTxt)
                        myBounds.MinY = myY6
                    End If
                End If
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Function

#End Region

#Region "Analysis Routines"
    ''' <summary>
    ''' Returns a new collection holding the view's lines plus the lines that GetLines returns for
    ''' its areas and polylines, for use in snapping.
    ''' </summary>
    Public Function GetSnapLines() As cLines2D
        Dim myL As New cLines2D
        myL.Add(Me.Lines)
        myL.Add(Me.Areas.GetLines)
        myL.Add(Me.Plines.GetLines)
        Return myL
    End Function
    ''' <summary>
    ''' Returns the view's points plus the points that each of the lines, areas and polylines
    ''' collections yields from its own GetUniquePoints.
    ''' </summary>
    Public Function GetSnapPoints() As cPoints2D
        Dim myP As New cPoints2D(0)
        myP.Add(Me.Points)
        myP.Add(Me.Lines.GetUniquePoints)
        myP.Add(Me.Areas.GetUniquePoints)
        myP.Add(Me.Plines.GetUniquePoints)
        Return myP
    End Function
#End Region

#Region "Implementation of iGraphicEntity2D"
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
    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub
    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
        End Get
        Set(ByVal Value As String)

        End Set
    End Property
    Public Sub Draw2D1(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
 
    End Sub
    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get

        End Get
        Set(ByVal Value As sDrawProperties)

        End Set
    End Property
    Private Property Edited1() As Boolean Implements iGraphicEntity2D.Edited
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType

    End Function
    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub
    Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function
    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    Public Sub Move1(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Me.Outline.Move(inDx, inDy)
        Me.Bounds.Move(inDx, inDy)
        Me.BoundsPrev.Move(inDx, inDy)
        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).Move(inDx, inDy)
            End If
        Next
    End Sub
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function
    ''' <summary>
    ''' Forwards the interface call to the structure's own ReadFromXML.
    ''' </summary>
    Private Sub ReadFromXML1(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
        Me.ReadFromXML(inFile, inEndTag)
    End Sub
    ''' <summary>
    ''' Rotates every registered collection by inAngle. Outline and the bounds are not rotated, so
    ''' recompute bounds afterwards when they are needed.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate

        For myI = 0 To myNEnts
            If Not Entities(myI) Is Nothing Then
                Entities(myI).Rotate(inAngle)
            End If
        Next
    End Sub
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub
    Public Sub Scale1(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
    End Sub
    ''' <summary>
    ''' Moves the view's lower-left corner to the origin, scales the view to the rectangle and moves
    ''' it into place, recomputing bounds at each stage. Keeping the aspect uses the smaller of the
    ''' two ratios and centres the view in the leftover space; otherwise each axis gets its own
    ''' ratio.
    ''' </summary>
    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
        'Bring it back to local point
        Me.ComputeBounds()
        Me.Move(-Me.Bounds.MinX, -Me.Bounds.MinY)
        Me.ComputeBounds()
        Dim myDx, myDy As Double
        Dim mySx, mySy As Double
        Dim myH As Double = Bounds.Height
        Dim myW As Double = Bounds.Width
        If inKeepAspect Then
            ' Example: a 5 by 1 view fitted into a 10 by 4 rectangle at (2, 3) gives ratios 2 and
            ' 4, so both scales are 2. The scaled 10 by 2 view is centred with offsets 0 and 1,
            ' then moved by (2, 4).
            Dim mySX2 As Double = inRect.Width / myW
            Dim mySY2 As Double = inRect.Height / myH
            If mySX2 < mySY2 Then
                mySx = mySX2
                mySy = mySX2
            Else
                mySx = mySY2
                mySy = mySY2
            End If
            myDx = 0.5 * (inRect.Width - myW * mySx)
            myDy = 0.5 * (inRect.Height - myH * mySy)
        Else
            mySx = inRect.Width / myW
            mySy = inRect.Height / myH
            ' After the earlier shift the bounds start at the origin, so this offset is near zero
            ' and the view lands on the rectangle's corner.
            myDx = -Me.Bounds.MinX
            myDy = -Me.Bounds.MinY
        End If
        myDx += inRect.X1
        myDy += inRect.Y1
        Me.Scale(mySx, mySy)
        ' Records the horizontal factor applied, which Draw2D and the default caption scale text
        ' then use.
        Me.ScaleX = mySx
        Me.Move(myDx, myDy)
        Me.ComputeBounds()
    End Sub
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
    End Function
    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
    End Function
    Private Property Tag1() As String Implements iGraphicEntity2D.Tag
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property
    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get

        End Get
        Set(ByVal Value As sTextProperties)

        End Set
    End Property
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

    End Sub
    Public Function WriteToGraphicFile1(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

    End Function
    ''' <summary>
    ''' Forwards the interface call to the structure's own WriteToXML.
    ''' </summary>
    Private Sub WriteToXML1(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
        Me.WriteToXML(inFile, inTabs)
    End Sub
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

    End Function

#End Region

End Structure
End Namespace
