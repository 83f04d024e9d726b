' Turns a polyline into marked points: each corner gets one point, each edge gets points spaced by
' distance or by count, and every point takes a caption, a diameter and the shared DrawProps.
' GeneratePatternsFromDefault stores the polyline and copies DefCorner and DefEdge into the
' 1-based Corners and Edges arrays. The parameterless GeneratePoints and GetPointCalls then read
' those arrays and that stored polyline, so that call must come first. The overloads that take a
' polyline or polygon use only the defaults, and WriteToXML saves the defaults, DiaScale and
' DrawProps.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
Public Structure sPointPatternPolyline

    Public DefCorner As sPointPatternPoint
    Public DefEdge As sPointPatternLine

    Public Corners() As sPointPatternPoint
    Public Edges() As sPointPatternLine

    ''' <summary>
    ''' Divisor for point diameters in the default-only GeneratePoints, where zero is treated as 1;
    ''' the parameterless GeneratePoints does not apply it.
    ''' </summary>
    Public DiaScale As Double

    Public DrawProps As sDrawProperties
    Public Alive As Boolean
    ''' <summary>
    ''' Polyline captured by GeneratePatternsFromDefault; the array-based methods expect its point
    ''' count to still match the sizes of Corners and Edges.
    ''' </summary>
    Private mPL As cPolyLine2D
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Corners and Edges stay Nothing until GeneratePatternsFromDefault runs, so before then the
    ''' parameterless GeneratePoints returns no points and GetPointCalls returns no callouts.
    ''' </summary>
    Public Sub New(ByVal inCorner As sPointPatternPoint, ByVal inEdge As sPointPatternLine)
        DefCorner = inCorner
        DefEdge = inEdge
        DiaScale = 1.0#
        Alive = True
    End Sub

    ''' <summary>
    ''' For an N-point polyline, Corners gets bound N and Edges gets bound N-1, one edge per
    ''' consecutive pair of points. Slots from 1 up are filled with copies of the defaults and slot
    ''' 0 of each stays unused. Calling it again discards any per-item edits.
    ''' </summary>
    Public Sub GeneratePatternsFromDefault(ByVal inPL As cPolyLine2D)
        mPL = inPL
        Dim N As Integer
        N = mPL.Points.Count
        Erase Corners
        ReDim Corners(N)
        Erase Edges
        ReDim Edges(N - 1)
        Dim I As Integer
        For I = 1 To N
            Corners(I) = DefCorner
        Next
        For I = 1 To N - 1
            Edges(I) = DefEdge
        Next
    End Sub

    ''' <summary>
    ''' Uses only DefCorner and DefEdge, like the polyline overload; the per-item arrays are not
    ''' consulted.
    ''' </summary>
    Function GeneratePoints(ByVal inPG As cPolygon2D) As cPoints2D
        Dim tPL As New cPolyLine2D(inPG.Points.Points)
        Return GeneratePoints(tPL)
    End Function

    ''' <summary>
    ''' Reads only the defaults and leaves mPL untouched. Corner points are added first and edge
    ''' points after them, and no duplicate removal is done, unlike the parameterless overload.
    ''' </summary>
    Function GeneratePoints(ByVal inPL As cPolyLine2D) As cPoints2D
        Dim N1 As Integer
        N1 = inPL.Points.Count
        Dim nP As Integer
        Dim Pts As New cPoints2D
        Dim DS As Double
        DS = DiaScale
        ' A zero scale falls back to 1 so the divided diameters stay finite.
        If DS = 0.0# Then DS = 1.0#
        If DefCorner.Alive Then
            nP = N1
            ' One slot per vertex; each corner point is a copy of its vertex, restyled with the
            ' default caption, the scaled diameter and DrawProps.
            Pts = New cPoints2D(nP)
            Dim I As Integer
            For I = 1 To nP
                Pts(I) = inPL.Points(I)
                Pts.Points(I).IDName = DefCorner.Caption
                Pts.Points(I).Dia = DefCorner.Dia / DS
                Pts.Points(I).DrawProps = DrawProps
            Next
        End If
        If DefEdge.Alive Then
            ' Spacing mode samples each segment on its own with the False flag, while count mode
            ' spreads TotalNumber points over the whole polyline with GetPointsAlongBoundary.
            If DefEdge.UseSpacing Then
                Dim PtERay As New cPoints2D(0)
                Dim Lns As cLines2D = inPL.GetLines
                Dim tL As Double
                Dim NS As Integer
                Dim tP1 As sPoint2D
                For I = 1 To Lns.Count
                    tL = Lns(I).Length
                    ' A segment no longer than the spacing gets no points. The count is length
                    ' over spacing converted to Integer, which rounds to nearest with ties to
                    ' even: length 10 with spacing 3 gives 3 points, and with spacing 4 gives 2.5,
                    ' rounded to 2.
                    If tL > DefEdge.Specing Then
                        NS = tL / DefEdge.Specing
                        If NS > 0 Then
                            ' A non-zero OffsetFromCL replaces the segment in Lns with its offset
                            ' copy before sampling, so the points lie off the centerline.
                            If DefEdge.OffsetFromCL <> 0.0# Then Lns.Lines(I) = Lns(I).GetOffsetLine(DefEdge.OffsetFromCL)
                            PtERay.Add(Lns(I).GetPointsAlongLength(NS, False))
                        End If
                    End If
                Next
                For I = 1 To PtERay.Count
                    PtERay.Points(I).Dia = DefEdge.Dia / DS
                    PtERay.Points(I).IDName = DefEdge.Caption
                    PtERay.Points(I).DrawProps = DrawProps
                Next
                Pts.Add(PtERay)
            Else
                If DefEdge.TotalNumber > 0 Then
                    Dim tPL As cPoints2D
                    tPL = inPL.GetPointsAlongBoundary(DefEdge.TotalNumber, True)
                    For I = 1 To tPL.Count
                        tPL.Points(I).Dia = DefEdge.Dia / DS
                        tPL.Points(I).IDName = DefEdge.Caption
                        tPL.Points(I).DrawProps = DrawProps
                    Next
                    Pts.Add(tPL)
                End If
            End If
        End If
        Return Pts
    End Function

    ''' <summary>
    ''' Per-item version that reads Corners, Edges and mPL. Each alive corner and each alive edge's
    ''' points are added to PtC as a separate batch. The result then goes through
    ''' RemoveDuplicatesWithoutCloseCheck with the diameter of the last alive corner, or 0 if no
    ''' corner is alive.
    ''' </summary>
    Function GeneratePoints() As cPoints2D
        Dim PtC As New cPoints2D(0)
        Dim Dia As Double
        Dia = 0.0#

        If Not Corners Is Nothing And Not Edges Is Nothing Then

            Dim N As Integer
            N = mPL.Points.Count
            Dim M1 As Integer
            Dim M2 As Integer
            M1 = Corners.GetUpperBound(0)
            M2 = Edges.GetUpperBound(0)
            Dim dS As Double
            ' Fixed at 1, so DiaScale has no effect on this path.
            dS = 1.0#
            ' The arrays must still fit the stored polyline: N corners and N-1 edges. A 5-point
            ' polyline needs Corners bound 5 and Edges bound 4, and any mismatch, such as after
            ' the polyline has changed, yields an empty result.
            If N = M1 And N = M2 + 1 Then
                Dim Pts As cPoints2D
                Dim SP As Integer
                Pts = New cPoints2D(N)
                SP = 0
                Dim I As Integer
                For I = 1 To N
                    ' Dead corners are skipped and live ones are packed from slot 1 upward, so SP
                    ' ends as their count and the array is trimmed to SP.
                    If Corners(I).Alive Then
                        SP = SP + 1
                        Pts(SP) = mPL.Points(I)
                        Pts.Points(SP).IDName = Corners(I).Caption
                        Pts.Points(SP).Dia = Corners(I).Dia
                        Pts.Points(SP).DrawProps = DrawProps
                        Dia = Corners(I).Dia
                    End If
                Next

                ReDim Preserve Pts.Points(SP)
                PtC.Add(Pts)


                Dim Lns As cLines2D
                Lns = mPL.GetLines
                For I = 1 To Lns.Count
                    Pts = New cPoints2D(0)
                    Dim tL As Double
                    tL = Lns(I).Length
                    If Edges(I).Alive Then
                        If Edges(I).UseSpacing Then
                            If tL > Edges(I).Specing Then
                                Dim NP As Integer
                                ' Same Integer rounding as the default path: length 9 with spacing
                                ' 2 gives 4.5, which rounds to 4 points.
                                NP = tL / Edges(I).Specing
                                If NP > 0 Then
                                    If Edges(I).OffsetFromCL <> 0.0# Then Lns.Lines(I) = Lns(I).GetOffsetLine(Edges(I).OffsetFromCL)
                                    Pts.Add(Lns(I).GetPointsAlongLength(NP, True))
                                    For J = 1 To Pts.Count
                                        Pts.Points(J).Dia = Edges(I).Dia / dS
                                        Pts.Points(J).IDName = Edges(I).Caption
                                        Pts.Points(J).DrawProps = DrawProps
                                    Next
                                    PtC.Add(Pts)
                                End If
                            End If
                        Else
                            ' Count mode places TotalNumber points on this one segment, unlike the
                            ' default path, which spreads the count over the whole polyline.
                            Dim NP As Integer
                            NP = Edges(I).TotalNumber
                            If NP > 0 Then
                                If Edges(I).OffsetFromCL <> 0.0# Then Lns.Lines(I) = Lns(I).GetOffsetLine(Edges(I).OffsetFromCL)
                                Pts.Add(Lns(I).GetPointsAlongLength(NP, True))
                                For J = 1 To Pts.Count
                                    Pts.Points(J).Dia = Edges(I).Dia / dS
                                    Pts.Points(J).IDName = Edges(I).Caption
                                    Pts.Points(J).DrawProps = DrawProps
                                Next
                                PtC.Add(Pts)
                            End If
                        End If
                    End If
                Next
            End If
        End If

        PtC.RemoveDuplicatesWithoutCloseCheck(Dia)
        Return PtC
    End Function

    Function GetPointCalls(ByVal inOnLeft As Boolean, ByVal inDy As Double, ByVal inIncludeCorners As Boolean, ByVal inIncludeEdges As Boolean) As sAnnotations2D
        Dim Anns As New sAnnotations2D(0)

        If inIncludeCorners Then
        End If
        If inIncludeEdges Then

            If Not Edges Is Nothing Then
                Dim Lns As cLines2D
                Lns = mPL.GetLines
                Dim PtC As New cPoints2D(0)
                Dim Cap() As String
                ReDim Cap(1000)
                Dim N1 As Integer
                N1 = Lns.Count
                Dim K As Integer = 0
                Dim SPNTD As Integer
                SPNTD = 0
                For I = 1 To N1
                    Dim PtR As New cPoints2D
                    SPNTD = SPNTD + 1
                    Dim P1 As sPoint2D
                    Dim P2 As sPoint2D
                    P1 = Lns(I).Pt1

                    If Not IsEven(SPNTD) Then
                        K = K + 1
                        SetCap(Cap, K, Corners(I).Caption)
                    End If

                    Dim tL As Double
                    tL = Lns(I).Length
                    ' An edge contributes marks only in spacing mode with a segment longer than
                    ' the spacing, or in count mode with a positive TotalNumber; NS is then either
                    ' the rounded length over spacing or TotalNumber.
                    If (Edges(I).UseSpacing AndAlso tL > Edges(I).Specing) OrElse (Not Edges(I).UseSpacing AndAlso Edges(I).TotalNumber > 0) Then
                        Dim NS As Integer
                        If Edges(I).UseSpacing Then NS = tL / Edges(I).Specing Else NS = Edges(I).TotalNumber
                        If NS > 0 Then
                            PtR = Lns(I).GetPointsAlongLength(NS, False)
                            For J = 1 To NS
                                K = K + 1
                                SetCap(Cap, K, Edges(I).Caption)
                            Next
                        End If
                        If IsEven(SPNTD) Then
                            P1 = PtR(1)
                        End If
                    End If
                    Dim tUseLast As Boolean
                    tUseLast = False
                    If I < N1 Then


                        ' Following segments on the same ray join the current run. Each one adds
                        ' its corner and its edge marks.
                        For J = I + 1 To N1
                            If Lns(J).IsSameRayAsLine(Lns(I)) Then
                                K = K + 1
                                SetCap(Cap, K, Corners(J).Caption)
                                Dim dL As Double
                                dL = Lns(J).Length
                                If (Edges(J).UseSpacing AndAlso dL > Edges(J).Specing) OrElse (Not Edges(J).UseSpacing AndAlso Edges(J).TotalNumber > 0) Then
                                    Dim dN As Integer
                                    If Edges(J).UseSpacing Then dN = dL / Edges(J).Specing Else dN = Edges(J).TotalNumber
                                    If dN > 0 Then
                                        PtR = Lns(J).GetPointsAlongLength(dN, False)
                                        For L = 1 To dN
                                            K = K + 1
                                            SetCap(Cap, K, Edges(J).Caption)
                                        Next
                                    End If
                                End If
                            Else
                                ' Closing an odd run counts one more corner, Corners(J + 1). A
                                ' single-line odd run with 3 edge marks therefore reaches K = 1 +
                                ' 3 + 1 = 5 and is labelled "5-" followed by that edge's caption.
                                If Not IsEven(SPNTD) Then
                                    K = K + 1
                                    SetCap(Cap, K, Corners(J + 1).Caption)
                                End If
                                P2 = Lns(J).Pt1
                                If IsEven(SPNTD) And PtR.Count > 0 Then
                                    P2 = PtR(PtR.Count)

                                End If
                                ' A run with at most one mark gets no callout.
                                If K > 1 Then

                                    Dim xP As New cLine2D(P1, P2)
                                    Dim xOff As cLine2D
                                    xOff = xP.GetOffsetLine(inDy)


                                    Dim tS As String
                                    tS = K.ToString & "-" & Edges(I).Caption
                                    Dim C As New cCallOut2D(tS)
                                    C.MakeTwoDotCall(tS, xP.Pt1, xP.Pt2, xOff.Pt1, xOff.Pt2)
                                    Anns.Add(C)
                                End If
                                K = 0
                                ReDim Cap(1000)
                                tUseLast = True
                                I = J - 1
                                Exit For
                            End If
                        Next J
                        ' Every remaining line was collinear, so the run ends at the last line's
                        ' end point, no closing corner is counted, and I = N1 ends the outer loop.
                        If Not tUseLast Then
                            P2 = Lns(N1).Pt2
                            If IsEven(SPNTD) And PtR.Count > 0 Then
                                P2 = PtR(PtR.Count)
                            End If
                            If K > 1 Then
                                Dim xL As New cLine2D(P1, P2)
                                Dim xLOff As cLine2D
                                xLOff = xL.GetOffsetLine(inDy)
                                Dim tSL As String
                                tSL = K.ToString & "-" & Edges(I).Caption
                                Dim CL As New cCallOut2D(tSL)
                                CL.MakeTwoDotCall(tSL, xL.Pt1, xL.Pt2, xLOff.Pt1, xLOff.Pt2)
                                Anns.Add(CL)
                            End If
                            K = 0
                            I = N1
                        End If
                    Else
                        ' The last line, when reached directly, forms its own run, and no closing
                        ' corner is counted for it.
                        If IsEven(SPNTD) And PtR.Count > 0 Then
                            P2 = PtR(PtR.Count)
                        Else
                            P2 = Lns(I).Pt2
                        End If
                        If K > 1 Then
                            Dim xP As New cLine2D(P1, P2)
                            Dim x As cLine2D
                            x = xP.GetOffsetLine(inDy)


                            Dim tS As String
                            tS = K.ToString & "-" & Edges(I).Caption
                            Dim C As New cCallOut2D(tS)
                            C.MakeTwoDotCall(tS, xP.Pt1, xP.Pt2, x.Pt1, x.Pt2)
                            Anns.Add(C)
                        End If
                    End If
                Next
            End If
        End If
        Return Anns
    End Function

    ''' <summary>
    ''' Grows the array to twice the needed index, so K = 1001 against a bound of 1000 resizes it to
    ''' 2002; ByRef lets the caller see the new array.
    ''' </summary>
    Private Shared Sub SetCap(ByRef ioCap() As String, ByVal inK As Integer, ByVal inText As String)
        If inK > ioCap.GetUpperBound(0) Then ReDim Preserve ioCap(inK * 2)
        ioCap(inK) = inText
    End Sub


    ''' <summary>
    ''' Only the defaults' Caption, TotalNumber and Dia are written, together with DiaScale and
    ''' DrawProps. The per-item arrays and the other default fields are not saved, and the result is
    ''' always True.
    ''' </summary>
    Function WriteToXML(ByRef inFile As cXMLFile,
                               ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        With inFile
            .WriteNodeStart(inTag, inTabs)


            'Defaults
            .WriteAttributeLine("Corners", inTabs + 1, "Cap", DefCorner.Caption, "NP", DefCorner.TotalNumber.ToString, "Dia", DblToStr(DefCorner.Dia))
            .WriteAttributeLine("Edges", inTabs + 1, "Cap", DefEdge.Caption, "NP", DefEdge.TotalNumber.ToString, "Dia", DblToStr(DefEdge.Dia))
            .WriteValueLine("DiaScale", DiaScale, inTabs + 1)

            DrawProps.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(inTag, inTabs)
        End With
        Return True

    End Function


End Structure
End Namespace
