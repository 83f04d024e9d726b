' Holds an ordered set of grid lines in a one-based array whose slot 0 is never filled, so Count
' is the array's upper bound and every loop runs from 1 to Count. Add and AddNew grow the array by
' one slot per line, Sort orders the lines by Cord in place, and RemoveDuplicate marks
' near-coincident lines dead before Purge compacts the array. WriteToXML writes each live line,
' and ReadFromXML rebuilds the array from GridLine2D entries or from tagged Line2D entries,
' growing it in steps and trimming it at the closing tag.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

  <cClassID("4037f4af-3d2c-403d-b709-b7d168fa62e3")> _
  Public Class cGridLines2D
    Implements ZENLELIX.ZENLELIXCommon.IFileIO

    Public IDName As String
    ''' <summary>
    ''' Index 0 stays empty; lines occupy slots 1 to the upper bound.
    ''' </summary>
    Public GridLines() As cGridLine2D
    Public XMLTag As String
    Public Tag As String

    Public Sub New()

      ' A single slot, index 0, gives a Count of zero.
      ReDim GridLines(0)

    End Sub
    ''' <summary>
    ''' Creates inCount fresh lines in slots 1 to inCount; New(0) gives an empty set.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)

      ReDim GridLines(inCount)

      For i As Integer = 1 To inCount
        GridLines(i) = New cGridLine2D()
      Next

    End Sub
    Public Function Initialize() As Boolean Implements IFileIO.Initialize
      Return True
    End Function

    Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer)
      Dim file As ZENLELIX.LorvoLix.Common.cXMLFile
      Dim Cnt As Integer

      ' Defaults the node name when no tag was set, and the default then stays in XMLTag.
      If XMLTag = "" Then XMLTag = "GridLines2D"

      file = inFile
      file.WriteNodeStart(XMLTag, inTabs)

      ' The count includes slots whose lines are not Alive, and those lines are not written; on
      ' reading it only presizes the array, which is trimmed to the entries actually read.
      file.WriteValueLine("Count", CDbl(Count), inTabs + 1)

      For Cnt = 1 To Count()
        If GridLines(Cnt).Alive Then GridLines(Cnt).WriteToXML(inFile, inTabs + 1)
      Next

      file.WriteNodeEnd(XMLTag, inTabs)
      file = Nothing

    End Sub

    ''' <summary>
    ''' i counts the entries read; the array grows to i + 20 when it is full and is cut back to i at
    ''' the closing tag, so Count then matches the entries read.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String)
      Dim i As Integer
      Dim PlotLine As cLine2D
      Dim Char1 As String, Caption As String

      Dim Length As Integer = 20

      Dim CountUsedGridLines As Integer

      ReDim GridLines(CountUsedGridLines)

      While inFile.EOF() = False
        Call inFile.ReadNextLine()
        Select Case inFile.TagText
          Case "Caption"

          Case "Count"
            CountUsedGridLines = inFile.ValInteger
            ReDim GridLines(CountUsedGridLines)

          Case "GridLine2D"
            i += 1
            If i > GridLines.GetUpperBound(0) Then
              ReDim Preserve GridLines(i + 20)
            End If
            ' The placeholder caption, direction and coordinate are overwritten by whatever the
            ' entry holds.
            GridLines(i) = New cGridLine2D("A", ZENLELIX.LorvoLix.Common.GridLineDirections.X, 0.0)
            GridLines(i).ReadFromXML(inFile, "/GridLine2D")

          ' A plain line whose Tag starts with X or Y becomes a grid line: Tag "X12" gives caption
          ' "12", direction X and Cord from Pt1.X, while a Y tag takes Pt1.Y.
          Case "Line2D"

            i += 1
            If i > GridLines.GetUpperBound(0) Then
              ReDim Preserve GridLines(i + 20)
            End If
            PlotLine = New cLine2D
            PlotLine.ReadFromXML(inFile, "/Line2D")
            If PlotLine.Tag <> "" Then

              Length = PlotLine.Tag.Length
              Char1 = PlotLine.Tag.Substring(0, 1)
              Caption = PlotLine.Tag.Substring(1, Length - 1)

              Select Case Char1
                Case "X"
                  GridLines(i) = New cGridLine2D(Caption, ZENLELIX.LorvoLix.Common.GridLineDirections.X, PlotLine.Pt1.X)
                Case "Y"
                  GridLines(i) = New cGridLine2D(Caption, ZENLELIX.LorvoLix.Common.GridLineDirections.Y, PlotLine.Pt1.Y)
                Case Else
              End Select
            End If

          Case inEndTag, "/GridLines2D"
            ReDim Preserve GridLines(i)
            Exit While
          Case Else

        End Select
      End While

    End Sub

