Option Compare Text

Imports ZENLELIX.ZENLELIXCommon


Namespace Common

''' <summary>
''' Reads and writes one XML element per line through a VB file number. What an instance can do
''' depends on the OpenMode passed at construction. The parse and lookup helpers are Shared, so they
''' can be used without an open file.
''' </summary>
<ZENLELIX.ZENLELIXCommon.cClassIDAttribute("834f1450-d2d7-473c-80a5-79a06d43a3b6")> _
Public Class cXMLFile

#Region "Variable declarations"

    ' VB File reading and writing info
    Dim myFileNo As Integer 'Holds the file number assigned by VB when the file is opened
    Dim myFileName As String
    Dim myFileIsOpen As Boolean
    Dim myFileSize As Long
    ' Size information for percentage read tracking to display on status bar
    Protected myEstLineCount As Long
    Protected myCurrLineCount As Long
    Protected myLineProgCounter As Long
    Protected myLineCountStep As Long
    ' Current line information and associated text
    Protected myCurrLine As String  'When processing the file you probably want to also know what lin we just processed
    Protected myTag As String
    Protected myTagText As String
    Protected myVal As String       'Value of the current tag
    ' Tab formatting for writing files
    Protected myTabWidth As Integer
    Protected myTabText As String
    ' Lets us tell the GUI that we are reading a potentially big file so user knows whats going on
    Private myUpdateProgress As Boolean
    ''' <summary>
    ''' Raised from ReadNextLine only when RaiseProgressEvents is True. Percentage never exceeds 98.
    ''' </summary>
    Public Event FileReadProgress(ByVal TotLines As Long, ByVal CurrLineCount As Long, ByVal Percentage As Double, ByVal CurrLine As String)

#End Region

#Region "Setup methods..."

    Public Sub New()
        myFileIsOpen = False : myUpdateProgress = False
        ' The attribute parsers and writers take the quote character from xApp.Quotes, so every
        ' constructor sets it.
        xApp.Quotes = Chr(34)
        myTabText = vbTab
    End Sub

    ''' <summary>
    ''' If opening or sizing fails, the exception is swallowed and IsFileOpen stays False, so
    ''' callers must check IsFileOpen rather than expect an exception.
    ''' </summary>
    Public Sub New(ByVal inFileName As String, ByVal inMode As OpenMode)
        ' File open and close have to be here as opposited to file handler class so we can wrap selected file parts in other classes.
        ' Also, class is not enforced reentrant. So if try and read a file already opened by another object we will get an error.
        ' However, you can make clones of this object and read the same file from more than one object. Clone will read a file and increment
        ' the progrees bar to show the inner file stuff.
        myFileIsOpen = False : myUpdateProgress = False
        xApp.Quotes = Chr(34)
        Try
            'Set up basic file IO info
            myFileNo = FreeFile()
            FileOpen(myFileNo, inFileName, inMode)
            myTabText = vbTab : myFileName = inFileName
            'Setup estimates for status line updates
            myFileSize = FileLen(inFileName)
            ' Assumes about 40 bytes per line, with the quotient rounded to a whole Long. For
            ' example, a 40,000 byte file gives 1,000 estimated lines and a progress step of 10
            ' lines.
            myEstLineCount = myFileSize / 40
            myLineCountStep = myEstLineCount / 100
            ' Set last so that any failure above leaves the object reporting closed.
            myFileIsOpen = True
        Catch ex As Exception
            ' CloseFile catches its own errors, so a failed open never throws out of the
            ' constructor.
            CloseFile()
        End Try
    End Sub

#End Region

