#Region "Imports"

Imports ZENLELIX.LorvoLix.Common

Imports ZENLELIX.ZENLELIXCommon

#End Region

Namespace Gr2D
''' <summary>
''' Base class defining a group of curve segments.
''' </summary>
''' <remarks>
''' If the curve is circular then the arc parameters will be stored in myPoints.
''' If the CurveType is CircularArc then myPoints will contain three points 
''' including the starting point, mid point on the arc and the end point.  The 
''' three points uniquely defined a circular arc. if the curve is Splines,
''' Bezier or other nonlinear curve then myPoints will be equal to Generatedpoints
''' This alows quick creation of line segments along the curve when drawing the
''' curve. These points will be consistent with the linetype and tension for the
''' curve, Also if the curve is linear then myPoints will have only 2 points
''' </remarks>
<cClassIDAttribute("826c813c-cfcc-48b7-b9f5-bf3413cacded")> _
Public Class cCurveSegment
    Implements iGraphicEntity2D, IFileIO, IComparable

#Region " Fields "

    Private myArc As New cCircularArc

    ''' <summary>
    ''' If the curve is circular then the arc parameters will be stored in myPoints.
    ''' If the CurveType is CircularArc then myPoints will contain three points
    ''' including the starting point, mid point on the arc and the end point.  The
    ''' three points uniquely defined a circular arc. if the curve is Splines,
    ''' Bezier or other nonlinear curve then myPoints will be equal to Generatedpoints
    ''' This alows quick creation of line segments along the curve when drawing the
    ''' curve. These points will be consistent with the linetype and tension for the
    ''' curve, Also if the curve is linear then myPoints will have only 2 points
    ''' </summary>
    ''' <remarks></remarks>
    Private myPoints As New cPoints2D(0)
    ''' <summary>
    ''' Setting CurveType directly does not build or rebuild myArc.
    ''' </summary>
    Public CurveType As CurveTypes
    Public Tension As Double
    Public Offset As Double

#End Region

#Region "Constructor"

    Public Sub New(inDoInitialize As Boolean)

    End Sub

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(inPt1 As sPoint2D,
                   inPt2 As sPoint2D,
                   inPt3 As sPoint2D)

        Me.New(True)

        myPoints = New cPoints2D(3)

        myPoints.Points(1) = inPt1
        myPoints.Points(2) = inPt2
        myPoints.Points(3) = inPt3

        ' this will make sure arc parameters will be retained in points
        CurveType = CurveTypes.Circular

        ' Fix to display circular curve
        If CurveType = CurveTypes.Circular Then
            ' The three points are the start, a point on the arc and the end, in that order.
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

    Public Sub New(inPt1 As sPoint2D, inPt2 As sPoint2D)
        Me.New(True)
        myPoints = New cPoints2D(2)
        myPoints.Points(1) = inPt1
        myPoints.Points(2) = inPt2

        CurveType = CurveTypes.Linear

    End Sub

    Public Sub New(inPts As sPoint2D(), inType As CurveTypes)

        Me.New(True)
        myPoints = New cPoints2D(0)

        If Not inPts Is Nothing Then
            ' Clone copies the array, so later replacing elements of the caller's array does not
            ' change this segment. Nothing leaves an empty point list.
            myPoints.Points = inPts.Clone
        End If

        CurveType = inType

        ' The arc is built only when exactly three points are given. Otherwise myArc keeps its
        ' default until Draw2D or GetGeneratedPoints find a zero radius with three points.
        If inType = CurveTypes.Circular And myPoints.Count = 3 Then
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

#End Region

    Public Function Initialize() As Boolean Implements IFileIO.Initialize

        Return True

    End Function

    Public Function Draw2D(inPaper As System.Drawing.Graphics,
                           inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI,
                           inDP As ZENLELIX.LorvoLix.Gr2D.sDrawProperties,
                           inHidden As Boolean) As Boolean

        Dim DPen As System.Drawing.Pen = inDP.GetPen(inHidden)
        Dim Line As cLine2D
        Dim NPnts As Integer, Pnts() As System.Drawing.PointF
        Dim CntPts As Integer, sPln As cPolyLine2D
        Dim boundary As Drawing.RectangleF
        Dim e As Exception
        Dim I As Integer

        'Draw the curve

        Select Case CurveType
            Case CurveTypes.Linear
                If myPoints.Count = 2 Then
                    If Offset = 0 Then
                        inPaper.DrawLine(DPen,
                                         inViewer.ProjectedToDevice(myPoints.Points(1)),
                                         inViewer.ProjectedToDevice(myPoints.Points(2)))
                    Else
                        Line = New cLine2D(myPoints.Points(1), myPoints.Points(2))
                        Line = Line.GetOffsetLine(Offset)
                        inPaper.DrawLine(DPen,
                                         inViewer.ProjectedToDevice(Line.Pt1),
                                         inViewer.ProjectedToDevice(Line.Pt2))
                    End If
                End If
            Case CurveTypes.Multilinear, _
                 CurveTypes.Bspline

                CntPts = myPoints.Count

                ' Fewer than two points draw nothing here.
                If CntPts > 1 Then
                    ReDim Pnts(CntPts - 1)
                    If Offset = 0 Then
                        For I = 1 To CntPts
                            ' Pnts is 0-based for GDI+ while the point list is 1-based, hence I -
                            ' 1.
                            Pnts(I - 1) = inViewer.ProjectedToDevice(myPoints.Points(I))
                        Next
                    Else
                        ' The offset polyline is read at indices 1 to CntPts, so it must keep the
                        ' same number of points as myPoints.
                        sPln = New cPolyLine2D(myPoints.Points)
                        sPln = sPln.GetOffsetPLine(Offset)
                        For I = 1 To CntPts
                            Pnts(I - 1) = inViewer.ProjectedToDevice(sPln.Points.Points(I))
                        Next
                    End If

                    If CurveType = CurveTypes.Multilinear Then
                        inPaper.DrawLines(DPen,
                                          Pnts)
                    Else
                        ' DrawCurve draws a cardinal spline through every stored point with the
                        ' GDI+ default tension of 0.5. The Tension field is not passed, and no
                        ' B-spline is computed for drawing.
                        inPaper.DrawCurve(DPen,
                                          Pnts)
                    End If


                End If


            Case CurveTypes.Circular

                ' The arc is rebuilt from the three points only while its radius is zero. This
                ' covers segments whose points were set without building the arc, such as through
                ' SetCurvePoints.
                If myArc.Radius = 0 And myPoints.Count() = 3 Then
                    myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
                End If
                boundary = myArc.GetRectangleF(inViewer, Offset)
                ' scale and location of arc modified with intent 
                ' of drawing a smaller radius parallel to given arc

                Try
                    ' GDI+ measures DrawArc angles clockwise from the x axis, so the arc's angles
                    ' are passed negated; a start of 30 and a sweep of 90 reach DrawArc as -30 and
                    ' -90.
                    inPaper.DrawArc(DPen,
                                            boundary,
                                            -myArc.StartAngle,
                                            -myArc.SweepAngle)
                Catch ex As Exception
                    I = 0
                End Try
        End Select

        DPen.Dispose()

    End Function

    Public Sub Draw2D(inPaper As System.Drawing.Graphics,
                      inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D

    End Sub

    Public Sub Clip(inBounds As sBounds2D,
                    inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip


    End Sub

    Public Sub Clip(inPg As Gr2D.cPolygon2D, inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip


    End Sub

    Public Sub Clip(inRect As cRectangle2D, inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip


    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds


    End Sub

    Public Sub AlignFromOriginToLine(inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine


    End Sub

    Public Sub AlignFromLineToOrigin(inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin


    End Sub

    Public Sub FlipAboutAxis(inAxis As Common.FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine


    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function

    ''' <summary>
    ''' Rotate about a given angle.
    ''' </summary>
    ''' <param name="inAngle">Angle to rotate.</param>
    Public Sub Rotate(inAngle As Double) Implements iGraphicEntity2D.Rotate

        ' The arc is rebuilt from the transformed points so that myArc stays in step with
        ' myPoints. This reads points 1 to 3, so a circular segment is expected to hold three
        ' points.
        myPoints.Rotate(inAngle)
        If CurveType = CurveTypes.Circular Then
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

    ''' <summary>
    ''' Rotate about a given point.
    ''' </summary>
    ''' <param name="inCX">X coordinate of given point.</param>
    ''' <param name="inCY">Y coordinate of given point.</param>
    Public Sub Rotate(inCX As Double, inCY As Double) Implements iGraphicEntity2D.Rotate

        myPoints.Rotate(inCX, inCY)
        If CurveType = CurveTypes.Circular Then
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

    ''' <summary>
    ''' A scale transform is performed based on the given srale factors.
    ''' </summary>
    ''' <param name="inDx">Scale factor for x.</param>
    ''' <param name="inDy">Scale factor for y.</param>
    Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Scale

        myPoints.Scale(inDx, inDy)
        If CurveType = CurveTypes.Circular Then
            ' With unequal factors the arc becomes the circle through the three scaled points, not
            ' a scaled ellipse.
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

    Public Sub ScaleToFitInRectangle(inRect As cRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(inX As Double,
                                  inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint


    End Function

    Public Function SelectInRectangle(inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function

    ''' <summary>
    ''' Move the curve along the given delta vector.
    ''' </summary>
    ''' <param name="inDx">Delta x direction.</param>
    ''' <param name="inDy">Delta y direction.</param>
    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Move

        myPoints.Move(inDx, inDy)
        If CurveType = CurveTypes.Circular Then
            myArc = New cCircularArc(myPoints(1), myPoints(2), myPoints(3))
        End If

    End Sub

    Public Function GetArc() As cCircularArc

        Return myArc

    End Function

    ''' <summary>
    ''' Returns BasePoints.
    ''' </summary>
    Public Function GetBasePoints() As cPoints2D

        Return myPoints.Duplicate

    End Function

    ''' <summary>
    ''' Returns GeneratedPoints.
    ''' </summary>
    Public Function GetGeneratedPoints() As cPoints2D

    End Function

    ''' <summary>
    ''' Generate the curve points and multi-line points.
    ''' </summary>
    Public Function GetGeneratedPoints(inDL As Double) As cPoints2D

        ' assume that generated points are generated and returned to GraphicText.
        Dim I As Integer
        Dim Pts As cPoints2D
        Dim NPnts As Integer
        Dim VxF() As Double
        Dim VyF() As Double
        Dim NPntsF As Integer
        Dim VxS() As Double
        Dim VyS() As Double

        Select Case CurveType
            Case CurveTypes.Linear
                ' draw line
                Return myPoints.Duplicate
            Case CurveTypes.Circular
                ' draw arc

                If myArc.Radius = 0 And myPoints.Count() = 3 Then
                    myArc = New cCircularArc(myPoints(1),
                                             myPoints(2),
                                             myPoints(3))
                End If
                Return myArc.GetPoints(inDL)

            Case CurveTypes.Bspline

                ' draw a nonlinear curve

                NPnts = myPoints.Count()
                ' Index 0 is left unused so that VxF(I) lines up with the 1-based myPoints(I).
                ReDim VxF(NPnts)
                ReDim VyF(NPnts)
                For I = 1 To NPnts
                    VxF(I) = myPoints(I).X
                    VyF(I) = myPoints(I).Y
                Next
                Call MeshBSplinePoints(NPnts,
                                       VxF,
                                       VyF,
                                       inDL,
                                       NPntsF,
                                       VxS,
                                       VyS)
                ' The spline samples are bracketed by the first and last control points, which the
                ' computed samples do not land on in general. With NPntsF = 10 the list has 12
                ' points: point 1, ten samples in 2 to 11, and the last control point in 12.
                Pts = New cPoints2D(NPntsF + 2)

                Pts.Points(1) = myPoints(1)
                Pts.Points(NPntsF + 2) = myPoints(NPnts)

                For I = 1 To NPntsF
                    Pts.Points(I + 1).X = VxS(I)
                    Pts.Points(I + 1).Y = VyS(I)
                Next I

                Return Pts

            Case Else
                Return myPoints.Duplicate
        End Select

    End Function

    Private Function MeshBSplinePoints(InTotalPoints As Integer,
        InX() As Double,
        InY() As Double,
        InMinLength As Double,
        ByRef OutTotalPoints As Integer,
        ByRef OutX() As Double,
        ByRef OutY() As Double) As Boolean
        ' splines
        Dim LastPointNumber As Integer
        Dim Length12 As Double
        Dim Length23 As Double
        Dim Length34 As Double
        Dim MaxLength As Double
        Dim BSplineResolution As Integer
        Dim TempBSplineNum As Integer
        Dim BSplineX() As Double
        Dim BSplineY() As Double
        Dim Xone As Double
        Dim Xtwo As Double
        Dim Xthree As Double
        Dim Xfour As Double
        Dim Yone As Double
        Dim Ytwo As Double
        Dim Ythree As Double
        Dim Yfour As Double
        Dim CurveIndex As Integer
        Dim b1 As Integer
        Dim b2 As Integer
        Dim b3 As Integer
        Dim b4 As Integer

        If InTotalPoints < 0 Then
            OutTotalPoints = 0
            Return True
        End If

        Select Case InTotalPoints
            Case 0, 1, 2

                ' TotalPoints = 0, 1 or 2 ... insufficient points for a spline So return pointer back
                ' just return the minimal points.  This allows marginally nice point transitions when
                ' doing point insert and deletes.
                ' Not sufficient number of points to draw a curve.
                OutTotalPoints = InTotalPoints

                ' Fewer than three points are returned unchanged, and OutX and OutY then refer to
                ' the same arrays as InX and InY. GetGeneratedPoints still adds the end points, so
                ' two points come back as four, with each end point twice.
                OutX = InX
                OutY = InY

            Case 3

                ' TotalPoints = 3%...we will base our shape on 2 splines
                Length12 = Math.Sqrt((InX(1) - InX(2)) ^ 2 + (InY(1) - InY(2)) ^ 2)
                Length23 = Math.Sqrt((InX(2) - InX(3)) ^ 2 + (InY(2) - InY(3)) ^ 2)
                ' determine max length ... this is used to add segments to splines,
                ' to match the detriment that we supposed. This is an OK hack but not
                ' exactly "mathematically robust"!!!
                If Length12 < Length23 Then MaxLength = Length12 Else MaxLength = Length23
                ' determine resolution for each spline
                BSplineResolution = CInt(MaxLength / InMinLength)
                ' In this branch MaxLength holds the shorter of the two spans. CInt rounds to the
                ' nearest whole number, and one more division is added whenever resolution times
                ' MaxLength differs from InMinLength. With spans of 10 and 12 and InMinLength 3,
                ' 10 / 3 rounds to 3, and 3 * 10 - 3 = 27, so the resolution becomes 4.
                ' InMinLength must be positive: zero turns a nonzero length into infinity and CInt
                ' throws OverflowException.
                If Math.Abs(BSplineResolution * MaxLength - InMinLength) > 0.000000000001 Then
                    BSplineResolution = BSplineResolution + 1
                End If
                ' store initial value for first pair of bspline coordinates
                TempBSplineNum = 0


                ' find bspline for first pair of coordinates
                Call BSPLINE(InX(3), InY(3),
                             InX(2), InY(2),
                             InX(1), InY(1),
                             InX(1), InY(1),
                             BSplineResolution,
                             BSplineX,
                             BSplineY)

                ' The first spline is built on points 3, 2, 1, 1 and read backwards from index
                ' BSplineResolution - 1 down to 2, so the stored samples run from the point-1 end
                ' toward point 2, the same direction as the second spline. With resolution 4 this
                ' stores t = 0.5 and then 0.25 at indices 1 and 2; index 0 stays unused.
                ReDim Preserve OutX(BSplineResolution - 2)
                ReDim Preserve OutY(BSplineResolution - 2)
                LastPointNumber = 0
                For b3 = BSplineResolution - 1 To 2 Step -1
                    LastPointNumber = LastPointNumber + 1
                    OutX(LastPointNumber) = BSplineX(b3)
                    OutY(LastPointNumber) = BSplineY(b3)
                Next

                ' find bspline for second pair of coordinates
                TempBSplineNum = BSplineResolution - 2


                Call BSPLINE(InX(1), InY(1),
                             InX(2), InY(2),
                             InX(3), InY(3),
                             InX(3), InY(3),
                             BSplineResolution,
                             BSplineX,
                             BSplineY)

                ReDim Preserve OutX(TempBSplineNum + BSplineResolution - 1)
                ReDim Preserve OutY(TempBSplineNum + BSplineResolution - 1)
                ' Indices 1 to BSplineResolution - 1 are t = 0 to (BSplineResolution - 2) /
                ' BSplineResolution. With resolution 4 that is t = 0, 0.25 and 0.5.
                For b4 = 1 To BSplineResolution - 1
                    OutX(TempBSplineNum + b4) = BSplineX(b4)
                    OutY(TempBSplineNum + b4) = BSplineY(b4)
                Next
                TempBSplineNum = TempBSplineNum + BSplineResolution - 1
                ' With resolution 4, two samples come from the first spline and three are appended
                ' from the second. TempBSplineNum is then 5 and four points are reported, so the
                ' last stored sample is not counted.
                OutTotalPoints = TempBSplineNum - 1

                Return True

            Case Else
                ' TotalPoints = 4% or greater ... Now draw the BSPLINE
                ' -----------------------------------------------------

                TempBSplineNum = 0
                For CurveIndex = 1 To InTotalPoints - 1
                    Select Case CurveIndex
                            ' Point one is special in that we want an extra added point.
                            ' So we will base it on the first three points
                            ' set the variables for one side?

                        Case 1
                            ' The first segment is built on points 3, 2, 1, 1 in that order, the
                            ' same reversed set as the three-point case, and is read back to front
                            ' below.
                            Xone = InX(3)
                            Yone = InY(3)
                            Xtwo = InX(2)
                            Ytwo = InY(2)
                            Xthree = InX(1)
                            Ythree = InY(1)
                            Xfour = InX(1)
                            Yfour = InY(1)

                            ' Point two is special in that we want an extra added point.
                            ' So we will base it on the second , third and fourth points
                        Case InTotalPoints - 1
                            Xone = InX(CurveIndex - 1)
                            Yone = InY(CurveIndex - 1)
                            Xtwo = InX(CurveIndex)
                            Ytwo = InY(CurveIndex)
                            Xthree = InX(CurveIndex + 1)
                            Ythree = InY(CurveIndex + 1)
                            Xfour = InX(CurveIndex + 1)
                            Yfour = InY(CurveIndex + 1)

                            'point two == TotalPoints -1
                        Case -(CurveIndex = InTotalPoints - 2)
                            If InTotalPoints - 1 > 2 Then
                                Xone = InX(CurveIndex - 3)
                                Yone = InY(CurveIndex - 3)
                                Xtwo = InX(CurveIndex - 2)
                                Ytwo = InY(CurveIndex - 2)
                                Xthree = InX(CurveIndex - 1)
                                Ythree = InY(CurveIndex - 1)
                                Xfour = InX(CurveIndex)
                                Yfour = InY(CurveIndex)
                            Else
                                Xone = InX(CurveIndex - 2)
                                Yone = InY(CurveIndex - 2)
                                Xtwo = InX(CurveIndex - 2)
                                Ytwo = InY(CurveIndex - 2)
                                Xthree = InX(CurveIndex - 1)
                                Ythree = InY(CurveIndex - 1)
                                Xfour = InX(CurveIndex)
                                Yfour = InY(CurveIndex)
                            End If

                        Case Else
                            '     if 1<curveindex.lt.TotalPoints
                            ' Grab the next points;
                            Xone = InX(CurveIndex - 1)
                            Yone = InY(CurveIndex - 1)
                            Xtwo = InX(CurveIndex)
                            Ytwo = InY(CurveIndex)
                            Xthree = InX(CurveIndex + 1)
                            Ythree = InY(CurveIndex + 1)
                            Xfour = InX(CurveIndex + 2)
                            Yfour = InY(CurveIndex + 2)
                    End Select

                    Length12 = Math.Sqrt((Xone - Xtwo) ^ 2 + (Yone - Ytwo) ^ 2)
                    Length23 = Math.Sqrt((Xtwo - Xthree) ^ 2 + (Ytwo - Ythree) ^ 2)
                    Length34 = Math.Sqrt((Xthree - Xfour) ^ 2 + (Ythree - Yfour) ^ 2)

                    ' determine the length of the longest spline segment
                    ' ---------------------------------------------------
                    MaxLength = Math.Max(Length12, Length23)
                    MaxLength = Math.Max(MaxLength, Length34)

                    ' determine resolution for each spline
                    BSplineResolution = CInt(MaxLength / InMinLength)
                    ' This uses the same rounding as the three-point case, but on the longest of
                    ' the three spans. Spans of 2, 5 and 4 with InMinLength 1 give 5, and then 6.
                    If Math.Abs(BSplineResolution * MaxLength - InMinLength) > 0.000000000001 Then
                        BSplineResolution = BSplineResolution + 1
                    End If

                    ' Now draw the spline.
                    Call BSPLINE(Xone, Yone,
                                 Xtwo, Ytwo,
                                 Xthree, Ythree,
                                 Xfour, Yfour,
                                 BSplineResolution,
                                 BSplineX,
                                 BSplineY)

                    ' The first segment gives BSplineResolution - 2 samples from index 1 onward,
                    ' read in reverse. Each later segment appends BSplineResolution - 1 samples
                    ' after TempBSplineNum.
                    If CurveIndex = 1 Then
                        ' For the first point, we want an extra point...the actual first point.
                        ReDim Preserve OutX(BSplineResolution - 2)
                        ReDim Preserve OutY(BSplineResolution - 2)
                        LastPointNumber = 0
                        For b1 = BSplineResolution - 1 To 2 Step -1
                            LastPointNumber = LastPointNumber + 1
                            OutX(LastPointNumber) = BSplineX(b1)
                            OutY(LastPointNumber) = BSplineY(b1)
                        Next

                        ' Set the total number of points to Bspline resolution -1 for the first point
                        TempBSplineNum = BSplineResolution - 2
                    Else
                        ' for some point other than the first point

                        If CurveIndex = InTotalPoints - 1 Then

                            ' This is the last point, so build the curve with the last point in the set and stop
                            ReDim Preserve OutX(TempBSplineNum + BSplineResolution - 1)
                            ReDim Preserve OutY(TempBSplineNum + BSplineResolution - 1)
                            For b4 = 1 To BSplineResolution - 1
                                OutX(TempBSplineNum + b4) = BSplineX(b4)

                                OutY(TempBSplineNum + b4) = BSplineY(b4)
                            Next
                            TempBSplineNum = TempBSplineNum + BSplineResolution - 1
                        Else


                            ReDim Preserve OutX(TempBSplineNum + BSplineResolution - 1)
                            ReDim Preserve OutY(TempBSplineNum + BSplineResolution - 1)
                            ' save every point except the last point
                            ' every other point gets saved twice because all other
                            ' points are common to two B-splines ...
                            For b2 = 1 To BSplineResolution - 1
                                OutX(TempBSplineNum + b2) = BSplineX(b2)
                                OutY(TempBSplineNum + b2) = BSplineY(b2)
                            Next
                            TempBSplineNum = TempBSplineNum + BSplineResolution - 1
                        End If
                    End If
                Next
                ' save position of total points so far
                OutTotalPoints = TempBSplineNum

        End Select

    End Function

    Private Function BSPLINE(
        p1x As Double,
        p1Y As Double,
        p2x As Double,
        p2y As Double,
        p3x As Double,
        p3y As Double,
        p4x As Double,
        p4y As Double,
        divisions As Integer,
        ByRef Outx() As Double,
        ByRef OutY() As Double) As Boolean

        ' -------------------------------------------------------------
        ' Cubic Beta Spline algorithm
        ' -------------------------------------------------------------

        ' Main B-spline loop
        ' loop break up this loop constitutes one segment of the desired spline
        ' this allows single points to be evaluated by the calling algorithm.
        ' This provides a degree of versatility to the calling routine.

        Dim k As Integer
        ' dt is Single, so the parameter t carries only about seven significant digits even though
        ' the coordinates are Double.
        Dim dt As Single

        Dim a() As Double
        Dim B() As Double

        ' These are the uniform cubic B-spline coefficients in power form, evaluated by Horner's
        ' rule below. At t = 0 the point is (p1 + 4*p2 + p3) / 6 and at t = 1 it is (p2 + 4*p3 +
        ' p4) / 6. So a segment runs from near p2 to near p3, and the next segment, shifted by one
        ' point, starts where this one ends.
        ReDim a(0 To 4)
        ReDim B(0 To 4)

        'REM Each point P1 to P4 has an x and y coordinate
        'REM therefore the Hermite form of the cubic
        'REM equation solves for both coordinates

        a(0) = (-p1x + 3 * p2x - 3 * p3x + p4x) / 6
        a(1) = (3 * p1x - 6 * p2x + 3 * p3x) / 6
        a(2) = (-3 * p1x + 3 * p3x) / 6
        a(3) = (p1x + 4 * p2x + p3x) / 6

        B(0) = (-p1Y + 3 * p2y - 3 * p3y + p4y) / 6
        B(1) = (3 * p1Y - 6 * p2y + 3 * p3y) / 6
        B(2) = (-3 * p1Y + 3 * p3y) / 6
        B(3) = (p1Y + 4 * p2y + p3y) / 6

        ' Indices 1 to divisions + 1 hold t = 0, 1/divisions, ..., 1, and index 0 is unused. With
        ' divisions 4, Outx(1) is t = 0 and Outx(5) is t = 1.
        ReDim Outx(divisions + 1)
        ReDim OutY(divisions + 1)


        'Move to the first X start = P1x and Y start = P1y

        Outx(1) = a(3)
        OutY(1) = B(3)

        For k = 1 To divisions
            dt = k / divisions
            Outx(k + 1) = a(3) + dt * (a(2) + dt * (a(1) + dt * a(0)))
            OutY(k + 1) = B(3) + dt * (B(2) + dt * (B(1) + dt * B(0)))
        Next k

        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile,
                               inTabs As Integer,
                               inTag As String) As Boolean

        With inFile

            .WriteNodeStart(inTag, inTabs)
            .WriteValueLine("CurveType", CurveType.ToString, inTabs + 1)

            ' Zero Tension and zero Offset are not written, so a reader must take a missing value
            ' as 0. Count and the Point lines are left out when there are no points.
            If (Tension <> 0) Then
                .WriteValueLine("Tension", xApp.DblToStr(Tension), inTabs + 1)
            End If

            If Not (Offset = 0) Then
                .WriteValueLine("Offset", xApp.DblToStr(Offset), inTabs + 1)
            End If

            Dim NPoints As Integer = myPoints.Count
            If NPoints > 0 Then
                .WriteValueLine("Count", NPoints, inTabs + 1)
                Dim I As Integer
                For I = 1 To NPoints
                    .WriteAttributeLine("Point", inTabs + 1,
                                        "X", xApp.DblToStr(myPoints.Points(I).X),
                                        "Y", xApp.DblToStr(myPoints.Points(I).Y),
                                        "W", xApp.DblToStr(myPoints.Points(I).W)
                                        )
                Next
            End If

            .WriteNodeEnd(inTag, inTabs)

        End With

    End Function

    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As Common.FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile


    End Function

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
        ' Reads what WriteToXML(inFile, inTabs, inTag) writes; a missing Tension or Offset stays 0.
        Tension = 0 : Offset = 0
        myPoints = New cPoints2D(0)
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "CurveType"
                    CurveType = CType([Enum].Parse(GetType(CurveTypes), inFile.ValString), CurveTypes)
                Case "Tension"
                    Tension = inFile.ValDouble
                Case "Offset"
                    Offset = inFile.ValDouble
                Case "Point"
                    Dim aList() As String = inFile.AttributesPairString
                    myPoints.Add(New sPoint2D(cXMLFile.FindDblAttrFromPairList(aList, "X", 0), _
                                              cXMLFile.FindDblAttrFromPairList(aList, "Y", 0), _
                                              cXMLFile.FindDblAttrFromPairList(aList, "W", 0)))
                Case inEndTag
                    Exit Do
            End Select
        Loop
    End Sub

    Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As Common.FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile


    End Function

    Public Sub WriteToXML(ByRef inFile As Common.cXMLFile,
                          inTabs As Integer) Implements iGraphicEntity2D.WriteToXML

    End Sub

    Friend Sub ReadSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamRead) Implements ZENLELIX.ZENLELIXCommon.IFileIO.ReadSelf
        Dim ClassVersion As Integer
        Dim e As Exception

        If stream Is Nothing Then
            Throw New cException(ZENLELIX.ZENLELIXCommon.cException.eType.StreamNotSet)
        End If
        Try
            With stream
                .ReadStart()
                .Read("ClassVersion", ClassVersion)

                ' Only ClassVersion 1 passes this check, so a changed layout in WriteSelf needs a
                ' matching version range here.
                If Not (ClassVersion > 0 AndAlso ClassVersion <= 1) Then
                    Throw New cException(ZENLELIX.ZENLELIXCommon.cException.eType.StreamReadVersionNotHandled)
                End If
                If ClassVersion <= 1 Then
                    Dim flags As Integer = 0
                    Dim ClassTypeString As String = ""


                    .Read("CurveType", ClassTypeString)
                    ' CurveType is stored by enum member name and parsed without regard to case.
                    ' Renaming a CurveTypes member makes older streams unreadable, while
                    ' reordering members does not. Enum.Parse throws ArgumentException on an
                    ' unknown name.
                    CurveType = CType(System.Enum.Parse(GetType(CurveTypes), ClassTypeString, True), CurveTypes)
                    .Read("Tension", Tension)
                    .Read("Offset", Offset)
                    myPoints.ReadSelf(stream)
                    ' The arc is restored from the stream, not recomputed from the points.
                    myArc.ReadSelf(stream)
                Else
                    Throw New cException(ZENLELIX.ZENLELIXCommon.cException.eType.StreamReadVersionNotHandled)
                End If
                .ReadEnd()
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Friend Sub WriteSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamWrite) Implements ZENLELIX.ZENLELIXCommon.IFileIO.WriteSelf
        Const ClassVersion As Integer = 1

        If stream Is Nothing Then
            Throw New cException(ZENLELIX.ZENLELIXCommon.cException.eType.StreamNotSet)
        End If
        With stream
            ' Fields are written in the order ReadSelf reads them: ClassVersion, CurveType,
            ' Tension, Offset, the point list, then the arc. Changing the order or adding a field
            ' needs the same change in ReadSelf and a new ClassVersion.
            .WriteStart(Me.GetType.ToString)
            .Write("ClassVersion", ClassVersion)
            .Write("CurveType", CurveType.ToString)
            .Write("Tension", Tension)
            .Write("Offset", Offset)
            myPoints.WriteSelf(stream)
            myArc.WriteSelf(stream)
            .WriteEnd()
        End With
    End Sub

    Public Property DrawProperties As Gr2D.sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
        End Get
        Set(value As Gr2D.sDrawProperties)
        End Set
    End Property

    Public Property TextProperties As Gr2D.sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
        End Get
        Set(value As Gr2D.sTextProperties)
        End Set
    End Property

    Public Property ArrowEnd As Gr2D.sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
        End Get
        Set(value As Gr2D.sArrowHead)
        End Set
    End Property

    Public Property ArrowStart As Gr2D.sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
        End Get
        Set(value As Gr2D.sArrowHead)
        End Set
    End Property

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Property Tag As String Implements iGraphicEntity2D.Tag
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property Edited As Boolean Implements iGraphicEntity2D.Edited
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public ReadOnly Property CanSkip As Boolean Implements IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ClassID As String Implements IFileIO.ClassID
        Get
            ' This returns the runtime type name, so a derived class reports its own name.
            ' WriteSelf writes the same string at the start of the stream.
            Return Me.GetType.ToString
        End Get
    End Property

    Public Function Duplicate() As cCurveSegment

        ' Building through the constructor clones the point array and, for a circular segment with
        ' three points, rebuilds the arc. Tension and Offset are not constructor arguments, so
        ' they are copied afterwards.
        Dim cseg As cCurveSegment = New cCurveSegment(myPoints.Points, CurveType)
        With cseg
            .Tension = Tension
            .Offset = Offset
        End With
        Return cseg

    End Function

    Public Sub CopyCurrentToPrevious(inDx As Double,
                                     inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious


    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType

        Return ""

    End Function


    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo


    End Function

    Public Sub SetCurvePoints(pts As cPoints2D)
        ' The list is stored by reference, so later changes made through pts show up in this
        ' segment. myArc is left as it was; for a circular segment, Draw2D and GetGeneratedPoints
        ' rebuild it from the points only while its radius is zero.
        myPoints = pts
    End Sub
End Class
End Namespace
