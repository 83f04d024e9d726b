' Splits triangles, and quadrilaterals by way of triangles, into colored contour band polygons,
' using the stress value held in each point's W. MakeContour orders a triangle's corners by W and
' has MakeLine2 place points on each edge at whole band levels. It then pairs equal levels across
' two edges at a time and joins consecutive pairs into four-corner band polygons. Results pass
' through the shared mContourAreas field, so each MakeContour call replaces the previous result;
' MakeContours reads it after each of its three calls and appends the result into mFinalAreas.
' MakeContourTemp works on its own, cutting bands from a color scale's reference values.
Imports System.Math
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
<cClassID("f7b80ec0-66bb-44af-ac4b-aab2761e44c2")> _
Public Class cColoContours

  ''' <summary>
  ''' Edge point lists built by MakeLine2, 1-based: 12 runs from the lowest-W corner to the middle
  ''' one, 13 from lowest to highest, 23 from middle to highest. Each point's W holds a band level,
  ''' not a stress.
  ''' </summary>
  Private mLine12() As sPoint2D
  Private mLine13() As sPoint2D
  Private mLine23() As sPoint2D
  ''' <summary>
  ''' Index pairs of points sharing a level: row 1 indexes the first named edge list and row 2 the
  ''' second. Column 1 is the corner where the two edges meet, and consecutive columns bound one
  ''' band polygon.
  ''' </summary>
  Private mContour1213(,) As Integer
  Private mContour1223(,) As Integer
  Private mContour1323(,) As Integer
  ''' <summary>
  ''' Result of the latest MakeContour call, 1-based; index 0 is never filled.
  ''' </summary>
  Private mContourAreas() As cPolygon2D

#Region "For MakeContours"
  ''' <summary>
  ''' Closed outline of the last quadrilateral given to MakeContours; entry 5 repeats entry 1.
  ''' </summary>
  Private mXX() As Double
  Private mYY() As Double
  Private mFinalAreas() As cPolygon2D
  Private mOutput As Boolean
  Private mShowfigure As Boolean