#Region "File reading interface methods..."

    Public ReadOnly Property IsFileOpen As Boolean
        Get
            Return myFileIsOpen
        End Get
    End Property

    Public ReadOnly Property FileSizeInBytes As Long
        Get
            Return myFileSize
        End Get
    End Property

    Public ReadOnly Property EstimatedLines As Long
        Get
            Return myEstLineCount
        End Get
    End Property

    Public Property RaiseProgressEvents As Boolean
        Set(ByVal inRep As Boolean)
            myUpdateProgress = inRep
        End Set
        Get
            Return myUpdateProgress
        End Get
    End Property

    Public ReadOnly Property FileNumber As Integer
        Get
            Return myFileNo
        End Get
    End Property

    'Is at end of file
    Public Overridable Function EOF() As Boolean
        ' Returns True when closed, so a "Do Until EOF()" read loop ends at once instead of
        ' failing.
        If myFileIsOpen Then
            Return FileSystem.EOF(myFileNo)
        Else
            Return True
        End If
    End Function

    'Get file name
    Public ReadOnly Property FileName As String
        Get
            Return myFileName
        End Get
    End Property

    Public Overridable Function CloseFile() As Boolean
        Try
            FileClose(myFileNo)
            myFileIsOpen = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "XML Read File method..."

    Public Overridable Function ReadNextLine() As String
        ' Cleared before the open check so Tag, ValString and TagText never carry values over from
        ' the previous line.
        myTag = "" : myVal = "" : myTagText = ""
        If Not myFileIsOpen Then Return ""
        myCurrLine = LineInput(myFileNo)

        ' Note that XML ignores white space so the trim is needed. However, in cases where white space is important
        ' the overridden file reader should save the original line in a special variable, that has the white space
        ' and then can use the base class's line for processing.
        myCurrLine = Trim(myCurrLine)

        ' Set the values in the tag and value strings so this can be used with For Loop
        GetTagAndValueFromXMLLine(myCurrLine, myTag, myVal, myTagText)
        ' Update current read in counters
        myLineProgCounter += 1
        myCurrLineCount += 1
        If myUpdateProgress Then
            ' The counter must exceed the step, so with a step of 10 the event fires on every 11th
            ' line.
            If myLineProgCounter > myLineCountStep Then
                ' Need to update state object - Call Application's progress bar update here - 
                Dim prcnt As Double = (100 * myCurrLineCount) / myEstLineCount
                ' The line estimate can be lower than the real count, so the raw figure may pass
                ' 100; it is held at 98. With an estimate of 0 the division gives infinity, which
                ' this cap also turns into 98.
                If prcnt > 98 Then prcnt = 98
                RaiseEvent FileReadProgress(myEstLineCount, myCurrLineCount, prcnt, myCurrLine)
                ' Reset progress counter
                myLineProgCounter = 0
            End If
        End If
        ' Lets the XML > Line function work with the reader method too.
        Return myCurrLine
    End Function

    Public ReadOnly Property TagText As String
        Get
            Return Trim(myTagText)
        End Get
    End Property

    Public ReadOnly Property TagTextEnd As String
        Get
            ' Gives "/" plus the tag name. That is the TagText a closing line such as "</Model>"
            ' produces, so a read loop can stop when TagText equals this value.
            Return "/" & Trim(myTagText)
        End Get
    End Property

    Public ReadOnly Property Tag As String
        Get
            Return myTag
        End Get
    End Property

    ' Get the value from the XML, string
    Public ReadOnly Property ValString As String
        Get
            Return myVal
        End Get
    End Property

    ' Get the value from the XML, boolean
    Public ReadOnly Property ValBool As Boolean
        Get
            If myVal <> "" Then
                ' Empty maps to False. Any other text that CType cannot read as a Boolean throws
                ' InvalidCastException.
                Return CType(myVal, Boolean)
            Else
                Return False
            End If
        End Get
    End Property

    ' Get the value from the XML file, integer
    Public ReadOnly Property ValInteger As Integer
        Get
            If myVal <> "" Then
                ' Empty maps to 0. Non-numeric text throws, and fractional text is rounded.
                Return CType(myVal, Integer)
            Else
                Return 0
            End If
        End Get
    End Property

    ' Get the value from the XML file, double
    Public ReadOnly Property ValDouble As Double
        Get
            If myVal <> "" Then
                ' The implicit string-to-Double conversion uses the current culture's decimal
                ' separator, as does ToString in WriteValueLine(Double).
                Return myVal
            Else
                Return 0.0
            End If
        End Get
    End Property

    ' Get the value from the XML file, Color
    Public ReadOnly Property ValRGBColor As Color
        Get
            If Not myVal = "" Then
                Return xApp.StringRGBToColor(myVal)
            Else
                Return Drawing.Color.Black
            End If
        End Get
    End Property

    Public Function AttributeList() As String
        Return ValString
    End Function

    ''' <summary>
    ''' Returns a 1-based array with index 0 left empty. Pair text a="1" b="2" gives
    ''' {Nothing,"1","2"}. Plain text "1,2,3" split on inSep gives {Nothing,"1","2","3"}. Empty text
    ''' gives a single empty element, so the upper bound is 0.
    ''' </summary>
    Public Function AttributesString(Optional ByVal inSep As String = ",") As String()
        Dim inString As String, outStrings() As String, sepChars() As Char
        Dim n As Integer, k As Integer, m As Integer, outText As String
        ' Set delim into a char array
        inString = ValString : sepChars = inSep.ToCharArray()

        ' Split depends on the string type so set up options
        inString = inString.Trim()
        If Not (inString = "") Then
            ' Can be an empty string if the variable is defined as a pair list in the XML but
            ' has not value. For example, our group list in Block Layout will be empty when it 
            ' first comes over. When we send it back the XML writer has to pass it as a pair list
            ' because it will start with a sup-var that gives the list size, so as to prevent later
            '  parsing errors.

            'Is the string to be split in pair=value format or just value (comma)
            k = InStr(inString, "=")
            ' Any "=" switches to pair parsing, so a plain list must not contain "=", and pair
            ' values must not contain "=" or quote characters.
            If k > 0 Then
                ' Set up for split command
                inString = inString + " "
                Dim sp() As String = {"="}
                Dim sepC() As Char = sp(0).ToCharArray
                'Split the string
                Dim inStrings() As String = inString.Split(sepC)
                n = inStrings.GetUpperBound(0)
                ReDim outStrings(n)

                For k = 1 To n
                    'extract values
                    m = InStr(inStrings(k), xApp.Quotes)
                    ' Each piece after an "=" must hold a quoted value. Without both quotes, the
                    ' length passed to Mid goes negative and Mid throws.
                    Dim m2 As Integer = InStr(m + 1, inStrings(k), xApp.Quotes)

                    outText = Mid(inStrings(k), m + 1, m2 - m - 1)
                    outStrings(k) = outText
                Next k
            Else
                ' Can be an empty list if the variable is defined as a pair list in the XML
                Dim inStrings() As String = inString.Split(sepChars)
                n = inStrings.GetUpperBound(0)
                ReDim outStrings(n + 1)

                For k = 0 To n
                    outStrings(k + 1) = inStrings(k)
                Next k
            End If
        Else
            ReDim outStrings(n)
        End If
        Return outStrings
    End Function

    ''' <summary>
    ''' Same layout and rules as AttributesString, but each value is converted by CDbl, and
    ''' non-numeric text throws InvalidCastException.
    ''' </summary>
    Public Function AttributesDouble(Optional ByVal inSep As String = ",") As Double()
        Dim inString As String, outNumbers() As Double, sepChars() As Char
        Dim n As Integer, k As Integer, m As Integer, outText As String
        ' Set delim into a char array
        inString = ValString : sepChars = inSep.ToCharArray()

        ' Split depends on the string type so set up options
        inString = inString.Trim()
        If Not (inString = "") Then
            ' Can be an empty string if the variable is defined as a pair list in the XML but
            ' has not value. For example, our group list in Block Layout will be empty when it 
            ' first comes over. When we send it back the XML writer has to pass it as a pair list
            ' because it will start with a sup-var that gives the list size, so as to prevent later
            '  parsing errors.

            'Is the string to be split in pair=value format or just value (comma)
            k = InStr(inString, "=")
            If k > 0 Then
                ' Set up for split command
                inString = inString + " "
                Dim sp() As String = {"="}
                Dim sepC() As Char = sp(0).ToCharArray
                'Split the string
                Dim inStrings() As String = inString.Split(sepC)
                n = inStrings.GetUpperBound(0)
                ReDim outNumbers(n)

                For k = 1 To n
                    'extract values
                    m = InStr(inStrings(k), xApp.Quotes)
                    Dim m2 As Integer = InStr(m + 1, inStrings(k), xApp.Quotes)

                    outText = Mid(inStrings(k), m + 1, m2 - m - 1)
                    outNumbers(k) = CDbl(outText)
                Next k
            Else
                ' Can be an empty list if the variable is defined as a pair list in the XML
                Dim inStrings() As String = inString.Split(sepChars)
                n = inStrings.GetUpperBound(0)
                ReDim outNumbers(n + 1)

                For k = 0 To n
                    outNumbers(k + 1) = CDbl(inStrings(k))
                Next k
            End If
        Else
            ReDim outNumbers(n)
        End If
        Return outNumbers
    End Function

    ''' <summary>
    ''' For pair text, returns 2n+1 entries: names at 1..n and their values at n+1..2n. For example,
    ''' a="1" b="2" gives {Nothing,"a","b","1","2"}. This is the layout the Find...FromPairList
    ''' functions expect. Plain lists come back in the AttributesString layout instead.
    ''' </summary>
    Public Function AttributesPairString(Optional ByVal inSep As String = ",") As String()
        Dim inString As String, outStrings() As String, sepChars() As Char
        Dim n As Integer, k As Integer, m As Integer, outText As String
        Dim si As Integer, allstrings() As String, i As Integer, L As Integer
        ' Set delim into a char array
        inString = ValString : sepChars = inSep.ToCharArray()

        ' Split depends on the string type so set up options
        inString = inString.Trim()
        If Not (inString = "") Then
            ' Can be an empty string if the variable is defined as a pair list in the XML but
            ' has not value. For example, our group list in Block Layout will be empty when it 
            ' first comes over. When we send it back the XML writer has to pass it as a pair list
            ' because it will start with a sup-var that gives the list size, so as to prevent later
            '  parsing errors.

            'Is the string to be split in pair=value format or just value (comma)
            k = InStr(inString, "=")
            If k > 0 Then
                ' Set up for split command
                inString = inString + " "
                Dim sp() As String = {"="}
                Dim sepC() As Char = sp(0).ToCharArray
                'Split the string
                Dim inStrings() As String = inString.Split(sepC)
                n = inStrings.GetUpperBound(0)
                ReDim outStrings(n)

                For k = 1 To n
                    'extract values
                    m = InStr(inStrings(k), xApp.Quotes)
                    Dim m2 As Integer = InStr(m + 1, inStrings(k), xApp.Quotes)

                    outText = Mid(inStrings(k), m + 1, m2 - m - 1)
                    outStrings(k) = outText
                Next k
                Dim ns As Integer
                ReDim allstrings(n)
                ' The text before the first "=" is taken whole as the first name, so the value
                ' string must start directly with a name.
                allstrings(1) = inStrings(0)
                For si = 1 To n - 1
                    L = Len(inStrings(si))
                    ' Walks back to the last space in the piece and takes what follows as the next
                    ' name. Names must therefore be written with no space before "=", as
                    ' WriteAttributeLine does. A piece with no space reaches i = 1, where Mid gets
                    ' start 0 and throws.
                    For i = L To 1 Step -1
                        If Mid(inStrings(si), i - 1, 1) = " " Then
                            allstrings(si + 1) = Microsoft.VisualBasic.Right(inStrings(si), L - i + 1) : Exit For
                        End If
                    Next
                Next
                ' Grows to n*2 while keeping the names; the values fill the upper half.
                ReDim Preserve allstrings(n * 2)
                For ns = 1 To n
                    allstrings(n + ns) = outStrings(ns)
                Next
                Return allstrings
            Else
                ' Can be an empty list if the variable is defined as a pair list in the XML
                Dim inStrings() As String = inString.Split(sepChars)
                n = inStrings.GetUpperBound(0)
                ReDim outStrings(n + 1)

                For k = 0 To n
                    outStrings(k + 1) = inStrings(k)
                Next k
            End If
        Else
            ReDim outStrings(n)
        End If
        Return outStrings
    End Function

    ''' <summary>
    ''' Expects the AttributesPairString layout. An upper bound of 4 gives n = 2: names at 1 and 2,
    ''' values at 3 and 4. An upper bound of 0 or 1 returns inDefVal. Option Compare Text makes the
    ''' name match case-insensitive.
    ''' </summary>
    Public Shared Function FindStrAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As String) As String
        ' Search the list input list of strings for any tags with the same name as the tag input
        ' and then return the value of that tag. Note that the inputs and the result are Pair List
        ' tagged attribute/values. Let cXMLFile read it as a string and then use this to get the
        ' value for one of the tags. All the APIs are static so you never need to have a reader created
        ' in the client to use them, just selectively interpret the tags and/or attributes.
        Dim n As Integer, k As Integer, i As String = inDefVal
        n = inList.GetUpperBound(0) \ 2
        For k = 1 To n
            If inList(k) = inTag Then
                ' The first matching name wins even when its value is empty. The typed lookups
                ' instead skip empty values and keep searching.
                i = inList(n + k) : Exit For
            End If
        Next k
        Return i
    End Function

    Public Shared Function FindDblAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Double) As Double
        ' Search the list input list of strings for any tags with the same name as the tag input
        ' and then return the value of that tag. Note that the inputs and the result are Pair List
        ' tagged attribute/values. Let cXMLFile read it as a double and then use this to get the
        ' value for one of the tags. All the APIs are static so you never need to have a reader created
        ' in the client to use them, just selectively interpret the tags and/or attributes.
        Dim n As Integer, k As Integer, i As Double = inDefVal
        n = inList.GetUpperBound(0) \ 2
        For k = 1 To n
            If inList(k) = inTag Then
                If Not (inList(n + k) = "") Then
                    ' Read in the current culture, as the writers write it and as the pair-list
                    ' reader above reads it.
                    i = CDbl(inList(n + k)) : Exit For
                End If
            End If
        Next k
        Return i
    End Function

    Public Shared Function FindIntAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Integer) As Integer
        ' Search the list input list of strings for any tags with the same name as the tag input
        ' and then return the value of that tag. Note that the inputs and the result are Pair List
        ' tagged attribute/values. Let cXMLFile read it as a integer and then use this to get the
        ' value for one of the tags. All the APIs are static so you never need to have a reader created
        ' in the client to use them, just selectively interpret the tags and/or attributes.
        Dim n As Integer, k As Integer, i As Integer = inDefVal
        n = inList.GetUpperBound(0) \ 2
        For k = 1 To n
            If inList(k) = inTag Then
                If Not (inList(n + k) = "") Then
                    ' Integer.Parse throws on text such as "2.5" or "abc".
                    i = Integer.Parse(inList(n + k)) : Exit For
                End If
            End If
        Next k
        Return i
    End Function

    Public Shared Function FindBoolAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Boolean) As Boolean
        ' Search the list input list of strings for any tags with the same name as the tag input
        ' and then return the value of that tag. Note that the inputs and the result are Pair List
        ' tagged attribute/values. Let cXMLFile read it as a boolean and then use this to get the
        ' value for one of the tags. All the APIs are static so you never need to have a reader created
        ' in the client to use them, just selectively interpret the tags and/or attributes.
        Dim n As Integer, k As Integer, i As Boolean = inDefVal
        n = inList.GetUpperBound(0) \ 2
        For k = 1 To n
            If inList(k) = inTag Then
                If Not (inList(n + k) = "") Then
                    ' Only "True" or "False" parse, in any case and with surrounding spaces
                    ' allowed; anything else throws.
                    i = Boolean.Parse(inList(n + k)) : Exit For
                End If
            End If
        Next k
        Return i
    End Function

    Public Shared Function FindRGBAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Color) As Color
        ' Search the list input list of strings for any tags with the same name as the tag input
        ' and then return the value of that tag. Note that the inputs and the result are Pair List
        ' tagged attribute/values. Let cXMLFile read it as a Color and then use this to get the
        ' value for one of the tags. All the APIs are static so you never need to have a reader created
        ' in the client to use them, just selectively interpret the tags and/or attributes.
        Dim n As Integer, k As Integer, i As Color = inDefVal
        n = inList.GetUpperBound(0) \ 2
        For k = 1 To n
            If inList(k) = inTag Then
                If Not (inList(n + k) = "") Then
                    ' Returns the first matching name that has a non-empty value.
                    Return xApp.StringRGBToColor(inList(n + k))
                End If
            End If
        Next k
        Return i
    End Function

#End Region

#Region "XML Write File methods..."

    Public Function WriteHeaderLine(ByVal inTag As String) As Boolean
        Dim outText As String
        outText = "<?xml version=" & xApp.Quotes & "1.0" & xApp.Quotes & "?>"
        WriteLine(outText)
    End Function

    Public Function WriteNodeStart(ByVal inTag As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outText As String
        outText = GetIndentTabs(inTabs) & "<" & inTag & ">"
        WriteLine(outText)
    End Function

    Public Function WriteNodeEnd(ByVal inTag As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outText As String
        outText = GetIndentTabs(inTabs) & "</" & inTag & ">"
        WriteLine(outText)
    End Function

    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outText As String
        ' inVal is written without escaping, so a value containing "</" ends early when read back
        ' by GetTagAndValueFromXMLLine.
        outText = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal & "</" & inTag & ">"
        WriteLine(outText)
    End Function

    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As Double, ByVal inTabs As Integer) As FunctionResponse
        Dim outText As String
        ' ToString uses the current culture, so a file written under one decimal separator may not
        ' read back under another.
        outText = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal.ToString & "</" & inTag & ">"
        WriteLine(outText)
    End Function

    ''' <summary>
    ''' A Nothing value writes no line at all, so the element is missing when read back rather than
    ''' empty.
    ''' </summary>
    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As Object, ByVal inTabs As Integer) As FunctionResponse
        Dim outText As String
        If Not (inVal Is Nothing) Then
            outText = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal.ToString & "</" & inTag & ">"
            WriteLine(outText)
        End If
    End Function

    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, ByVal inList As String) As FunctionResponse
        Dim outText As String
        outText = GetIndentTabs(inTabs)
        outText = outText & "<" & inTag & " "
        ' inList is written as given and must already be name="value" text for the attribute
        ' readers to parse.
        outText = outText & inList & " "
        outText = outText & "/>"
        WriteLine(outText)
    End Function

    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, ByVal ParamArray inVals() As String) As FunctionResponse
        Dim n As Integer, k As Integer, outText As String
        n = inVals.GetUpperBound(0)
        outText = GetIndentTabs(inTabs)
        outText = outText & "<" & inTag & " "
        ' Takes alternating name, value arguments. For example, ("a","1","b","2") writes <tag
        ' a="1" b="2" />. With an odd count the last name is dropped.
        For k = 0 To n - 1 Step +2
            ' The trailing space before "/>" is read back as part of the value text.
            outText = outText & inVals(k) & "=" & xApp.Quotes & inVals(k + 1) & xApp.Quotes & " "
        Next k
        outText = outText & "/>"
        WriteLine(outText)
    End Function

    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, _
    ByVal inTags() As String, ByVal inVals() As Double) As FunctionResponse

        Dim n As Integer, k As Integer, outText As String, n1 As Integer
        n = inTags.GetUpperBound(0)
        n1 = inVals.GetUpperBound(0)
        outText = GetIndentTabs(inTabs)
        ' Both arrays are 1-based with index 0 skipped. If their upper bounds differ, nothing is
        ' written.
        If Not (n = n1) Then
            Exit Function
        End If
        outText = outText & "<" & inTag & " "
        For k = 1 To n
            outText = outText & inTags(k) & "=" & xApp.Quotes & CStr(inVals(k)) & xApp.Quotes & " "
        Next k
        outText = outText & "/>"
        WriteLine(outText)
    End Function

#End Region

#Region "Basic write methods..."

    ''' <summary>
    ''' Returns False when the file is closed or PrintLine fails, without raising.
    ''' </summary>
    Public Overridable Function WriteLine(ByVal inText As String) As Boolean
        If Not myFileIsOpen Then
            Return False
        End If
        Try
            PrintLine(myFileNo, inText)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetIndentTabs(ByVal inN As Integer) As String
        Dim outt As String = ""
        ' A zero or negative count gives no indent.
        For k = 1 To inN
            outt = outt & myTabText
        Next k
        Return outt
    End Function

