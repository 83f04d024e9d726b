' Keeps XML text as an in-memory, 1-based string array that the cXMLFile line reader and writer
' work on, and saves it to or loads it from a disk file. Slot 0 is never read or written;
' myEstLineCount is the last usable slot and myCurrLineCount is the last line read or written.
' After writing or ReadFromFile, GotoBegining must be called before ReadNextLine, because the
' counter then sits at the end.
Imports ZENLELIX.ZENLELIXCommon

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassIDAttribute("f9c60ea8-b266-42b5-9131-927ccef73ac9")> _
Public Class cXMLArray
    Inherits cXMLFile

    Private myArray() As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal inVal() As String)
        MyBase.New()

        myArray = inVal
        If (myArray IsNot Nothing) Then
            myEstLineCount = myArray.GetUpperBound(0)
            myCurrLineCount = 0
            myLineProgCounter = 0
            ' Progress step of one percent of the lines, rounded by CInt.
            myLineCountStep = CInt(myEstLineCount / 100)
        Else
            myEstLineCount = 0
            myCurrLineCount = 0
        End If
    End Sub

    Public Sub GotoBegining()
        myCurrLineCount = 0
        myLineProgCounter = 0
    End Sub

    Public Overrides Function EOF() As Boolean
        If (myCurrLineCount < myEstLineCount) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Advances the counter first, so the first call returns slot 1. Each line is trimmed, and its
    ''' tag, value and tag text are cleared and then parsed into the inherited fields. Past the end
    ''' it returns an empty string and leaves those fields unchanged.
    ''' </summary>
    Public Overrides Function ReadNextLine() As String

        If (myCurrLineCount < myEstLineCount) Then
            myLineProgCounter = myLineProgCounter + 1
            myCurrLineCount = myCurrLineCount + 1
            myTag = ""
            myVal = ""
            myTagText = ""
            myCurrLine = myArray(myCurrLineCount)
            myCurrLine = Trim(myCurrLine)
            Call GetTagAndValueFromXMLLine(myCurrLine, myTag, myVal, myTagText)
            Return myCurrLine
        End If
        Return ""

    End Function

    Public Function CloseArray() As Boolean

        ' Trims spare capacity so the upper bound equals the line count.
        ReDim Preserve myArray(myCurrLineCount)
        myEstLineCount = myCurrLineCount

    End Function

    Public Function GetArray() As String()

        Return myArray

    End Function

    Public Sub SetArray(ByVal inVal() As String)

        myArray = inVal
        myEstLineCount = inVal.GetUpperBound(0)
        myCurrLineCount = 0
        myLineProgCounter = 0

    End Sub

    Public Overrides Function WriteLine(ByVal inText As String) As Boolean

        ' Grows by 1000 slots at a time; the first write to an empty instance allocates slots 0 to
        ' 1000.
        myCurrLineCount = myCurrLineCount + 1
        If (myCurrLineCount > myEstLineCount) Then
            myEstLineCount = myEstLineCount + 1000
            ReDim Preserve myArray(myEstLineCount)
        End If
        myArray(myCurrLineCount) = inText

    End Function

    Public Function SaveToFile(ByVal inFile As String) As Boolean

        Dim n As Integer
        Dim f As Integer

        Call CloseArray()

        f = FreeFile()
        FileOpen(f, inFile, OpenMode.Output)

        For n = 1 To myCurrLineCount
            PrintLine(f, myArray(n))
        Next

        FileClose(f)

    End Function

    Public Function ReadFromFile(ByVal inFile As String) As Boolean

        Dim x As String
        Dim f As Integer

        f = FreeFile()
        FileOpen(f, inFile, OpenMode.Input)

        While Not FileSystem.EOF(f)
            x = LineInput(f)
            WriteLine(x)
        End While

        FileClose(f)

        Call CloseArray()

    End Function
End Class
End Namespace
