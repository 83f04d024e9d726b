Namespace Common
''' <summary>
''' An object that writes itself to, and reads itself from, an XML data file (cXMLFile).
''' </summary>
''' <remarks></remarks>
Public Interface iXMLDataFile
    ''' <summary>
    ''' Writes the object as a node of inFile, indented by inTabs.
    ''' </summary>
    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    ''' <summary>
    ''' Reads the object from inFile up to the line with inEndTag.
    ''' </summary>
    Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
End Interface
End Namespace