#End Region

#Region "Map an XML line to a tag and its value..."

    ''' <summary>
    ''' &lt;Width&gt;12.5&lt;/Width&gt; gives tag "&lt;Width&gt;", TagText "Width" and value "12.5".
    ''' &lt;Pt x="1" y="2" /&gt; gives tag "&lt;Pt&gt;", TagText "Pt " with a trailing space, and
    ''' value x="1" y="2" with a trailing space. &lt;/Model&gt; gives TagText "/Model" and an empty
    ''' value. Returns False only when the line has no "&lt;".
    ''' </summary>
    Public Shared Function GetTagAndValueFromXMLLine(ByVal inLin As String, ByRef outTag As String, ByRef outVal As String, _
    Optional ByRef outTagText As String = "") As Boolean
        ' Given an XML line of the form "< Tag = Value > </ Tag >"
        ' Figure out what the tag and its value are. If no value. empty the
        ' value string has no tag part.
        Dim start1, start2, start3, et1, et2, ea As Integer
        et2 = -1 : start1 = 1 ' end tag position and start point 
        start2 = InStr(start1, inLin, "<")
        If start2 > 0 Then
            start3 = InStr(start2 + 1, inLin, ">")
            et2 = InStr(start3 + 1, inLin, "</")
            et1 = InStr(start2 + 1, inLin, "/>")
            ' Catch case where value not in quotes or is an expression instead of a value
            If et1 < 1 And start3 > start2 Then
                ' An opening tag with quoted attributes but no "/>" is treated as self-closing,
                ' with the value ending at ">".
                If InStr(start2 + 1, inLin, "=" & xApp.Quotes) > start2 Then et1 = start3
            End If
            If et1 > 0 Then
                ' Have an end clause so only need to see if there are any values to parse
                ea = InStr(start2 + 1, inLin, " ")
                ' With no space, as in <Empty/>, the outputs keep whatever the caller passed in;
                ' ReadNextLine clears them first.
                If ea > 0 Then
                    outTag = Mid(inLin, start2, ea - start2) & ">"
                    outTagText = Mid(inLin, start2 + 1, ea - start2)
                    outVal = Mid(inLin, ea + 1, et1 - ea - 1)
                End If
            Else
                ' Have a pair of values between the <> char, extract them
                If start3 > 0 And start3 > start2 Then
                    outTag = Mid(inLin, start2, start3 - start2 + 1)
                    outTagText = Mid(inLin, start2 + 1, start3 - start2 - 1)
                End If
                ' Without a closing "</" on the same line, as on a node start line, the value is
                ' empty.
                If et2 > 0 Then
                    et1 = InStr(et2 + 1, inLin, ">")
                    outVal = Mid(inLin, start3 + 1, et2 - start3 - 1)
                Else
                    outVal = ""
                End If
            End If
            Return True
        Else
            outVal = "" : outTag = "" : Return False
        End If
    End Function

#End Region

End Class

End Namespace
