Option Compare Text

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
'''<summary>
'''Defines an array of text tables
'''</summary>
<cClassID("bda96ffb-92d0-4b84-91fc-d1cf022dc889")> _
Public Class cTextTables : Implements iGraphicEntities2D
  ''' <summary>
  ''' Tables is used from index 1. Slot 0 stays Nothing, and Count returns the upper bound.
  ''' </summary>
  Public Tables() As cTextTable

  '''<summary>
  ''' Creates the array with a number of empty tables.
  '''</summary>
  '''<param name="inCount">Number of tables to create</param>
  Public Sub New(ByVal inCount As Integer)
    ' An inCount of 0 gives one unused slot and no tables.
    ReDim Tables(inCount)
    Dim iTab As Int32
    For iTab = 1 To inCount
      Tables(iTab) = New cTextTable()
    Next
  End Sub
  '''<summary>
  ''' Reports the number of tables
  '''</summary>
  Public Function Count() As Int32 Implements iGraphicEntities2D.Count
    If Tables Is Nothing Then
      ' Creates the array on first call so that later ReDim Preserve and indexing have an array to
      ' work on. Count can therefore change state.
      ReDim Tables(0)
      Return 0
    Else
      Return Tables.GetUpperBound(0)
    End If
  End Function
  '''<summary>
  ''' Adds a single table.
  '''</summary>
  '''<param name="inTab">Table to add</param>
  Public Sub Add(ByVal inTab As cTextTable)
    Dim lNew As Int32 = Count() + 1
    ReDim Preserve Tables(lNew)
    Tables(lNew) = inTab
  End Sub
  '''<summary>
  ''' Draws the tables to a Graphics object
  '''</summary>
  Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
    Dim iTab As Int32
    For iTab = 1 To Count()
      If Tables(iTab).Alive Then Tables(iTab).Draw2D(inPaper, inViewer)
    Next
  End Sub
  '''<summary>
  ''' Reports the specified table
  '''</summary>
  '''<param name="Index">Index of the table to report</param>
  Public Function Item(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
    ' There is no bounds check, and index 0 returns the Nothing in slot 0.
    Return Tables(Index)
  End Function
  '''<summary>
  ''' Finds a table by its name. Returns a new table if none is found.
  '''</summary>
  '''<param name="inTabID">Name of the table</param>
  Public Function FindTable(ByVal inTabID As String) As cTextTable
    Dim iTab As Int32
    For iTab = 1 To Count()
      ' Option Compare Text makes the name match case-insensitive, and the first match wins.
      If Tables(iTab).IDName = inTabID Then Return Tables(iTab)
    Next
    ' The new table is not added to Tables, so changes to it are not kept in this collection.
    Return New cTextTable()
  End Function
  '''<summary>
  ''' Moves the tables a displacement of dX,dY
  '''</summary>
  '''<param name="inDx"></param>
  '''<param name="inDy"></param>
  Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
    Dim iTab As Int32
    For iTab = 1 To Count()
      Tables(iTab).Move(inDx, inDy)
    Next
  End Sub
  '''<summary>
  ''' Reads the array from a cXMLFile.
  '''</summary>
  '''<param name="inFile"></param>
  '''<param name="inEndTag"></param>
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
    Dim lCount, lSize As Int32
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case Is = "Caption"
        Case Is = "Count"
          ' The stored count value is ignored. The array is cleared and sized to the tables read
          ' so far, so the Count tag must come before any TextTable.
          lSize = lCount
          ReDim Tables(lSize)
        Case Is = "TextTable"
          lCount += 1
          ' Grows in steps of 10. For example, the 11th table raises the upper bound from 10 to
          ' 20.
          If lCount > lSize Then
            lSize += 10
            ReDim Preserve Tables(lSize)
          End If
          Tables(lCount) = New cTextTable()
          Tables(lCount).ReadFromXML(inFile, "/TextTable")
        Case inEndTag, "/TextTables"
          ' Trims the spare slots. If the file ends before an end tag, the spare Nothing slots
          ' stay and Count includes them.
          If lCount < lSize Then ReDim Preserve Tables(lCount)
          Exit While
      End Select
    End While
  End Sub
  '''<summary>
  ''' Rotates the tables an angle about the origin.
  '''</summary>
  '''<param name="inAngle"></param>
  Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
  End Sub
  '''<summary>
  ''' Rotates about a point 
  '''</summary>
  '''<param name="inCX"></param>
  '''<param name="inCY"></param>
  Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
  End Sub
  '''<summary>
  ''' Scales the tables by factors inDx and inDy
  '''</summary>
  '''<param name="inDx"></param>
  '''<param name="inDy"></param>
  Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
    Dim iTab As Int32
    For iTab = 1 To Count()
      If Tables(iTab).Alive Then Tables(iTab).Scale(inDx, inDy)
    Next
  End Sub
  '''<summary>
  ''' Scales the tables to fit just inside of a rectangle.
  '''</summary>
  '''<param name="inRect"></param>
  '''<param name="inKeepAspect"></param>
  Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    Dim iTab As Int32
    For iTab = 1 To Count()
      If Tables(iTab).Alive Then Tables(iTab).ScaleToFitInRectangle(inRect, inKeepAspect)
    Next
  End Sub
  Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
  End Sub
  '''<summary>
  ''' Sub to update the bounds structure for the tables.
  '''</summary>
  '''<param name="inBound">Bounds vector to update</param>
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
    Dim NTabs As Int32 = Count()
    Dim iTab As Int32
    For iTab = 1 To NTabs
      If Tables(iTab).Alive Then Tables(iTab).UpdateBounds(inBound)
    Next
  End Sub
  '''<summary>
  ''' Writes the cells of the tables to a comma or tab separated file.
  ''' Tables after the first are added only if they have the same columns.
  '''</summary>
  '''<param name="inFile">File to write to</param>
  '''<param name="inUseTabForComma">Separate the values with tabs</param>
  Public Function SaveInCSVFile(ByVal inFile As String, ByVal inUseTabForComma As Boolean) As Boolean
    Dim NTabs As Int32 = Count()
    Dim lNCols, lNRows, lFileNum, iRow As Int32
    Dim lLine As String
    Dim iCol, iTab, lTabNCols, lTabNRows As Int32
    Dim lSameCols As Boolean
    Dim iHead, iTabRow As Int32
    Dim lTabLine As String
    Dim iTabCol As Int32
    ' With no tables, the file is neither created nor touched.
    If NTabs > 0 Then
      lFileNum = FreeFile()
      ' Output mode replaces any existing file.
      FileOpen(lFileNum, inFile, OpenMode.Output)
      Try
      ' The first table sets the column count and the header text. All of its rows are written,
      ' header rows included.
      lNCols = Tables(1).NCols
      lNRows = Tables(1).NRows
      For iRow = 1 To lNRows
        lLine = ""
        For iCol = 1 To lNCols
          ' Cell text is written as is, without quotes, so a separator inside a cell shifts the
          ' later columns.
          lLine &= Tables(1).Cells(iRow, iCol).Text
          If iCol < lNCols Then
            If inUseTabForComma Then
              lLine &= vbTab
            Else
              lLine &= ","
            End If
          End If
        Next
        PrintLine(lFileNum, lLine)
      Next
      For iTab = 2 To NTabs
        lTabNCols = Tables(iTab).NCols
        lTabNRows = Tables(iTab).NRows
        ' A later table is appended only if it has the same column count and the same first-row
        ' texts. Other tables are skipped without notice.
        If lTabNCols = lNCols Then
          lSameCols = True
          For iHead = 1 To lNCols
            ' Option Compare Text makes this header comparison case-insensitive.
            If Tables(1).Cells(1, iHead).Text <> Tables(iTab).Cells(1, iHead).Text Then
              lSameCols = False
              Exit For
            End If
          Next
          If lSameCols Then
            ' Header rows of appended tables are skipped so that the header appears once. Only row
            ' 1 is compared, but NumbHeaderRows rows are skipped.
            For iTabRow = Tables(iTab).NumbHeaderRows + 1 To lTabNRows
              lTabLine = ""
              For iTabCol = 1 To lNCols
                lTabLine &= Tables(iTab).Cells(iTabRow, iTabCol).Text
                If iTabCol < lNCols Then
                  If inUseTabForComma Then
                    lTabLine &= vbTab
                  Else
                    lTabLine &= ","
                  End If
                End If
              Next
              PrintLine(lFileNum, lTabLine)
            Next
          End If
        End If
      Next
      Finally
      FileClose(lFileNum)
      End Try
      Return True
    End If
  End Function
  '''<summary>
  ''' Writes the tables to a cXMLFile.
  '''</summary>
  '''<param name="inFile"></param>
  '''<param name="inTabs"></param>
  Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Int32) Implements iGraphicEntities2D.WriteToXML
    Dim NTabs As Int32 = Count()
    Dim iTab As Int32
    ' With no tables, the whole TextTables node is omitted.
    If NTabs > 0 Then
      inFile.WriteNodeStart("TextTables", inTabs)
      ' The count includes dead tables, which are not written.
      inFile.WriteValueLine("Count", NTabs, inTabs + 1)
      For iTab = 1 To NTabs
        If Tables(iTab).Alive Then Tables(iTab).WriteToXML(inFile, inTabs + 1)
      Next
      inFile.WriteNodeEnd("TextTables", inTabs)
    End If
  End Sub
  '''<summary>
  ''' Reads the tables from a binary cGraphicFileReader
  '''</summary>
  '''<param name="inGRF"></param>
  Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile

  End Function
  '''<summary>
  ''' Writes the tables to a binary cGraphicFileWriter
  '''</summary>
  '''<param name="inGRF"></param>
  Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
    Dim NTabs As Int32 = Count()
    If NTabs > 0 Then
      Dim iTab As Int32
      For iTab = 1 To NTabs
        If Tables(iTab).Alive Then Tables(iTab).WriteToGraphicFile(inGRF)
      Next
    End If
  End Function
  Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
  End Sub
  Public Function RemoveDuplicates() As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
    Return FunctionResponse.OK
  End Function
  Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
  End Sub
  Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  ''' <summary>
  ''' The Implements clauses map Clip1 and Clip2 to the Clip overloads, so interface callers reach
  ''' them as Clip.
  ''' </summary>
  Public Sub Clip1(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  Public Sub Clip2(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
  End Sub
  Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
  End Sub
  '''<summary>
  ''' Sets the specified table in the array
  '''</summary>
  '''<param name="Index">Index to set</param>
  '''<param name="inVal">Table to set the item to</param>
  Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
    ' Throws InvalidCastException if inVal is neither Nothing nor a cTextTable. There is no bounds
    ' check.
    Tables(Index) = CType(inVal, cTextTable)
  End Sub
  Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
  End Sub
  Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
  End Sub
  '''<summary>
  ''' Clears the array of tables. Previous tables are lost.
  '''</summary>
  Public Sub Clear() Implements iGraphicEntities2D.Clear
    ' Keeps slot 0 so that Count returns 0 without recreating the array.
    ReDim Tables(0)
  End Sub
End Class
End Namespace