#Region " Friend Functions:"
    ''' <summary>
    ''' Accepts only class version 1, and reads just the start marker, the version and the end
    ''' marker.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements IFileIO.ReadSelf

      If stream Is Nothing Then Throw New cException(cException.eType.ArguementNullException)
      With stream


        .ReadStart()

        Dim ClassVersion As Integer
        .Read("ClassVersion", ClassVersion)
        If ClassVersion <= 0 OrElse ClassVersion > CUR_CLASS_VERSION Then Throw New cException(cException.eType.BadClassVersion)

        If ClassVersion <= 1 Then
          Dim i As Integer = 0
          Dim str As String = ""
        Else
          Throw New cException(cException.eType.BadClassVersion)
        End If

        .ReadEnd()
      End With
    End Sub


    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements IFileIO.WriteSelf
      If stream Is Nothing Then Throw New cException(cException.eType.ArguementNullException)
      With stream
        .WriteStart(Me.GetType.ToString)
        .Write("ClassVersion", CUR_CLASS_VERSION)

        .WriteEnd()
      End With
    End Sub

    Private Const CUR_CLASS_VERSION As Integer = 1


#End Region 'Friend Functions:

    ''' <summary>
    ''' Valid indexes are 1 to Count; outside that range the getter returns Nothing and the setter
    ''' does nothing.
    ''' </summary>
    Default Public Property GridLine(ByVal Index As Integer) As cGridLine2D
      Get
        GridLine = Nothing
        If Index <= Count() And Index > 0 Then
          GridLine = GridLines(Index)
        End If
      End Get
      Set(ByVal Value As cGridLine2D)
        If Index <= Count() And Index > 0 Then
          GridLines(Index) = Value
        End If
      End Set
    End Property

    Public ReadOnly Property CanSkip() As Boolean Implements ZENLELIX.ZENLELIXCommon.IFileIO.CanSkip
      Get
        Return False
      End Get
    End Property

    Public ReadOnly Property ClassID() As String Implements ZENLELIX.ZENLELIXCommon.IFileIO.ClassID
      Get
        Return Me.GetType.ToString

      End Get
    End Property

    Public Function Count() As Integer
      If GridLines Is Nothing Then
        Return 0
      Else
        ' Returns the upper bound rather than the length, because slot 0 is unused.
        Return GridLines.GetUpperBound(0)
      End If
    End Function

    Public Sub Clear()
      ' Leaves only the unused slot 0, so Count becomes zero.
      ReDim GridLines(0)
    End Sub

    ''' <summary>
    ''' Appends at upper bound plus one; a null array is first sized to two slots so that the line
    ''' lands at index 1.
    ''' </summary>
    Public Sub Add(ByRef inLine As cGridLine2D)
      Dim Cnt As Integer

      If GridLines Is Nothing Then
        Cnt = 1
        ReDim GridLines(Cnt)
      Else
        Cnt = GridLines.GetUpperBound(0) + 1
        ReDim Preserve GridLines(Cnt)
      End If

      GridLines(Cnt) = inLine

    End Sub
    ''' <summary>
    ''' Appends references, not duplicates, to inLines' slots 1 to its Count, placing them after the
    ''' current lines.
    ''' </summary>
    Public Sub Add(ByRef inLines As cGridLines2D)

      ' Get the current count
      Dim CountOld As Integer = Count()
      ' Get the count of the added grid lines
      Dim CountIns As Integer = inLines.Count()

      ' Reallocate the array
      ReDim Preserve GridLines(CountOld + CountIns)

      For Cnt As Integer = 1 To CountIns
        GridLines(CountOld + Cnt) = inLines(Cnt)
      Next

    End Sub
    Public Function AddNew(ByVal inCap As String, ByVal inDir As GridLineDirections, ByVal inCord As Double) As cGridLine2D
      AddNew = New cGridLine2D(inCap, inDir, inCord)
      Add(AddNew)
    End Function

    ''' <summary>
    ''' The result shares the same line objects, so edits made through it change this set's lines.
    ''' </summary>
    Public Function GetGridLinesAlong(ByVal inDir As GridLineDirections) As cGridLines2D
      Dim lineCount As Integer = Me.Count
      Dim lines As New cGridLines2D
      For i As Integer = 1 To lineCount
        If Me.GridLines(i).Direction = inDir Then lines.Add(Me.GridLines(i))
      Next
      Return lines
    End Function

    ''' <summary>
    ''' Each line is duplicated, so the copy can be moved or sorted without touching this set;
    ''' IDName and XMLTag are copied only when the array exists.
    ''' </summary>
    Public Function Duplicate() As cGridLines2D
      Dim Cnt As Integer, lngUbound As Integer
      Dim NewGridLines As cGridLines2D = New cGridLines2D(0)

      If GridLines IsNot Nothing Then
        lngUbound = GridLines.GetUpperBound(0)
        ReDim NewGridLines.GridLines(lngUbound)

        For Cnt = 1 To lngUbound
          NewGridLines.GridLines(Cnt) = GridLines(Cnt).Duplicate
        Next
        NewGridLines.IDName = IDName
        NewGridLines.XMLTag = XMLTag
      End If
      Return NewGridLines
    End Function

    ''' <summary>
    ''' Bubble sort on Cord: each pass stops at the last swap position of the previous pass, and the
    ''' loop ends after a pass with no swaps, while Descending inverts the comparison through Xor.
    ''' For example, Cords 5, 2, 8 sorted ascending swap once to give 2, 5, 8, the limit drops to 0,
    ''' and the next pass ends the loop.
    ''' </summary>
    Public Sub Sort(Optional ByRef Descending As Boolean = False)
      Dim i As Integer, lngLastSwap As Integer, lngAllSwap As Integer
      Dim TempGridLine As cGridLine2D, CordI As Double, CordI1 As Double
      lngAllSwap = Count()
      i = 1
      Dim Swap As Boolean
      Do
        lngLastSwap = lngAllSwap - 1
        lngAllSwap = 0

        For i = 1 To lngLastSwap
          TempGridLine = GridLines(i)
          CordI = TempGridLine.Cord
          CordI1 = GridLines(i + 1).Cord
          Swap = CordI > CordI1 Xor Descending
          If Swap Then
            GridLines(i) = GridLines(i + 1)
            GridLines(i + 1) = TempGridLine
            lngAllSwap = i
          End If
        Next
      Loop While lngAllSwap <> 0
    End Sub

    ''' <summary>
    ''' Dead lines are skipped on both sides of the comparison, so a line already marked dead cannot
    ''' mark others; Purge then removes every dead line, including any that were marked dead before
    ''' this call.
    ''' </summary>
    Public Function RemoveDuplicate() As FunctionResponse

      Dim i As Integer, j As Integer

      Dim lngMaxItter As Integer = Count()
      For i = 1 To lngMaxItter
        If GridLines(i).Alive = True Then
          For j = (i + 1) To Count()
            If GridLines(j).Alive = True AndAlso GridLines(j).Direction = GridLines(i).Direction Then
              ' The tolerance is ten times PointMerge. The earlier-indexed line is kept and later
              ' ones of the same direction within tolerance are marked dead.
              If Math.Abs(GridLines(i).Cord - GridLines(j).Cord) < xApp.App.Tol.PointMerge * 10.0 Then
                GridLines(j).Alive = False
              End If
            End If
          Next
        End If
      Next
      Purge()

    End Function

    ''' <summary>
    ''' Copies the live lines, in order, into a new array starting at index 1 and then trims it. For
    ''' example, Alive flags True, False, True over three slots leave two lines, the first and the
    ''' third.
    ''' </summary>
    Public Sub Purge()
      Dim i As Integer, j As Integer
      Dim temp() As cGridLine2D
      ReDim temp(Count())
      For i = 1 To Count()
        If GridLines(i).Alive Then
          j += 1
          temp(j) = GridLines(i)
        End If
      Next

      ReDim Preserve temp(j)
      GridLines = temp
    End Sub

  End Class
End Namespace
