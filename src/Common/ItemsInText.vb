' Defines two serializable value types: a named, versioned object record that wraps a parameter
' set, and a growable set of sub-parameters. Both write to a line-based text form and to a keyed
' stream through IFileIO, and both can read themselves back. The object record writes its own
' header fields and then passes the same stream to its Data set, so the header and the data share
' one read/write sequence. The sub-parameter set keeps its entries from index 1 to Count, with
' slot 0 left as a placeholder.
Imports ZENLELIX.ZENLELIXCommon
Namespace Common
Partial Public Structure sObjectDataInText
    Implements IFileIO
    Public Name As String
    Public ClassName As String
    Public Version As Integer
    Public Data As sParameterInTextSet
    
    ''' <summary>
    ''' Data is copied through its own Clone call rather than taken over by plain field assignment
    ''' like the other fields.
    ''' </summary>
    Public Function Clone() As sObjectDataInText
        Dim TheClone As sObjectDataInText = New sObjectDataInText
        TheClone.Initialize()
        TheClone.Name = Name
        TheClone.ClassName = ClassName
        TheClone.Version = Version
        TheClone.Data = Data.Clone
        Return (TheClone)
    End Function
    Public Sub WriteInTextFile(ByVal inFile As System.IO.StreamWriter)
        ' The matching StartClass and EndClass lines bracket the data lines; ClassName "Foo", Name
        ' "A", Version 2 gives "StartClass=Foo Name=A Version=2".
        inFile.WriteLine("StartClass=" & ClassName & " " & "Name=" & Name & " " & "Version=" & Version)
        Data.WriteInTextFile(inFile)
        inFile.WriteLine("EndClass=" & ClassName & " " & "Name=" & Name & " " & "Version=" & Version)
    End Sub
    Public Sub WriteInBinaryFile(ByVal inFile As System.IO.BinaryWriter)
        
    End Sub

    Public ReadOnly Property CanSkip As Boolean Implements IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ClassID As String Implements IFileIO.ClassID
        Get
            ' This returns the runtime type name, such as ZENLELIX.LorvoLix.Common.sObjectDataInText.
            Return Me.GetType().ToString()
        End Get
    End Property
    ''' <summary>
    ''' Fields are read in the same order WriteSelf writes them (ClassVersion, Name, ClassName,
    ''' Version, then Data), so the two methods must be changed together.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements ZENLELIX.ZENLELIXCommon.IFileIO.ReadSelf
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            Dim tmpClassVersion As Integer
            Dim Index As Integer
            Dim aString As String = ""
            .Read("ClassVersion", tmpClassVersion)
            ' Only ClassVersion 1 is accepted; zero, negative or higher values raise a read error.
            If tmpClassVersion <= 0 OrElse tmpClassVersion > 1 Then
                Throw New cException(cException.eType.eFileReadError)
            ElseIf tmpClassVersion <= 1 Then
                Index = 0
                .Read("Name", Name)
                .Read("ClassName", ClassName)
                .Read("Version", Version)
                Data.ReadSelf(stream)
            Else
                Throw New cException(cException.eType.eFileReadError)
            End If
        End With
    End Sub
    ''' <summary>
    ''' The ClassVersion written here is the only value ReadSelf accepts.
    ''' </summary>
    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements ZENLELIX.ZENLELIXCommon.IFileIO.WriteSelf
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            .Write("ClassVersion", 1)
            .Write("Name", Name)
            .Write("ClassName", ClassName)
            .Write("Version", Version)
            Data.WriteSelf(stream)
            
        End With
    End Sub
End Structure
Public Structure sSubParameterInTextSet
    Implements IFileIO
    
    Public Name As String
    Public Items() As sSubParameterInText
    ''' <summary>
    ''' myCount is the number of used entries, stored at Items(1) to Items(myCount); myIncrement is
    ''' the spare capacity added on each growth.
    ''' </summary>
    Private myCount As Integer
    Private myIncrement As Integer
    Public Sub New(ByVal inName As String)
        Name = inName
        ReDim Items(0)
        Items(0).Initialize()
        myCount = 0
        myIncrement = 0
    End Sub
    Public Function Initialize() As Boolean Implements ZENLELIX.ZENLELIXCommon.IFileIO.Initialize
        Name = ""
        ReDim Items(0)
        Items(0).Initialize()
        myCount = 0
        myIncrement = 0
    End Function
    ''' <summary>
    ''' The copy keeps the 1-based layout, with slot 0 reset and entries 1 to myCount cloned one by
    ''' one.
    ''' </summary>
    Public Function Clone() As sSubParameterInTextSet
        Dim theString As sSubParameterInTextSet
        theString = New sSubParameterInTextSet(Name)
        ReDim theString.Items(myCount)
        theString.Items(0).Initialize()
        For Index As Integer = 1 To myCount - 1 + 1
            theString.Items(Index) = Items(Index).Clone()
        Next
        theString.myCount = myCount
        theString.myIncrement = myIncrement
        Return (theString)
    End Function
    Public Sub Add(ByVal inVal As sSubParameterInText)
        ' A default-constructed set has no array yet, so it is allocated before use.
        If (Items Is Nothing) Then
            ReDim Items(myCount + myIncrement)
        End If
        myCount = myCount + 1
        ' Growth happens only when the new count passes the upper bound; with myCount 2, bound 2
        ' and myIncrement 0, adding makes myCount 3 and resizes to Items(3).
        If myCount > Items.GetUpperBound(0) Then
            ReDim Preserve Items(myCount + myIncrement)
        End If
        Items(myCount) = inVal
    End Sub
    Public Sub Add(ByVal inVal As sSubParameterInTextSet)
        If (Items Is Nothing) Then
            ReDim Items(myCount + myIncrement)
        End If
        Dim oldCount As Integer
        Dim InSize As Integer
        InSize = inVal.Count
        oldCount = myCount
        ' The count is raised by the whole incoming size first, so one resize covers every copied
        ' entry.
        myCount = myCount + InSize
        If myCount > Items.GetUpperBound(0) Then
            ReDim Preserve Items(myCount + myIncrement)
        End If
        ' Incoming items come from inVal slots 1 to InSize and are placed after the existing
        ' entries at oldCount+1.
        For Index As Integer = 1 To InSize
            Items(oldCount + Index) = inVal.Item(Index)
        Next
    End Sub
    Public Function Count() As Integer
        Return (myCount)
    End Function
    Default Public Property Item(ByVal Index As Integer) As sSubParameterInText
        Get
            ' Allocates on first access for a default-constructed set, so indexing does not fail
            ' on a missing array.
            If (Items Is Nothing) Then
                ReDim Items(myCount + myIncrement)
            End If
            Return (Items(Index))
        End Get
        Set(ByVal value As sSubParameterInText)
            Items(Index) = value
        End Set
    End Property
    Public Sub WriteInTextFile(ByVal inFile As System.IO.StreamWriter)
        Dim aString As String
        ' Writes one line per used entry; each line starts with the set's name and is passed to
        ' UpdateTextString before it is written.
        For Index As Integer = 1 To Count
            aString = "Name=" & Name & " "
            Items(Index).UpdateTextString(aString)
            inFile.WriteLine(aString)
        Next
    End Sub
    Public ReadOnly Property CanSkip As Boolean Implements ZENLELIX.ZENLELIXCommon.IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ClassID As String Implements ZENLELIX.ZENLELIXCommon.IFileIO.ClassID
        Get
            Return Me.GetType().ToString()
        End Get
    End Property
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements ZENLELIX.ZENLELIXCommon.IFileIO.ReadSelf
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            Dim tmpClassVersion As Integer
            Dim LocalCount As Integer
            Dim Index As Integer
            Dim aString As String = ""
            ' ClassVersion must be exactly 1, matching WriteSelf.
            .Read("ClassVersion", tmpClassVersion)
            If tmpClassVersion <= 0 OrElse tmpClassVersion > 1 Then
                Throw New cException(cException.eType.eFileReadError)
            ElseIf tmpClassVersion <= 1 Then
                LocalCount = 0
                .Read("Name", Name)
                .Read("myCount", myCount)
                .Read("myIncrement", myIncrement)
                .Read("ItemsCount", LocalCount)
                ' myCount may not exceed ItemsCount; because one more slot is added after the
                ' loop, the array has ItemsCount + 1 slots, so Items(myCount) is always in range.
                If LocalCount < 0 OrElse myCount < 0 OrElse myCount > LocalCount OrElse myIncrement < 0 Then
                    Throw New cException(cException.eType.eFileReadError)
                End If
                ' Entries are collected in a list and the array is replaced only after every entry
                ' has been read, so a failed entry read leaves Items unchanged.
                Dim ReadItems As New System.Collections.Generic.List(Of sSubParameterInText)
                For Index = 0 To LocalCount - 1
                    Dim anItem As sSubParameterInText = Nothing
                    anItem.ReadSelf(stream)
                    ReadItems.Add(anItem)
                Next
                ' The extra default entry makes the array one slot longer than the number of
                ' entries read.
                ReadItems.Add(Nothing)
                Items = ReadItems.ToArray()
            Else
                Throw New cException(cException.eType.eFileReadError)
            End If
        End With
    End Sub
    ''' <summary>
    ''' The field order here must match ReadSelf: ClassVersion, Name, myCount, myIncrement,
    ''' ItemsCount, then the entries.
    ''' </summary>
    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements ZENLELIX.ZENLELIXCommon.IFileIO.WriteSelf
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            .Write("ClassVersion", 1)
            .Write("Name", Name)
            .Write("myCount", myCount)
            .Write("myIncrement", myIncrement)
            If (Items Is Nothing) Then
                ReDim Items(myCount + myIncrement)
            End If
            ' Every array slot is written, including slot 0 and any spare capacity beyond myCount,
            ' so ItemsCount gives the array length rather than the used count.
            .Write("ItemsCount", Items.Length)
            For Index As Integer = 0 To Items.Length - 1
                Items(Index).WriteSelf(stream)
            Next
        End With
    End Sub
End Structure
End Namespace
