' Describes grid cells that each span a row and column range and show either a 2D view or a
' picture file, plus a 1-based list of such cells. Each constructor sets the range and one content
' source. The view methods do nothing while the view has a zero ScaleX or no entities. DrawImage
' loads the picture, maps the target rectangle to device pixels and draws the picture either
' stretched or centred with its aspect ratio kept. WriteToXML and ReadFromXML save and restore a
' cell as a CellView block, and ReadFromXML matches child tags by name, so their order does not
' matter when reading.
Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Row1 to Col2 give the grid range. The content comes from View2D or ImageFile, depending on which
''' constructor was used.
''' </summary>
Public Structure sCellView2D
    Public Row1 As Integer
    Public Row2 As Integer
    Public Col1 As Integer
    Public Col2 As Integer
    ''' <summary>
    ''' Saved to and restored from XML with the cell, but no drawing method here applies it.
    ''' </summary>
    Public Margins As sMargins2D
    Public View2D As sView2D
    Public ImageFile As String
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inRow1 As Integer, ByVal inRow2 As Integer, _
                   ByVal inCol1 As Integer, ByVal inCol2 As Integer, _
                   ByVal inView As sView2D)
        Row1 = inRow1
        Row2 = inRow2
        Col1 = inCol1
        Col2 = inCol2
        View2D = inView
    End Sub
    Public Sub New(ByVal inRow1 As Integer, ByVal inRow2 As Integer, _
                   ByVal inCol1 As Integer, ByVal inCol2 As Integer, _
                   ByVal inImageFile As String)
        Row1 = inRow1
        Row2 = inRow2
        Col1 = inCol1
        Col2 = inCol2
        ImageFile = inImageFile

    End Sub
    Public Sub ScaleToFitRectangle(ByVal inRect As cRectangle2D, _
                                   Optional ByVal KeepAspectRatio As Boolean = True)
        ' The image-file constructor never assigns View2D, so such a cell has ScaleX zero and no
        ' entities, and there is nothing to fit.
        If View2D.ScaleX = 0 Then Exit Sub
        If View2D.Entities Is Nothing Then Exit Sub

        View2D.ScaleToFitInRectangle(inRect, KeepAspectRatio)
    End Sub

    Public Function Draw2D(ByVal inPaper As Graphics, _
                           ByVal inViewer As cGraphicViewerGDI) As Boolean

        If View2D.ScaleX = 0 Then Exit Function
        If View2D.Entities Is Nothing Then Exit Function
        View2D.Draw2D(inPaper, inViewer)
    End Function


    ''' <summary>
    ''' Reloads ImageFile on every call. Any failure, such as a missing or unreadable file, is
    ''' caught and nothing is drawn.
    ''' </summary>
    Public Function DrawImage(ByVal inRect As cRectangle2D, _
                           ByVal inPaper As Graphics, _
                             ByVal inViewer As cGraphicViewerGDI, _
                          Optional ByVal KeepAspectRatio As Boolean = True) As Boolean
        Dim Ima As Drawing.Image = Nothing
        Dim dxim As Single, dyim As Single
        Dim wim As Double, him As Double
        Dim xim As Single, yim As Single, wscrim As Single, hscrim As Single
        Dim rratiox As Single, rratioy As Single, ratio As Single

        Try
            ' Image.FromFile keeps the file open until the image is disposed, which the Finally
            ' block does.
            Ima = Drawing.Image.FromFile(ImageFile)
            ' The device Y of Y1 is treated as the lower edge; subtracting dyim later reaches the
            ' top-left corner that Graphics.DrawImage expects.
            xim = inViewer.ProjectedToDeviceX(inRect.X1)
            yim = inViewer.ProjectedToDeviceY(inRect.Y1)
            wscrim = inViewer.ProjectedToDeviceW(inRect.Width)
            hscrim = inViewer.ProjectedToDeviceH(inRect.Height)

            'get the image width and height
            wim = Ima.Width
            him = Ima.Height

            dyim = hscrim
            If KeepAspectRatio Then 'get offset on x and y
                rratiox = wscrim / wim
                rratioy = hscrim / him
                ' The smaller ratio makes the whole picture fit inside the rectangle.
                If rratiox < rratioy Then
                    ratio = rratiox
                Else : ratio = rratioy
                End If
                ' Example: device rectangle 200x100 and image 400x100 give ratio 0.5, dxim 0, dyim
                ' 100 - 0.5*(100-50) = 75, size 200x50. The picture then leaves 25 pixels above
                ' and 25 below.
                dxim = 0.5F * (wscrim - wim * ratio)
                dyim = hscrim - 0.5F * (hscrim - him * ratio)
                wscrim = wim * ratio
                hscrim = him * ratio
            End If

            ' Without KeepAspectRatio dxim stays zero, dyim is the full device height and the
            ' picture is stretched to the full device size.
            xim += dxim
            yim -= dyim

            inPaper.DrawImage(Ima, xim, yim, wscrim, hscrim)


        Catch Excep As Exception

        Finally
            ' Runs on success and on failure, so the file is released either way.
            If Ima IsNot Nothing Then Ima.Dispose()
        End Try

    End Function

    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        ' The block holds Location (grid range), Margins, the ViewInCell view and ImageFile,
        ' closed by /CellView.
        inFile.WriteNodeStart("CellView", inTabs)
        inFile.WriteAttributeLine("Location", inTabs + 1, _
                                  "Row1", xApp.DblToStr(Row1), _
                                  "Row2", xApp.DblToStr(Row2), _
                                  "Col1", xApp.DblToStr(Col1), _
                                  "Col2", xApp.DblToStr(Col2))


        ' Forces the tag that ReadFromXML looks for, whatever tag the view carried before.
        View2D.XMLTag = "ViewInCell"
        Margins.WriteAttributesToXML(inFile, inTabs + 1, "Margins")
        View2D.WriteToXML(inFile, inTabs + 1)
        inFile.WriteValueLine("ImageFile", ImageFile, inTabs + 1)
        inFile.WriteNodeEnd("CellView", inTabs)
    End Sub

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or "/CellView".
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim aL() As String
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Location"
                    ' Any attribute missing from the line reads as 0.
                    aL = inFile.AttributesPairString
                    Row1 = cXMLFile.FindIntAttrFromPairList(aL, "Row1", 0)
                    Row2 = cXMLFile.FindIntAttrFromPairList(aL, "Row2", 0)
                    Col1 = cXMLFile.FindIntAttrFromPairList(aL, "Col1", 0)
                    Col2 = cXMLFile.FindIntAttrFromPairList(aL, "Col2", 0)
                Case "Margins"
                    aL = inFile.AttributesPairString
                    ' Constructor order is Top, Left, Bot, Right, Absolute. Missing sizes default
                    ' to 0 and Absolute defaults to True.
                    Margins = New sMargins2D(cXMLFile.FindDblAttrFromPairList(aL, "Top", 0), cXMLFile.FindDblAttrFromPairList(aL, "Left", 0), _
                                             cXMLFile.FindDblAttrFromPairList(aL, "Bot", 0), cXMLFile.FindDblAttrFromPairList(aL, "Right", 0), _
                                             cXMLFile.FindBoolAttrFromPairList(aL, "Absolute", True))
                Case "ViewInCell"
                    View2D.XMLTag = "ViewInCell"
                    View2D.ReadFromXML(inFile, "/ViewInCell")
                Case "ImageFile"
                    ImageFile = inFile.ValString
                ' The loop also ends at end of file, keeping whatever fields were read so far.
                Case inEndTag, "/CellView"
                    Exit Do
            End Select
        Loop
    End Sub

End Structure

''' <summary>
''' Items is used from index 1. Slot 0 stays unused.
''' </summary>
Public Structure sCellViews2D
    Public Items() As sCellView2D
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inCount As Integer)
        ' ReDim creates inCount+1 slots (0 to inCount), so the list starts with inCount default
        ' cells at indexes 1 to inCount.
        ReDim Items(inCount)
    End Sub
    Public Function Count() As Integer
        If Items Is Nothing Then Return 0
        ' The upper bound counts slots 1 onward. A list created with New(0) therefore reports 0.
        Return Items.GetUpperBound(0)
    End Function
    Default Public Property Item(ByVal Index As Integer) As sCellView2D
        Get
            ' An index outside 1 to Count returns a default cell. A set with such an index is
            ' ignored.
            If Index > 0 And Index <= Count() Then Return Items(Index)
        End Get
        Set(ByVal value As sCellView2D)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inCall As sCellView2D)
        Dim rcount As Integer = Count() + 1
        ' With Items still Nothing, Count is 0 and the first cell lands at index 1.
        ReDim Preserve Items(rcount)
        Items(rcount) = inCall
    End Sub
End Structure

End Namespace
