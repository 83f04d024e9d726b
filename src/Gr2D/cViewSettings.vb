Option Explicit On

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Items is used 1-based: slot 0 is never read by the loops here, and Count is the upper bound, so
''' a list with three options has Items(0..3).
''' </summary>
<cClassIDAttribute("99e25892-d3b7-4943-8012-a0865dc1bb8c")> Public Class cViewOptions
  Public IDName As String
  Public Caption As String
  Public Items() As sViewOption
  Public XMLTag As String
  Public Tag As String

  ''' <summary>
  ''' inCount usable slots, 1 to inCount, plus the unused slot 0.
  ''' </summary>
  Public Sub New(ByVal inCount As Integer)
    ReDim Items(inCount)
  End Sub
  '-------------------------------------------------------------------------------
  'Purpose - Stores the Visible and DrawasBlock setting as stored in inFile between
  '          tags <ViewOptions> and inEndTag (which is usually </ViewOptions>)
  '         Only those option that are in the original packaged Items list are read in
  '          as individual ViewOptions Lists may be a subset of the master list
  '         Note - Caption and other list properties should be set in advance of calling this routine.
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
    Dim i As Integer
    ' InList starts with 110 slots and grows 10 at a time, so any number of ViewOption entries
    ' fits.
    Dim nMax As Integer = 110
    Dim InList(nMax) As sViewOption
    Dim ReadEditedOnly As Boolean = False
    'Try Reading
    Do While inFile.EOF = False
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "IDName"
          IDName = inFile.ValString
        Case "Caption"
          Caption = inFile.ValString
        Case "OnlyEdited"
          ReadEditedOnly = inFile.ValBool
        Case "ViewOption"
          ' Entries are counted from 1 so that InList keeps the same 1-based layout as Items.
          i += 1
          If i > nMax Then
            nMax += 10
            ReDim Preserve InList(nMax)
          End If
          InList(i).ReadFromXML(inFile, "/ViewOption")
        ' Reading stops at either inEndTag or the closing tag of XMLTag. If the file ends before
        ' either one, Items is left unchanged.
        Case inEndTag, "/" & XMLTag
          ReDim Preserve InList(i)
          ' In an OnlyEdited list, each entry overwrites the first Items entry with the same
          ' DispTag. Entries with no match are dropped, so Items must already hold the full list
          ' before this is called.
          If ReadEditedOnly Then
            Dim j As Integer
            Dim k As Integer
            'Loop through InList and Set the Visible and Drawasblock based on those defined in Items being on this list
            For j = 1 To i
              For k = 1 To Count()
                If InList(j).DispTag = Items(k).DispTag Then
                  Items(k) = InList(j)
                  Exit For
                End If
              Next k
            Next j
          Else
            'Just copy the entire InList over
            Items = InList
          End If
          Exit Sub
      End Select
    Loop
  End Sub

  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inOnlyEdited As Boolean) As Boolean

    ' A blank XMLTag is set to "ViewOptions" here, so it stays set on the object after the write.
    If XMLTag = "" Then
      XMLTag = "ViewOptions"
    End If
    inFile.WriteNodeStart(XMLTag, inTabs)
    inFile.WriteValueLine("IDName", IDName, inTabs + 1)
    inFile.WriteValueLine("Caption", Caption, inTabs + 1)
    ' This output only makes sense to a reader whose Items already holds the full list, because
    ' ReadFromXML merges it by DispTag.
    If inOnlyEdited Then
      inFile.WriteValueLine("OnlyEdited", "True", inTabs + 1)
      Dim i As Integer
      For i = 1 To Count()
        If Items(i).Edited Then
          Items(i).WriteToXML(inFile, inTabs + 1)
        End If
      Next i
    Else
      'Write everything out
      Dim i As Integer
      For i = 1 To Count()
        Items(i).WriteToXML(inFile, inTabs + 1)
      Next
    End If
    inFile.WriteNodeEnd(XMLTag, inTabs)
    Return True

  End Function


  Default Public Property Visible(ByVal inDispTag As String) As Boolean
    Get
      Dim i As Integer
      For i = 1 To Items.GetUpperBound(0)
        If Items(i).DispTag = inDispTag Then
          ' True if either flag is set. An unknown DispTag returns False.
          Return Items(i).Visible Or Items(i).DrawProps.Visible
        End If
      Next i
    End Get
    Set(value As Boolean)
      Dim i As Integer
      ' Every item with this DispTag is updated, not only the first.
      For i = 1 To Items.GetUpperBound(0)
        If Items(i).DispTag = inDispTag Then
          'Include Draw, Print and Text Props
          Items(i).Visible = value
          Items(i).DrawProps.Visible = value
          Items(i).TextDraw.Visible = value
          Items(i).TextPrint.Visible = value
          Items(i).PrintProps.Visible = value
        End If
      Next i

    End Set
  End Property

  ''' <summary>
  '''  Returns item a given index number
  ''' </summary>
  ''' <param name="Index"></param>
  ''' <value></value>
  ''' <returns>
  '''  sViewOption or Null
  ''' </returns>
  ''' <remarks></remarks>
  Public Property Item(ByVal Index As Integer) As sViewOption
    Get
      ' Index 0 and out-of-range indexes return a default sViewOption rather than throwing.
      If Index >= 0 And Index <= Count() Then
        Return Items(Index)
      End If
    End Get
    Set(ByVal Value As sViewOption)
      If Index >= 0 And Index <= Count() Then
        Items(Index) = Value
      ElseIf Index >= 0 Then
        ReDim Preserve Items(Index)
        Items(Index) = Value
      End If
    End Set
  End Property

  ''' <summary>
  '''  Add's lists to this item
  ''' </summary>
  ''' <param name="inOpts"></param>
  ''' <remarks></remarks>
  Public Sub Add(ByVal inOpts As cViewOptions)
    Dim lc As Integer = Count()
    Dim inCount As Integer = inOpts.Count
    ' The items of inOpts are appended after the existing ones. For example, 3 plus 2 gives
    ' Items(1..5).
    ReDim Preserve Items(lc + inCount)
    Dim i As Integer
    For i = 1 To inCount
      Items(lc + i) = inOpts.Item(i)
    Next

  End Sub

  Public Function Duplicate() As cViewOptions
    Dim nCount As Integer = Count()
    ' XMLTag and Tag are not copied.
    Duplicate = New cViewOptions(nCount)
    Duplicate.Caption = Caption
    Duplicate.IDName = IDName
    Dim i As Integer
    For i = 1 To nCount
      Duplicate.Items(i) = Items(i)
    Next
  End Function

  ''' <summary>
  ''' Returns the number of items in the collection
  ''' </summary>
  ''' <returns>Integer</returns>
  ''' <remarks></remarks>
  Public Function Count() As Integer
    If Items Is Nothing Then
      ' Creating a single slot lets callers loop 1 To Count without a Nothing check, and an empty
      ' list counts 0.
      ReDim Items(0)
    End If
    Count = Items.GetUpperBound(0)
  End Function

  ''' <summary>
  ''' Returns the first item in list with the specified display name
  ''' </summary>
  ''' <param name="inTag"></param>
  ''' <returns>sViewOption or Null</returns>
  ''' <remarks></remarks>
  Public Function FindForDispTag(inTag As String) As sViewOption
    ' Returns a default sViewOption when no item matches.
    Dim nMax As Integer = Count()
    Dim i As Integer
    For i = 1 To nMax
      If Items(i).DispTag = inTag Then
        Return Items(i)
      End If
    Next
  End Function

  ''' <summary>
  '''   Returns the list of available Category Caption Names
  ''' </summary>
  ''' <returns>Array of Strings</returns>
  ''' <remarks></remarks>
  Public Function GetCategoryList() As String()
    ' 1-based, so slot 0 stays Nothing.
    Dim InList(8) As String
    InList(4) = "Beams"
    InList(5) = "Columns"
    InList(7) = "Footings"
    InList(1) = "General"
    InList(2) = "Slab/Mat Plans"
    InList(3) = "Slab/Mat Sections"
    InList(8) = "Tables"
    InList(6) = "Walls"
    Return InList
  End Function

  ''' <summary>
  '''      Returns a sSelectableList of Options for Category inCat
  ''' </summary>
  ''' <param name="inCat">ObjViewCategories</param>
  ''' <returns>sSelectableList</returns>
  ''' <remarks></remarks>
  Public Function GetOptionsForCategory(ByVal inCat As ObjViewCategories, Optional inSort As Boolean = True) As sSelectableList
    Dim nCount As Integer = Count()
    Dim j As Integer = 0
    GetOptionsForCategory = New sSelectableList
    Dim i As Integer
    Dim SItem As sSelectableItem
    For i = 1 To nCount
      If Items(i).Category = inCat Then
        ' The value is the item's index in Items, so a selection can still be mapped back after
        ' sorting.
        SItem = New sSelectableItem(Items(i).Caption, True, i.ToString)
        GetOptionsForCategory.Add(SItem)
      End If
    Next i
    If inSort Then
      'Sort by name
      Dim InList() As String = GetOptionsForCategory.Values(False)
      nCount = GetOptionsForCategory.Count
      ' Sorts nCount entries from index 1, reordering Items in step with the caption keys. Slot 0
      ' is not touched.
      Array.Sort(InList, GetOptionsForCategory.Items, 1, nCount)
    End If
  End Function

End Class

<cClassIDAttribute("7cf9176e-940c-49f7-8131-b36a5b1c434f")> Public Class cViewSettings
  Public IDName As String 'Name of the ViewSetting
  Public ProjType As ProjectionTypes  'Current projection type (perspective, oblique or orthographic)
  Public ViewPlane As ViewPlanes 'Set to ViewPlane.Three for a 3D perspective view
  Public ViewBounds As sBounds2D 'Current Model Extents on the Screen
  Public TextSizeInInch As Double    'size of text relative to 1 inch in the model. (use cadscale for text)  If negative then Cad Scale Text Relative to the View Bounds
  Public ArrowSizeInInch As Double   'Size of annotation arrows (scales with text size)
  Public LineThicknessInInch As Double    'size of lines relative to 1 inch in the model
  Public Tag As String    'Temp String for Setting any arbitrary ID for the object i.e. a GUID
  '-----------------------------------------------------------------------------------------------------
  Public Sub New(ByVal inID As String)
    IDName = inID
    ' ViewPlane keeps its default value unless the three-argument constructor is used.
    ProjType = ProjectionTypes.Perspective 'Default to Perspective Projection
  End Sub
  Public Sub New(ByVal inID As String, ByVal inProjType As ProjectionTypes)
    IDName = inID
    ProjType = inProjType
  End Sub
  Public Sub New(ByVal inID As String, ByVal inProjType As ProjectionTypes, ByVal inViewPlane As ViewPlanes)
    IDName = inID
    ProjType = inProjType
    ViewPlane = inViewPlane
  End Sub
  Public Sub SetBasicSizes(ByVal inTextSize As Double, ByVal inArrowSize As Double, ByVal inLineWidth As Double)
    TextSizeInInch = inTextSize
    ArrowSizeInInch = inArrowSize
    LineThicknessInInch = inLineWidth
  End Sub

End Class

End Namespace
