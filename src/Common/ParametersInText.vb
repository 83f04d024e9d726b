Imports ZENLELIX.ZENLELIXCommon
Namespace Common
''' <summary>
''' One named parameter held as text: Name=Value, with an optional description.
''' </summary>
Public Structure sParameterInText
    Public Name As String
    Public Value As String
    Public Description As String
    Public Sub New(ByVal inName As String, ByVal inValue As String, ByVal inDesc As String)
        Name = inName
        Value = inValue
        Description = inDesc
    End Sub
    Public Overrides Function ToString() As String
        ' ToString leaves out Description, and UpdateTextString splits on ";" and the first "=". A
        ' name containing "=", or any part containing ";", therefore does not read back unchanged.
        Return Name & "=" & Value
    End Function
End Structure
''' <summary>
''' A named set of parameters held as text, used to parse and pass parameters easily.
''' </summary>
''' <remarks>Items is 1-based, as in sSubParameterInTextSet: slot 0 is a placeholder and the valid
''' entries sit at 1 to Count. ToString gives "Name=Value" pairs separated by ";", which
''' UpdateTextString reads back.</remarks>
Public Structure sParameterInTextSet
    Implements IFileIO

    Public Name As String
    ''' <summary>
    ''' Slot 0 is a placeholder and entries 1 to Count are valid; the Item property does not check
    ''' the index against Count.
    ''' </summary>
    Public Items() As sParameterInText
    ''' <summary>
    ''' The number of valid entries. Items may be Nothing on a set that was never initialized.
    ''' </summary>
    Private myCount As Integer

    Public Function Initialize() As Boolean Implements ZENLELIX.ZENLELIXCommon.IFileIO.Initialize
        Name = ""
        ' Only the placeholder slot remains.
        ReDim Items(0)
        myCount = 0
        Return True
    End Function
    Public Function Clone() As sParameterInTextSet
        Dim theSet As New sParameterInTextSet
        theSet.Name = Name
        ' A new array of exactly Count + 1 slots. The elements are structures, so the clone's
        ' entries are copies.
        ReDim theSet.Items(myCount)
        For Index As Integer = 1 To myCount
            theSet.Items(Index) = Items(Index)
        Next
        theSet.myCount = myCount
        Return theSet
    End Function
    Public Sub Add(ByVal inVal As sParameterInText)
        ' A set made with New and never initialized has no array; one is made here so the growth
        ' check below works.
        If (Items Is Nothing) Then
            ReDim Items(myCount)
        End If
        myCount = myCount + 1
        ' Growth is one slot at a time: after Initialize, Items(0) grows to Items(1) on the first
        ' Add and to Items(2) on the second.
        If myCount > Items.GetUpperBound(0) Then
            ReDim Preserve Items(myCount)
        End If
        Items(myCount) = inVal
    End Sub
    Public Function Count() As Integer
        Return myCount
    End Function
    Default Public Property Item(ByVal Index As Integer) As sParameterInText
        Get
            ' Index 0 returns the placeholder; an index past the array's end throws.
            Return Items(Index)
        End Get
        Set(ByVal value As sParameterInText)
            Items(Index) = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Dim aString As String = ""
        ' Pairs a=1 and b=2 give "a=1;b=2"; an empty set gives "".
        For Index As Integer = 1 To myCount
            If Index > 1 Then aString &= ";"
            aString &= Items(Index).ToString
        Next
        Return aString
    End Function
    ''' <summary>
    ''' Replaces the parameters with those of the text inText, as ToString writes it. The set name
    ''' is kept.
    ''' </summary>
    Public Sub UpdateTextString(ByVal inText As String)
        ReDim Items(0)
        myCount = 0
        ' Items are cleared before this check, so Nothing or blank text leaves an empty set.
        If inText Is Nothing OrElse inText.Trim = "" Then Exit Sub
        For Each aPair As String In inText.Split(";"c)
            Dim eq As Integer = aPair.IndexOf("="c)
            ' Only an "=" after the first character splits a name from a value. " a = 1 ;b;;=x"
            ' gives (a, 1), (b, ""), ("=x", ""); empty pieces are skipped and descriptions stay
            ' empty.
            If eq > 0 Then
                Add(New sParameterInText(aPair.Substring(0, eq).Trim, aPair.Substring(eq + 1).Trim, ""))
            ElseIf aPair.Trim <> "" Then
                Add(New sParameterInText(aPair.Trim, "", ""))
            End If
        Next
    End Sub
    Public Sub WriteInTextFile(ByVal inFile As System.IO.StreamWriter)
        ' One line for each parameter, prefixed with the set name.
        For Index As Integer = 1 To myCount
            ' A set named S holding a=1 writes "Name=S a=1"; an empty set writes no line.
            inFile.WriteLine("Name=" & Name & " " & Items(Index).ToString)
        Next
    End Sub
    Public ReadOnly Property CanSkip As Boolean Implements ZENLELIX.ZENLELIXCommon.IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ClassID As String Implements ZENLELIX.ZENLELIXCommon.IFileIO.ClassID
        Get
            ' The runtime type's full name, namespace included.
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
            .Read("ClassVersion", tmpClassVersion)
            ' Only version 1 is read; anything else throws before any field changes.
            If tmpClassVersion <= 0 OrElse tmpClassVersion > 1 Then
                Throw New cException(cException.eType.eFileReadError)
            End If
            Name = ""
            .Read("Name", Name)
            .Read("Count", LocalCount)
            ' A negative count throws; zero leaves an empty set.
            If LocalCount < 0 Then
                Throw New cException(cException.eType.eFileReadError)
            End If
            ' Existing items are dropped and rebuilt through Add, so Items and myCount stay
            ' consistent.
            ReDim Items(0)
            myCount = 0
            For Index As Integer = 1 To LocalCount
                Dim anItem As New sParameterInText("", "", "")
                .Read("ParName", anItem.Name)
                .Read("ParValue", anItem.Value)
                .Read("ParDesc", anItem.Description)
                Add(anItem)
            Next
        End With
    End Sub
    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements ZENLELIX.ZENLELIXCommon.IFileIO.WriteSelf
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            ' The write order here must match the read order in ReadSelf.
            .Write("ClassVersion", 1)
            .Write("Name", Name)
            ' Count goes before the items because ReadSelf reads it to know how many triples
            ' follow.
            .Write("Count", myCount)
            For Index As Integer = 1 To myCount
                .Write("ParName", Items(Index).Name)
                .Write("ParValue", Items(Index).Value)
                .Write("ParDesc", Items(Index).Description)
            Next
        End With
    End Sub
