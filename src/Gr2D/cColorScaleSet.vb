' Builds a fixed rainbow colour table and maps numbers, indexes or string IDs onto it. The
' constructor fills slots 1 to Count with a ramp from magenta through red, orange, yellow, green
' and cyan to blue, whose length grows with the step count; slot 0 is never filled. SetScaleRange
' then spreads reference values evenly over the slots, and the value lookups depend on it having
' been called. SetReferenceIDs attaches IDs for the string lookup. Indexed getters return a
' default result outside 1 to Count.
Option Explicit On
Option Strict Off

Imports ZENLELIX.ZENLELIXCommon
Namespace Gr2D

    <cClassIDAttribute("997cbb86-0d92-4dca-b16b-7be2ca08c039")> Public Class cColorScaleSet
        ''' <summary>
        ''' The constructor creates this after building the table; nothing else in this class reads
        ''' it.
        ''' </summary>
        Public Contourer As cColoContours
        ''' <summary>
        ''' Each table entry holds RGB channels, the value it stands for once SetScaleRange runs,
        ''' and an optional ID; InitializeFullRange sets the channels directly.
        ''' </summary>
        Private Structure sColorRGB
            Public R As Integer
            Public G As Integer
            Public B As Integer
            Public RefVal As Double
            Public RefID As String
            Public Sub New(ByVal inClr As Drawing.Color, ByVal inID As String)
                R = inClr.R
                G = inClr.G
                B = inClr.B
                RefID = inID
            End Sub
            Public Function GetColor() As Drawing.Color
                Return Drawing.Color.FromArgb(R, G, B)
            End Function
        End Structure
        ''' <summary>
        ''' Both stay 0 until SetScaleRange runs, which leaves GetValueIncrement at 0.
        ''' </summary>
        Private mMinVal As Double
        Private mMaxVal As Double
        ''' <summary>
        ''' Indexed from 1; slot 0 is allocated but the lookups never read it.
        ''' </summary>
        Private myColors() As sColorRGB
        Public Sub New(ByVal inColorSteps As Integer)
            Me.InitializeFullRange(inColorSteps)
            Contourer = New cColoContours
        End Sub
        Private Sub InitializeFullRange(ByVal inColorSteps As Integer)
            ' Magenta = darker purple and lighter purple at value as defined by inputs
            Dim i As Integer
            Dim j As Integer = 4
            Dim myCOunt As Integer = inColorSteps
            Dim mStep2 As Integer = inColorSteps * 2
            ' Seven fixed anchor colours plus 8n ramp colours (four ramps of n steps and two of
            ' 2n) exactly fill indexes 1 to 7 + 8n; for n = 2 the upper bound is 23.
            ReDim myColors(7 + (8 * myCOunt))
            'Magenta Start at 200
            i = 1
            myColors(i).R = 200 '3 1
            myColors(i).G = 0 '0
            myColors(i).B = 200 '1
            i += 1
            'Magenta to red
            For j = 1 To myCOunt
                myColors(i).R = 255 ' 4
                myColors(i).G = 0 '0
                ' The / operator yields a Double that Option Strict Off rounds into the Integer
                ' field. For n = 2, j = 1 gives 255 - 85 = 170 and j = 2 gives 85, so ramp steps
                ' never repeat the anchor values on either side.
                myColors(i).B = 255 - (255 * j / (myCOunt + 1)) '1 ' 255 to 0
                i += 1
            Next j
            myColors(i).R = 255 '4
            myColors(i).G = 0 '0
            myColors(i).B = 0 '0
            i += 1
            'red to orange
            For j = 1 To myCOunt
                myColors(i).R = 255 ' 4
                myColors(i).G = 0 + (127 * j / (myCOunt + 1)) '1 ' 0 to 127
                myColors(i).B = 0 '0
                i += 1
            Next j
            myColors(i).R = 255 ' 4
            myColors(i).G = 127 '1
            myColors(i).B = 0 ' 0
            i += 1
            'orange to yellow
            For j = 1 To mStep2
                myColors(i).R = 255 '4
                myColors(i).G = 127 + (126 * j / (mStep2 + 1)) '1 '127 to 253
                myColors(i).B = 0 '0
                i += 1
            Next j
            myColors(i).R = 255 '4
            myColors(i).G = 255 ' 1
            myColors(i).B = 0 '0
            i += 1
            'Yellow to green
            For j = 1 To myCOunt
                myColors(i).R = 255 - (255 * j / (myCOunt + 1)) '3 '255 to 0
                myColors(i).G = 255 '1
                myColors(i).B = 0 '0
                i += 1
            Next j
            myColors(i).R = 0 ' 3
            myColors(i).G = 255 '1
            myColors(i).B = 0 '0
            i += 1
            'green to cyan
            For j = 1 To myCOunt
                myColors(i).R = 0 ' 3
                myColors(i).G = 255 '1
                myColors(i).B = 0 + (255 * j / (myCOunt + 1)) '1
                i += 1
            Next j
            myColors(i).R = 0 ' 3
            myColors(i).G = 255 ' 1
            myColors(i).B = 255 '1
            i += 1
            For j = 1 To mStep2
                myColors(i).R = 0 '3
                myColors(i).G = 255 - (255 * j / (mStep2 + 1)) '1
                myColors(i).B = 255 '1
                i += 1
            Next j
            myColors(i).R = 0 '3
            myColors(i).G = 0 '0
            ' This final entry lands on index 7 + 8n, the array's upper bound, so every slot from
            ' 1 up is filled.
            myColors(i).B = 187 '2
        End Sub
        Public Function Count() As Integer
            ' Uses the upper bound rather than Length because slot 0 is unused; the result equals
            ' the number of filled colours.
            Return myColors.GetUpperBound(0)
        End Function
        Public Sub SetScaleRange(ByVal inMinVal As Double, ByVal inMaxVal As Double)
            Dim GrDelta As Double
            Dim C As Integer
            C = Me.Count()
            ' Divides by Count rather than Count - 1, so slot 1 gets inMinVal and slot Count gets
            ' inMaxVal - GrDelta; with 23 colours over 0 to 23, RefVal runs from 0 to 22.
            GrDelta = (inMaxVal - inMinVal) / C
            For i = 1 To C
                myColors(i).RefVal = inMinVal + (i - 1) * GrDelta
            Next
            mMinVal = inMinVal
            mMaxVal = inMaxVal
        End Sub
        Public Sub SetReferenceIDs(ByVal inList() As String)
            Dim minCount As Integer
            Dim C As Integer
            C = Me.Count()
            ' Uses the list's upper bound, so inList(0) is ignored and ID i goes to colour i;
            ' entries beyond the shorter side are left unchanged.
            minCount = Math.Min(C, inList.GetUpperBound(0))
            For i = 1 To minCount
                myColors(i).RefID = inList(i)
            Next
        End Sub

        Public Function GetColor(ByVal inIndex As Integer) As System.Drawing.Color
            Dim i As Integer
            i = Me.Count()
            ' An index outside 1 to Count returns the default Color, which is Color.Empty.
            If inIndex >= 1 And inIndex <= i Then
                GetColor = myColors(inIndex).GetColor
            End If
        End Function

        Public Function GetColor(ByVal inID As String) As System.Drawing.Color
            Dim i As Integer
            i = Me.Count()
            For j = 1 To i
                If myColors(j).RefID = inID Then
                    Return myColors(j).GetColor
                End If
            Next
            ' Returned when no RefID matches; when IDs repeat, the lowest slot wins.
            Return Drawing.Color.LightGray
        End Function

        Public Function GetColor(ByVal inValue As Double) As System.Drawing.Color
            Dim i As Integer
            Dim c As Integer
            c = Me.Count()
            ' Values at or below the first reference map to slot 1 and values at or above the last
            ' map to slot Count. Before SetScaleRange every RefVal is 0, so only that split
            ' applies.
            If inValue <= myColors(1).RefVal Then
                Return myColors(1).GetColor

            ElseIf inValue >= myColors(c).RefVal Then
                Return myColors(c).GetColor
            Else
                'Return a color off the list
                For i = 1 To c
                    ' Picks the first slot whose RefVal exceeds the value, the upper end of its
                    ' band; on the 0-to-23 scale both 5 and 5.5 give slot 7, whose RefVal is 6.
                    If myColors(i).RefVal > inValue Then
                        Return myColors(i).GetColor
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Uses the same banding as GetColor(Double) but returns the slot number instead of the
        ''' colour.
        ''' </summary>
        Public Function GetColorIndex(ByVal inValue As Double) As Integer
            Dim i As Integer
            Dim c As Integer
            c = Me.Count()
            If inValue <= myColors(1).RefVal Then
                Return 1

            ElseIf inValue >= myColors(c).RefVal Then
                Return c
            Else
                'Return a color off the list
                For i = 1 To c
                    If myColors(i).RefVal > inValue Then
                        Return i
                    End If
                Next
            End If
        End Function
        Public Function GetRefValue(ByVal inIndex As Integer) As Double
            Dim i As Integer
            i = Me.Count()
            ' Returns 0 for an index outside 1 to Count.
            If inIndex >= 1 And inIndex <= i Then
                GetRefValue = myColors(inIndex).RefVal
            End If
        End Function
        Public Function GetRefID(ByVal inIndex As Integer) As String
            Dim i As Integer
            i = Me.Count()
            If inIndex >= 1 And inIndex <= i Then
                GetRefID = myColors(inIndex).RefID
            Else
                GetRefID = ""
            End If
        End Function
        Public Function GetMaxVal() As Double
            GetMaxVal = mMaxVal
        End Function
        Public Function GetMinVal() As Double
            GetMinVal = mMinVal
        End Function
        Public Function GetValueIncrement() As Double
            ' Divides by Count, matching SetScaleRange, so 23 colours over 0 to 23 give 1.
            GetValueIncrement = (mMaxVal - mMinVal) / Me.Count()
        End Function
    End Class 'cColorScaleSet

End Namespace