#End Region


  ''' <summary>
  ''' Cuts a triangle into one polygon per color-scale band, with GetRefValue(i) and GetRefValue(i +
  ''' 1) as the band limits. Each stress line maps a fraction from 0 to 1 along an edge to W.
  ''' GetXForY finds how far along that edge a limit lies, and GetPointAtXFraction returns the
  ''' matching point. Each polygon's W is the band's upper limit. Bands that match no case add
  ''' nothing. Results fill slots 1 upward of a 101-slot array, so at most 100 fit, and unused slots
  ''' stay Nothing.
  ''' </summary>
  Public Function MakeContourTemp(ByRef inPta As sPoint2D, ByRef inPtb As sPoint2D, ByRef inPtc As sPoint2D, inMaxStress As Double, inMinStress As Double, ByRef inIncrement As Double, inColorScale As cColorScaleSet) As cPolygon2D()

    Dim ncontours As Integer = 100
    Dim contours(ncontours) As cPolygon2D
    Dim i As Integer = 0
    Dim Line12 As cLine2D, Line13 As cLine2D, Line23 As cLine2D

    Dim pt As New cPoints2D(3)
    pt(1) = inPta
    pt(2) = inPtb
    pt(3) = inPtc

    pt.SortByCordinate("W", False)

    Line12 = New cLine2D(pt(1), pt(2))
    Line23 = New cLine2D(pt(2), pt(3))
    Line13 = New cLine2D(pt(3), pt(1))

    Dim Line1Stress As cLine2D = New cLine2D(0, pt(1).W, 1, pt(2).W)
    Dim Line2Stress As cLine2D = New cLine2D(0, pt(2).W, 1, pt(3).W)
    ' Runs from the third corner back to the first, matching Line13's direction, so a fraction
    ' taken from it is valid on Line13.
    Dim Line3Stress As cLine2D = New cLine2D(0, pt(3).W, 1, pt(1).W)


    For iStress As Integer = 1 To inColorScale.Count - 1

      Dim MinStress As Double = inColorScale.GetRefValue(iStress)
      Dim MAxStress As Double = inColorScale.GetRefValue(iStress + 1)

      Dim tmpContour As cPolygon2D

      Dim X0 As Double, Y0 As Double, x1 As Double, Y1 As Double

      Dim X2 As Double, Y2 As Double, X3 As Double, Y3 As Double
      Dim increment As Double

      ' Band contains the first corner's W: if its top is still within edge 12, cut off the tip at
      ' that corner; Line13.Pt2 repeats the corner to give four points.
      If MinStress <= Line1Stress.Pt1.Y And MAxStress > Line1Stress.Pt1.Y Then
        If MAxStress <= Line1Stress.Pt2.Y Then
          X0 = Line1Stress.GetXForY(MAxStress)
          Y0 = Line3Stress.GetXForY(MAxStress)
          tmpContour = New cPolygon2D(4)
          tmpContour.Points(1) = Line12.Pt1
          tmpContour.Points(2) = Line12.GetPointAtXFraction(X0)
          tmpContour.Points(3) = Line13.GetPointAtXFraction(Y0)
          tmpContour.Points(4) = Line13.Pt2
          For i1 As Integer = 1 To 4
            tmpContour.Points.Points(i1).W = MAxStress
          Next
          i += 1
          contours(i) = tmpContour

        ElseIf MAxStress >= Line2Stress.Pt1.Y And MAxStress < Line2Stress.Pt2.Y Then
        ElseIf MAxStress >= Line2Stress.Pt1.Y And MAxStress >= Line2Stress.Pt2.Y Then
          ' Keeps the part above the lower limit, from the cut on edge 12 through the second and
          ' third corners to the cut on edge 13.
          X2 = Line1Stress.GetXForY(MinStress)
          Y2 = Line3Stress.GetXForY(MinStress)
          tmpContour = New cPolygon2D(4)
          tmpContour.Points(1) = Line12.GetPointAtXFraction(X2)
          tmpContour.Points(2) = Line12.Pt2
          tmpContour.Points(3) = Line23.Pt2
          tmpContour.Points(4) = Line13.GetPointAtXFraction(Y2)
          For i2 As Integer = 1 To 4
            tmpContour.Points.Points(i2).W = MAxStress
          Next
          i += 1
          contours(i) = tmpContour
        Else
          'error
          increment = 0
        End If
      Else
        ' Band lies inside the corner range with its top on edge 23: five points, from the lower
        ' cut on edge 12, through the second corner and the upper cut on edge 23, then along edge
        ' 13 from the upper cut to the lower cut.
        If MinStress >= Line1Stress.Pt1.Y And MinStress <= Line2Stress.Pt2.Y Then
          If MAxStress >= Line2Stress.Pt1.Y And MAxStress < Line2Stress.Pt2.Y Then
            x0 = Line1Stress.GetXForY(MinStress)
            y1 = Line2Stress.GetXForY(MAxStress)
            Y2 = Line3Stress.GetXForY(MAxStress)
            Y3 = Line3Stress.GetXForY(MinStress)
            tmpContour = New cPolygon2D(5)
            tmpContour.Points(1) = Line12.GetPointAtXFraction(x0)
            tmpContour.Points(2) = Line12.Pt2
            tmpContour.Points(3) = Line23.GetPointAtXFraction(y1)
            tmpContour.Points(4) = Line13.GetPointAtXFraction(Y2)
            tmpContour.Points(5) = Line13.GetPointAtXFraction(Y3)
            For i3 As Integer = 1 To 5
              tmpContour.Points.Points(i3).W = MAxStress
            Next

            i += 1
            contours(i) = tmpContour
          Else
            'error
          End If
        Else
          'error
        End If
      End If

    Next

    Return contours

  End Function

  ''' <summary>
  ''' Returns the band polygons of one triangle and also leaves them in mContourAreas; each
  ''' polygon's W holds a band level. Steps: pad the range, order corners by W, level the edges with
  ''' MakeLine2, pair equal levels, then build and color the quads.
  ''' </summary>
  Public Function MakeContour(ByRef inPta As sPoint2D, ByRef inPtb As sPoint2D, ByRef inPtc As sPoint2D, inMaxStress As Double, inMinStress As Double, ByRef inIncrement As Double, inColorScale As cColorScaleSet) As cPolygon2D()

    mOutput = False
    mShowfigure = False

    ' Puts level boundaries halfway between multiples: with min 0 and increment 1 the padded min
    ' is -0.5, so W 0 maps to level 0.5 and W 2 maps to 2.5. The parameters are ByVal, so the
    ' caller's values stay unchanged.
    inMinStress -= inIncrement / 2
    inMaxStress += inIncrement / 2

    Dim Pta As sPoint2D, Ptb As sPoint2D, Ptc As sPoint2D

    Dim i1213, i1223, i1323 As Integer
    Dim i1 As Integer

    If Abs(inMinStress - inMaxStress) < 0.0001 Then
      Dim Vm As Double = 0
    End If

    ' A flat triangle is a single band: one three-corner polygon whose W is the color scale's
    ' index for that stress, returned before any edge work.
    If inPta.W = inPtb.W And inPta.W = inPtc.W Then
      Dim ntriangles As Integer = 1
      Dim ncorsn As Integer = 3
      ReDim mContourAreas(ntriangles)
      If mContourAreas(ntriangles) Is Nothing Then mContourAreas(ntriangles) = New cPolygon2D
      ReDim mContourAreas(ntriangles).Points.Points(ncorsn)
      mContourAreas(1).Points(1) = inPta
      mContourAreas(1).Points(2) = inPtb
      mContourAreas(1).Points(3) = inPtc
      mContourAreas(1).Points.Points(1).W = inColorScale.GetColorIndex(inPta.W)
      mContourAreas(1).Points.Points(2).W = inColorScale.GetColorIndex(inPta.W)
      mContourAreas(1).Points.Points(3).W = inColorScale.GetColorIndex(inPta.W)
      Return mContourAreas
    End If

    ' Takes the lowest-W corner as Pta; the swap below orders the other two, giving Pta.W <= Ptb.W
    ' <= Ptc.W, which the edge directions and the pairing loops rely on.
    If inPta.W <= inPtb.W And inPta.W <= inPtc.W Then
      Pta = inPta
      Ptb = inPtb
      Ptc = inPtc
    ElseIf inPtb.W <= inPta.W And inPtb.W <= inPtc.W Then
      Pta = inPtb
      Ptb = inPta
      Ptc = inPtc
    ElseIf inPtc.W <= inPta.W And inPtc.W <= inPtb.W Then
      Pta = inPtc
      Ptb = inPta
      Ptc = inPtb
    End If

    If Ptc.W <= Ptb.W Then
      Dim ptTmp As sPoint2D
      ptTmp = Ptb
      Ptb = Ptc
      Ptc = ptTmp
    End If

    MakeLine2(inMinStress, inMaxStress, inIncrement, mLine12, Pta, Ptb)
    MakeLine2(inMinStress, inMaxStress, inIncrement, mLine13, Pta, Ptc)
    MakeLine2(inMinStress, inMaxStress, inIncrement, mLine23, Ptb, Ptc)
    ' Pair 1 is Pta, the first point of both edge 12 and edge 13; a column is added for each pair
    ' of levels within 0.0001 of each other.
    ReDim Preserve mContour1213(2, 1)
    mContour1213(1, 1) = 1
    mContour1213(2, 1) = 1

    Dim nc1213 As Integer = 1
    Dim nTriangle As Integer = 0
    For i1 = 2 To UBound(mLine12)
      For i13 = 2 To UBound(mLine13)
        If Abs(mLine12(i1).W - mLine13(i13).W) < 0.0001 Then
          nc1213 += 1
          ReDim Preserve mContour1213(2, nc1213)
          mContour1213(1, nc1213) = i1
          mContour1213(2, nc1213) = i13
        End If
      Next
    Next




    ' Pairing starts at Ptb, the last point of edge 12 and the first of edge 23, so edge 12 is
    ' walked backwards.
    ReDim Preserve mContour1223(2, 1)
    mContour1223(1, 1) = UBound(mLine12)
    mContour1223(2, 1) = 1
    nTriangle = nTriangle + nc1213
    Dim nc1223 As Integer = 1
    For i1 = UBound(mLine12) - 1 To 1 Step -1
      For i23 = 2 To UBound(mLine23)
        If Abs(mLine12(i1).W - mLine23(i23).W) < 0.0001 Then
          nc1223 += 1
          ReDim Preserve mContour1223(2, nc1223)
          mContour1223(1, nc1223) = i1
          mContour1223(2, nc1223) = i23
        End If
      Next
    Next

    ' Pairing starts at Ptc, the last point of both edge 13 and edge 23, and both lists are walked
    ' backwards.
    ReDim Preserve mContour1323(2, 1)
    mContour1323(1, 1) = UBound(mLine13)
    mContour1323(2, 1) = UBound(mLine23)
    nTriangle = nTriangle + nc1223
    Dim nc1323 As Integer = 1
    For i1 = UBound(mLine13) - 1 To 1 Step -1
      For i23 = UBound(mLine23) - 1 To 1 Step -1
        If Abs(mLine13(i1).W - mLine23(i23).W) < 0.0001 Then
          nc1323 += 1
          ReDim Preserve mContour1323(2, nc1323)
          mContour1323(1, nc1323) = i1
          mContour1323(2, nc1323) = i23
        End If
      Next
    Next

    nTriangle = nTriangle + nc1323

    i1213 = UBound(mContour1213, 2)
    i1223 = UBound(mContour1223, 2)
    Dim il = UBound(mContour1213, 2)
    Dim il1 = UBound(mContour1323, 2)
    Dim il23 = UBound(mContour1223, 2)
    Dim il231 = UBound(mContour1323, 2)
    If i1213 + i1223 >= UBound(mLine12) Then
    Else
      Dim i11213 As Integer = i1213
      Dim i2 As Integer = UBound(mLine12) + 1 - i1223
    End If

    If il + il1 >= UBound(mLine12) Then
    Else
      Dim i11 As Integer = il
    End If
    If il23 + il231 >= UBound(mLine12) Then
    Else

    End If

    ' Sized as an upper bound from the pair counts, then trimmed to the number of quads actually
    ' built.
    ReDim mContourAreas(nTriangle)

    Dim ncorsn1 As Integer = 0
    ' Consecutive columns k and k+1 give one quad in the order edge A at k, edge B at k, edge B at
    ' k+1, edge A at k+1, so the outline does not cross itself; N columns give N-1 quads.
    For i1 = 1 To UBound(mContour1213, 2) - 1
      If mContourAreas(i1 + ncorsn1) Is Nothing Then mContourAreas(i1 + ncorsn1) = New cPolygon2D
      ReDim mContourAreas(i1 + ncorsn1).Points.Points(4)

      mContourAreas(i1 + ncorsn1).Points(1) = mLine12(mContour1213(1, i1))
      mContourAreas(i1 + ncorsn1).Points(2) = mLine13(mContour1213(2, i1))
      mContourAreas(i1 + ncorsn1).Points(4) = mLine12(mContour1213(1, i1 + 1))
      mContourAreas(i1 + ncorsn1).Points(3) = mLine13(mContour1213(2, i1 + 1))
    Next
    ' After the loop i1 equals the column count, so i1 - 1 adds this set's quads to the offset: 4
    ' columns give 3 quads, and the next set starts at slot 4.
    ncorsn1 = ncorsn1 + i1 - 1
    For i1 = 1 To UBound(mContour1223, 2) - 1
      If mContourAreas(i1 + ncorsn1) Is Nothing Then mContourAreas(i1 + ncorsn1) = New cPolygon2D
      ReDim mContourAreas(i1 + ncorsn1).Points.Points(4)
      mContourAreas(i1 + ncorsn1).Points(1) = mLine12(mContour1223(1, i1))
      mContourAreas(i1 + ncorsn1).Points(2) = mLine23(mContour1223(2, i1))
      mContourAreas(i1 + ncorsn1).Points(4) = mLine12(mContour1223(1, i1 + 1))
      mContourAreas(i1 + ncorsn1).Points(3) = mLine23(mContour1223(2, i1 + 1))
    Next
    ncorsn1 = ncorsn1 + i1 - 1
    For i1 = 1 To UBound(mContour1323, 2) - 1
      If mContourAreas(i1 + ncorsn1) Is Nothing Then mContourAreas(i1 + ncorsn1) = New cPolygon2D
      ReDim mContourAreas(i1 + ncorsn1).Points.Points(4)
      mContourAreas(i1 + ncorsn1).Points(1) = mLine13(mContour1323(1, i1))
      mContourAreas(i1 + ncorsn1).Points(2) = mLine23(mContour1323(2, i1))
      mContourAreas(i1 + ncorsn1).Points(4) = mLine13(mContour1323(1, i1 + 1))
      mContourAreas(i1 + ncorsn1).Points(3) = mLine23(mContour1323(2, i1 + 1))
    Next
    ncorsn1 = ncorsn1 + i1 - 1

    ReDim Preserve mContourAreas(ncorsn1)

    Dim icolor1, icolor2, icolor3, icolor4 As Integer
    Dim coColor As Integer

    ' No quad was built: fall back to the whole triangle as a four-corner polygon with Pta
    ' repeated.
    If ncorsn1 = 0 Then
      ncorsn1 = ncorsn1 + 1
      ReDim mContourAreas(1)
      mContourAreas(1) = New cPolygon2D
      ReDim mContourAreas(1).Points.Points(4)
      mContourAreas(1).Points(1) = Pta
      mContourAreas(1).Points(2) = Pta
      mContourAreas(1).Points(3) = Ptb
      mContourAreas(1).Points(4) = Ptc
    End If

    If Pta.W = Ptb.W And Pta.W = Ptc.W Then
      ReDim mContourAreas(1)
      mContourAreas(1) = New cPolygon2D
      ReDim mContourAreas(1).Points.Points(4)
      ncorsn1 = 1
      mContourAreas(1).Points(1) = Pta
      mContourAreas(1).Points(2) = Pta
      mContourAreas(1).Points(3) = Ptb
      mContourAreas(1).Points(4) = Ptc
    End If


    ' Gives every corner of a quad one level: the mean, lowered to any corner level below it. For
    ' corner levels 2, 2, 3, 3 the mean is 2.5, Integer assignment rounds it to even as 2, and the
    ' result stays 2.
    For i1 = 1 To ncorsn1
      icolor1 = mContourAreas(i1).Points(1).W
      icolor2 = mContourAreas(i1).Points(2).W
      icolor3 = mContourAreas(i1).Points(3).W
      icolor4 = mContourAreas(i1).Points(4).W
      coColor = (icolor1 + icolor2 + icolor3 + icolor4) / 4
      coColor = Convert.ToInt32(Math.Round(coColor, 0))

      If icolor1 < coColor Then coColor = icolor1
      If icolor2 < coColor Then coColor = icolor2
      If icolor3 < coColor Then coColor = icolor3
      If icolor4 < coColor Then coColor = icolor4
      mContourAreas(i1).Points.Points(1).W = coColor
      mContourAreas(i1).Points.Points(2).W = coColor
      mContourAreas(i1).Points.Points(3).W = coColor
      mContourAreas(i1).Points.Points(4).W = coColor
    Next

    Return mContourAreas

  End Function

  ''' <summary>
  ''' Runs MakeContour on the triangles (1,2,4), (1,3,4) and (2,3,4) of a quadrilateral and appends
  ''' each result into mFinalAreas; nothing is returned.
  ''' </summary>
  Public Sub MakeContours(ByRef pt1 As sPoint2D, ByRef Pt2 As sPoint2D, ByRef pt3 As sPoint2D, ByRef pt4 As sPoint2D, ByRef MaxStress As Double, ByRef MinStress As Double, ByRef increment As Double, inColorScale As cColorScaleSet)

    Dim i As Integer
    Dim j As Integer
    Dim i1 As Integer
    Dim i2 As Integer
    mOutput = False
    ReDim mXX(5)
    ReDim mYY(5)
    mXX(1) = pt1.X
    mYY(1) = pt1.Y
    mXX(2) = Pt2.X
    mYY(2) = Pt2.Y
    mXX(3) = pt3.X
    mYY(3) = pt3.Y
    mXX(4) = pt4.X
    mYY(4) = pt4.Y
    mXX(5) = pt1.X
    mYY(5) = pt1.Y

    i1 = 1
    MakeContour(pt1, Pt2, pt4, MaxStress, MinStress, increment, inColorScale)
    ' mContourAreas is 1-based, so its upper bound is its polygon count; slots i1 through i2
    ' receive this triangle's polygons.
    i2 = i1 - 1 + UBound(mContourAreas)
    ReDim Preserve mFinalAreas(i2)
    j = 0
    For i = i1 To i2
      If mFinalAreas(i) Is Nothing Then mFinalAreas(i) = New cPolygon2D
      ReDim mFinalAreas(i).Points.Points(4)
      j = j + 1
      mFinalAreas(i) = mContourAreas(j)
    Next

    i1 = i2 + 1
    MakeContour(pt1, pt3, pt4, MaxStress, MinStress, increment, inColorScale)
    i2 = i1 - 1 + UBound(mContourAreas)
    ReDim Preserve mFinalAreas(i2)
    j = 0
    For i = i1 To i2
      If mFinalAreas(i) Is Nothing Then mFinalAreas(i) = New cPolygon2D
      ReDim mFinalAreas(i).Points.Points(4)
      j = j + 1
      mFinalAreas(i) = mContourAreas(j)
    Next

    i1 = i2 + 1
    MakeContour(Pt2, pt3, pt4, MaxStress, MinStress, increment, inColorScale)
    i2 = i1 - 1 + UBound(mContourAreas)
    ReDim Preserve mFinalAreas(i2)
    j = 0
    ' For the third triangle, the corners are copied into each slot's own polygon instead of
    ' storing mContourAreas' polygon objects.
    For i = i1 To i2
      If mFinalAreas(i) Is Nothing Then mFinalAreas(i) = New cPolygon2D
      ReDim mFinalAreas(i).Points.Points(4)
      j = j + 1
      mFinalAreas(i).Points(1) = mContourAreas(j).Points(1)
      mFinalAreas(i).Points(2) = mContourAreas(j).Points(2)
      mFinalAreas(i).Points(3) = mContourAreas(j).Points(3)
      mFinalAreas(i).Points(4) = mContourAreas(j).Points(4)
    Next

    i1 = i2 + 1

  End Sub

  ''' <summary>
  ''' Lists edge points at each whole increment above MinStress between the end stresses, adding an
  ''' end point when it falls between levels; W holds the level count from MinStress. For example,
  ''' MinStress 0, increment 1 and W from 1.2 to 3.5 give levels 1.2, 2, 3 and 3.5.
  ''' </summary>
  Private Sub MakeLine(ByRef MinStress As Double, ByRef MAxStress As Double, ByRef increment As Double, ByRef Line12() As sPoint2D, ByRef pt1 As sPoint2D, ByRef Pt2 As sPoint2D)
    Dim i1 As Integer
    Dim incrementleft As Double
    Dim iCount As Integer
    Dim StartStress As Double
    Dim LastStresst As Double
    Dim n As Integer
    Dim i As Integer
    Dim j As Integer
    If pt1.W = Pt2.W Then
      ReDim Line12(2)
      Line12(1) = pt1
      Line12(2) = Pt2
    Else
      ' The start and last stresses are the whole multiples at or below each end's stress, rounded
      ' to three decimals.
      incrementleft = Math.Round(Int((pt1.W - MinStress) / increment) * increment, 3)
      StartStress = MinStress + incrementleft
      incrementleft = Math.Round(Int((Pt2.W - MinStress) / increment) * increment, 3)
      LastStresst = MinStress + incrementleft
      ' An end above its multiple becomes the first point at its fractional level, and the start
      ' moves up one increment.
      If StartStress < pt1.W Then
        StartStress = StartStress + increment
        ReDim Line12(1)
        Line12(1).X = pt1.X
        Line12(1).Y = pt1.Y
        Line12(1).W = Math.Abs(MinStress - pt1.W) / increment
        i1 = 1
      Else
        i1 = 0
      End If
      ' Counts increments between the start and last stresses; Integer assignment rounds the
      ' quotient.
      n = (LastStresst - StartStress) / increment
      If (LastStresst < Pt2.W) Then

        ReDim Preserve Line12(n + 2 + i1)
        Line12(n + 2 + i1) = Pt2
        Line12(n + 2 + i1).W = Math.Abs(MinStress - Pt2.W) / increment

      Else
        ReDim Preserve Line12(n + 1 + i1)
      End If

      If n > 0 Then
        incrementleft = Math.Round((LastStresst - StartStress) / n, 3)
      Else
        incrementleft = LastStresst
      End If

      iCount = 0
      For i = 1 To n + 1
        i1 = i1 + 1
        ' Interpolates linearly along the edge at that stress; pt1.W differs from Pt2.W in this
        ' branch, so the division is defined.
        Line12(i1).X = pt1.X + (-pt1.X + Pt2.X) * (StartStress + iCount * incrementleft - pt1.W) / (-pt1.W + Pt2.W)
        Line12(i1).Y = pt1.Y + (-pt1.Y + Pt2.Y) * (StartStress + iCount * incrementleft - pt1.W) / (-pt1.W + Pt2.W)
        Line12(i1).W = Math.Round(Math.Abs(MinStress - StartStress) / increment + iCount, 0)
        iCount = iCount + 1
        If Math.Abs(Line12(i1).W) < 0.0001 Then
          Line12(i1).W = 0
        End If
      Next
    End If

  End Sub
  ''' <summary>
  ''' Lists an edge's points at every whole level t = (W - inMinStress) / inIncrement, plus the ends
  ''' at fractional levels, rising; callers pass the lower-W end first. For min 0, increment 1 and W
  ''' 1.2 to 3.5: t1 = 1.2, t2 = 3.5, n1 = 2, n2 = 3, giving levels 1.2, 2, 3, 3.5; the ends then
  ''' round to 1 and 4.
  ''' </summary>
  Private Sub MakeLine2(ByRef inMinStress As Double, ByRef inMaxStress As Double, ByRef inIncrement As Double, ByRef inLine12() As sPoint2D, ByRef inPt1 As sPoint2D, ByRef inPt2 As sPoint2D)
    ' A zero increment returns with the list left unchanged.
    If inIncrement = 0 Then Exit Sub
    ' Equal ends give two points that keep their unrounded levels.
    If inPt1.W = inPt2.W Then
      ReDim inLine12(2)
      inLine12(1) = inPt1
      inLine12(2) = inPt2
      inLine12(1).W = (inPt1.W - inMinStress) / inIncrement
      inLine12(2).W = (inPt2.W - inMinStress) / inIncrement
    Else
      Dim t1 As Double = (inPt1.W - inMinStress) / inIncrement
      Dim t2 As Double = (inPt2.W - inMinStress) / inIncrement

      Dim n1 As Integer
      Dim n11 As Integer
      ' n1 is the first whole level at or above t1 and n2 the last at or below t2; n11 and n22
      ' shift the interior loop past any fractional end slots.
      If t1 = Int(t1) Then
        n1 = t1
        n11 = 0
      Else
        n1 = Int(t1) + 1
        n11 = 1
      End If
      Dim n2 As Integer
      Dim n22 As Integer

      If t2 = Int(t2) Then
        n2 = t2
        n22 = 0
      Else
        n2 = Int(t2)
        n22 = -1
      End If

      ' One slot for each whole level from n1 to n2, plus one for each fractional end.
      Dim n As Integer
      n = n2 - n1 + 1
      If t2 <> n2 Then n = n + 1
      If t1 <> n1 Then n = n + 1
      ReDim inLine12(n)
      ' In a single-line If, both statements after Then are conditional.
      If t2 <> n2 Then inLine12(n) = inPt2 : inLine12(n).W = t2
      If t1 <> n1 Then inLine12(1) = inPt1 : inLine12(1).W = t1


      Dim i As Integer
      ' Interior points take consecutive whole levels from n1, placed by interpolating on level
      ' between the two ends.
      For i1 = 1 + n11 To n + n22
        inLine12(i1).W = n1 + i
        i = i + 1
        inLine12(i1).X = inPt1.X + (inPt2.X - inPt1.X) / (t2 - t1) * (inLine12(i1).W - t1)
        inLine12(i1).Y = inPt1.Y + (inPt2.Y - inPt1.Y) / (t2 - t1) * (inLine12(i1).W - t1)
      Next
      ' Rounding the end levels makes every W whole, so the ends can match levels on other edges
      ' in MakeContour's 0.0001 pairing.
      inLine12(1).W = Math.Round(inLine12(1).W, 0, System.MidpointRounding.AwayFromZero)
      inLine12(n).W = Math.Round(inLine12(n).W, 0, System.MidpointRounding.AwayFromZero)

    End If
  End Sub

End Class
End Namespace