End Structure
''' <summary>
''' One parameter of a sSubParameterInTextSet: Name=Value, with an optional description.
''' </summary>
Public Structure sSubParameterInText
    Public Name As String
    Public Value As String
    Public Description As String
    Public Sub New(ByVal inName As String, ByVal inValue As String, ByVal inDesc As String)
        Name = inName
        Value = inValue
        Description = inDesc
    End Sub
    Public Sub Initialize()
        Name = ""
        Value = ""
        Description = ""
    End Sub
    Public Function Clone() As sSubParameterInText
        Return New sSubParameterInText(Name, Value, Description)
    End Function
    ''' <summary>
    ''' Appends "Name=Value" to inText, and the description after it when there is one.
    ''' </summary>
    Public Sub UpdateTextString(ByRef inText As String)
        ' Appends with no separator and no clearing: on "x;", Name w, Value 3 and Description
        ' width give "x;w=3 width".
        inText = inText & Name & "=" & Value
        If Description <> "" Then
            inText = inText & " " & Description
        End If
    End Sub
    Public Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        Initialize()
        With stream
            .Read("Name", Name)
            .Read("Value", Value)
            .Read("Description", Description)
        End With
    End Sub
    Public Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.eInvalidArgument)
        End If
        With stream
            ' Nothing fields are written as empty strings.
            .Write("Name", If(Name, ""))
            .Write("Value", If(Value, ""))
            .Write("Description", If(Description, ""))
        End With
    End Sub
End Structure
End Namespace
