Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Structure sView2D
    ''' <summary>
    ''' Sets Bounds to the box around the grid systems, points, lines, areas, polylines,
    ''' annotations, dimension lines, rebar calls and tables. A view holding none of them takes its
    ''' outline as bounds.
    ''' </summary>
    Public Sub ComputeBounds()
        ' aB starts as sBounds2D(0), and each set that exists is handed it ByRef in turn through
        ' UpdateBounds, so all of them act on the same box.
        Dim aB As New sBounds2D(0)
        If GridSystems IsNot Nothing Then GridSystems.UpdateBounds(aB)
        If Points IsNot Nothing Then Points.UpdateBounds(aB)
        If Lines IsNot Nothing Then Lines.UpdateBounds(aB)
        If Areas IsNot Nothing Then Areas.UpdateBounds(aB)
        If Plines IsNot Nothing Then Plines.UpdateBounds(aB)
        Annotations.UpdateBounds(aB)
        If DimLines IsNot Nothing Then DimLines.UpdateBounds(aB)
        If RebarCalls IsNot Nothing Then RebarCalls.UpdateBounds(aB)
        If Tables IsNot Nothing Then Tables.UpdateBounds(aB)
        ' If no set left a valid box, Outline is used instead; with no Outline either, Bounds
        ' keeps whatever value it had before this call.
        If aB.IsValid Then
            Bounds = aB
        ElseIf Outline IsNot Nothing Then
            Bounds = New sBounds2D(Outline)
        End If
    End Sub

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or the closing tag.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim aL() As String
        ' With no tag set, "View2D" is taken, so the loop's stop case below still has a closing
        ' tag to match.
        If XMLTag = "" Then XMLTag = "View2D"
        ' One line is read per pass and chosen by its tag text; tags not listed are skipped, and
        ' without a stop tag the loop runs to the end of the file.
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ViewCaption"
                    ' Nested parts read up to their own closing tag, so this loop resumes after
                    ' them.
                    Caption.ReadFromXML(inFile, "/ViewCaption")
                Case "cDisplayUnit.eType"
                    UnitsType = inFile.ValString
                Case "BasicTextH"
                    BasicTextH = inFile.ValDouble
                Case "BasicSymbH"
                    BasicSymbH = inFile.ValDouble
                Case "BasicLineTh"
                    BasicLineTh = inFile.ValDouble
                Case "ScaleX"
                    ScaleX = inFile.ValDouble
                Case "ScaleY"
                    ScaleY = inFile.ValDouble
                Case "ObjectType"
                    ObjType = inFile.ValString
                Case "ObjMatType"
                    ObjMatType = inFile.ValInteger
                Case "ViewType"
                    ViewType = inFile.ValString
                Case "BaseViewID"
                    BaseViewID = inFile.ValString
                Case "MembTag"
                    MembTag = inFile.ValString
                Case "Edited"
                    Edited = inFile.ValBool
                ' Both tags share one parse. Each lookup is given 0 as its fallback, so for
                ' example X1="0" Y1="0" X2="10" with no Y2 gives the box (0,0)-(10,0).
                Case "Bounds2DPrev", "Bounds2D"
                    aL = inFile.AttributesPairString
                    Dim aB As New sBounds2D(cXMLFile.FindDblAttrFromPairList(aL, "X1", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y1", 0), _
                                            cXMLFile.FindDblAttrFromPairList(aL, "X2", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y2", 0))
                    ' TagText still holds the tag just matched, and it decides whether the box
                    ' goes to Bounds or to BoundsPrev.
                    If inFile.TagText = "Bounds2D" Then Bounds = aB Else BoundsPrev = aB
                Case "Outline"
                    aL = inFile.AttributesPairString
                    ' Outline takes a corner and then a width and a height (W, H), not a second
                    ' corner as the bounds tags do.
                    Outline = New cRectangle2D(cXMLFile.FindDblAttrFromPairList(aL, "X1", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y1", 0), _
                                               cXMLFile.FindDblAttrFromPairList(aL, "W", 0), cXMLFile.FindDblAttrFromPairList(aL, "H", 0))
                Case "GridSystems2D"
                    ' A set is only created when it is missing, so a set that already exists is
                    ' read into rather than replaced by a new one.
                    If GridSystems Is Nothing Then GridSystems = New cGridSystems2D(0)
                    GridSystems.ReadFromXML(inFile, "/GridSystems2D")
                Case "Points2D"
                    If Points Is Nothing Then Points = New cPoints2D(0)
                    Points.ReadFromXML(inFile, "/Points2D")
                Case "Lines2D"
                    If Lines Is Nothing Then Lines = New cLines2D(0)
                    Lines.ReadFromXML(inFile, "/Lines2D")
                Case "Polygons2D"
                    If Areas Is Nothing Then Areas = New cPolygons2D(0)
                    Areas.ReadFromXML(inFile, "/Polygons2D")
                Case "Polylines2D"
                    If Plines Is Nothing Then Plines = New cPolyLines2D(0)
                    Plines.ReadFromXML(inFile, "/Polylines2D")
                Case "Annotations2D"
                    ' Unlike the other sets, Annotations is never created here; it is read into as
                    ' it stands.
                    Annotations.ReadFromXML(inFile, "/Annotations2D")
                Case "DimLines"
                    If DimLines Is Nothing Then DimLines = New cDimLines2D(0)
                    DimLines.ReadFromXML(inFile, "/DimLines")
                Case "RebarCalls"
                    If RebarCalls Is Nothing Then RebarCalls = New cLineDotCalls(0)
                    RebarCalls.ReadFromXML(inFile, "/RebarCalls")
                Case "TextTables"
                    If Tables Is Nothing Then Tables = New cTextTables(0)
                    Tables.ReadFromXML(inFile, "/TextTables")
                ' Reading stops at inEndTag or at the closing tag of XMLTag, whichever comes
                ' first. Because XMLTag defaults to "View2D", "/View2D" also ends the read when
                ' the caller passed another end tag.
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select
        Loop
    End Sub
End Structure
End Namespace
