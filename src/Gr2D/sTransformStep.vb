' Stores one transformation step (its kind, coordinate system name, point value, origin, tags and
' parameter set), copies itself, and round-trips part of itself through an XML file. WriteToXML
' emits only TransType, CordSystem and Value inside a TransformStep node, and ReadFromXML restores
' just those three.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
Public Structure sTransformStep
    Public TransType As String
    Public Value As sPoint3Din2D
    Public CordSystem As String
    Public CordOrigin As sOriginPoint
    Public XMLTag, Tag As String


    Public Params As sParameterInTextSet


    Function Clone() As sTransformStep
        Dim Ans As New sTransformStep
        Ans.TransType = Me.TransType
        ' Value goes through its own Clone, while the other members are plain assignments.
        Ans.Value = Value.Clone
        Ans.CordSystem = Me.CordSystem
        Ans.CordOrigin = Me.CordOrigin
        Ans.XMLTag = Me.XMLTag
        Ans.Tag = Me.Tag
        Ans.Params = Me.Params
        Return Ans
    End Function

    Public Function WriteToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As FunctionResponse
        inFile.WriteNodeStart("TransformStep", inTabs)

        inFile.WriteValueLine("TransType", TransType, inTabs + 1)
        inFile.WriteValueLine("CordSystem", CordSystem, inTabs + 1)
        ' All three coordinates share one line as X, Y and Z attributes.
        inFile.WriteAttributeLine("Value", inTabs + 1, "X", Value.X.ToString, "Y", Value.Y.ToString, "Z", Value.Z.ToString)

        inFile.WriteNodeEnd("TransformStep", inTabs)
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or "/TransformStep".
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim aL() As String
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TransType"
                    TransType = inFile.ValString
                Case "CordSystem"
                    CordSystem = inFile.ValString
                Case "Value"
                    aL = inFile.AttributesPairString
                    ' A missing coordinate attribute falls back to 0, so a line with only X and Y
                    ' gives Z = 0.
                    Value = New sPoint3Din2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0), cXMLFile.FindDblAttrFromPairList(aL, "Z", 0))
                ' Reading stops at either end tag, and unrecognised tags are skipped.
                Case inEndTag, "/TransformStep"
                    Exit Do
            End Select
        Loop
    End Sub

End Structure
End Namespace
