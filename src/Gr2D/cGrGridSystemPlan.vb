' Builds a plan drawing of a rectangular grid from two sets of grid lines: the first set gives X
' positions and the second gives Y positions. GenerateView2D runs three steps in a fixed order.
' ComputeBounds stores the outer rectangle in ProjectedBounds, and GenerateLines and
' GenerateDimLines then read it for line extensions and dimension offsets, so they must not run
' first. GenerateOrtho fills both sets with evenly spaced lines. The default GridLines property
' reads or replaces either set by index 1 or 2. Draw2D builds a fresh view on every call.
Option Compare Text
Option Explicit On
Option Strict On

Imports ZENLELIX.LorvoLix.Common

Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
<cClassID("9b22cdf6-ea03-442d-829d-3e52d4539e60")> _
Public Class cGrGridSystemPlan
    Inherits cGraphicObject

#Region "CODE SECTION 001: Private Declarations"
    '*****************************************
    '**               CODE START            **
    '*****************************************

    Private myLins1 As cGridLines2D
    Private myLins2 As cGridLines2D

    ''' <summary>
    ''' Fractions of the grid height (Top, Bottom) or width (Left, Right) that set how far dimension
    ''' rows sit from the grid.
    ''' </summary>
    Private myDimOffset As sMargins2D
    ''' <summary>
    ''' Fractions of the average of grid width and height by which each segment is extended past the
    ''' lines it joins.
    ''' </summary>
    Private myGridExt As sMargins2D
    Private myDimLocation As DimLocation

    Private mySysType As GridSystemTypes

    '************************************************
    '**               CODE NOT CHECKED             **
    '************************************************

    Public Function GenerateView2D() As sView2D
        Dim v As New sView2D("")
        '
        ComputeBounds()
        v.Lines = GenerateLines()
        v.DimLines = GenerateDimLines()
        v.UpdateEntitiesList()
        Return v
    End Function
    Private Function ComputeBounds() As sBounds2D
        ' Takes the first and last line of each set as minimum and maximum, so each set is
        ' expected to be in increasing coordinate order.
        Dim N1 As Integer = myLins1.GridLines.GetUpperBound(0)
        Dim N2 As Integer = myLins2.GridLines.GetUpperBound(0)
        '
        Dim aBnd As New sBounds2D(0.0)
        aBnd.MinX = myLins1.GridLines(1).Cord
        aBnd.MaxX = myLins1.GridLines(N1).Cord
        aBnd.MinY = myLins2.GridLines(1).Cord
        aBnd.MaxY = myLins2.GridLines(N2).Cord
        Me.ProjectedBounds = aBnd
        Return aBnd
    End Function
    Private Function GenerateLines() As cLines2D
        Dim i, j As Integer
        Dim aCount As Integer
        '
        Dim N1 As Integer = myLins1.GridLines.GetUpperBound(0)
        Dim N2 As Integer = myLins2.GridLines.GetUpperBound(0)
        ' Each of the N2 second-set lines gives N1-1 segments, and each of the N1 first-set lines
        ' gives N2-1. Example: N1=3, N2=2 gives 3+4=7 filled; the N1*N2 spare slots are trimmed at the end.
        aCount = (N2 - 1) * N1 + (N1 - 1) * N2
        aCount += N1 * N2
        '
        Dim x1, x2, y1, y2 As Double
        Dim aBnd As sBounds2D = Me.ProjectedBounds
        ' Example: a 10 by 6 grid gives aScale 8, so a Left extension of 0.1 moves each segment
        ' start 0.8 to the left.
        Dim aScale As Double = (aBnd.Width() + aBnd.Height()) / 2
        Dim Lins As New cLines2D(aCount)
        '
        'generate X-lines
        aCount = 0
        ' Horizontal segments: for each Y line, one segment per pair of neighbouring X lines, each
        ' extended on its own, so neighbouring segments overlap.
        For j = 1 To N2
            y1 = myLins2.GridLines(j).Cord
            For i = 1 To N1 - 1
                aCount += 1
                x1 = myLins1.GridLines(i).Cord - aScale * myGridExt.Left
                x2 = myLins1.GridLines(i + 1).Cord + aScale * myGridExt.Right
                Lins.Lines(aCount) = New cLine2D(x1, y1, x2, y1)
            Next i
        Next j
        '
        'generate Y-lines
        For i = 1 To N1
            x1 = myLins1.GridLines(i).Cord
            For j = 1 To N2 - 1
                aCount += 1
                y1 = myLins2.GridLines(j).Cord - aScale * myGridExt.Bottom
                y2 = myLins2.GridLines(j + 1).Cord + aScale * myGridExt.Top
                Lins.Lines(aCount) = New cLine2D(x1, y1, x1, y2)
            Next j
        Next i
        ' Preserve keeps the filled entries and drops the spare slots, leaving index 0 unused as
        ' before.
        ReDim Preserve Lins.Lines(aCount)
        Return Lins
    End Function
    Private Function GenerateDimLines() As cDimLines2D
        Dim i, j As Integer
        '
        Dim N1 As Integer = myLins1.GridLines.GetUpperBound(0)
        Dim N2 As Integer = myLins2.GridLines.GetUpperBound(0)
        '
        Dim dimX1, dimX2, dimY1, dimY2 As Double
        ' Both gaps are half the Top offset times the grid height. aMar is also used for the
        ' vertical dimensions on the left or right.
        Dim aMarBreak = (Me.ProjectedBounds.Height() * myDimOffset.Top * 0.5)
        Dim aMar = (Me.ProjectedBounds.Height() * myDimOffset.Top * 0.5)
        '
        Dim aCount As Integer
        Dim DLins As New cDimLines2D(0)
        Dim aTot As Integer = N1 + N2
        '
        'generate X-Dims
        aCount = 0
        ' Upper bound N1+N2 holds the most that is added: (N1-1)+1 horizontal plus (N2-1)+1
        ' vertical dimensions.
        DLins.DimLines = New cDimLine2D(aTot) {}
        Dim aTxt As String
        Dim aL1, aL2 As Double
        ' Top places the horizontal dimensions above the grid. The other locations
        ' place them below.
        Select Case myDimLocation
            Case DimLocation.Top
                dimY1 = Me.ProjectedBounds.MaxY + ProjectedBounds.Height() * myDimOffset.Top
                dimY2 = dimY1 + aMarBreak
            Case Else
                dimY1 = Me.ProjectedBounds.MinY - ProjectedBounds.Height() * myDimOffset.Bottom
                dimY2 = dimY1 - aMarBreak
        End Select
        ' Example: X lines at 0, 5 and 12 give dimensions "5" and "7" on the first row, then an
        ' overall "12" one gap further out.
        For i = 1 To N1 - 1
            aCount += 1
            aL1 = myLins1.GridLines(i).Cord
            aL2 = myLins1.GridLines(i + 1).Cord
            aTxt = xApp.FormatValue(aL2 - aL1, eDataTypes.Length)
            DLins.DimLines(aCount) = New cDimLine2D(aTxt, New sPoint2D(aL1, dimY1), New sPoint2D(aL2, dimY1), New sPoint2D(aL2, dimY1))
        Next i
        ' A single line has no span, so the overall dimension is skipped.
        If N1 > 1 Then
            aCount += 1
            aL1 = myLins1.GridLines(1).Cord
            aL2 = myLins1.GridLines(N1).Cord
            aTxt = xApp.FormatValue(aL2 - aL1, eDataTypes.Length)
            DLins.DimLines(aCount) = New cDimLine2D(aTxt, New sPoint2D(aL1, dimY2), New sPoint2D(aL2, dimY2), New sPoint2D(aL2, dimY2))
        End If
        '
        'generate Y-dims
        Select Case myDimLocation
            ' Left puts the vertical dimensions left of the grid, stepping further left. Every
            ' other location puts them on the right.
            Case DimLocation.Left
                dimX1 = Me.ProjectedBounds.MinX - ProjectedBounds.Width * myDimOffset.Left
                dimX2 = dimX1 - aMar
            Case Else
                dimX1 = Me.ProjectedBounds.MaxX + ProjectedBounds.Width * myDimOffset.Right
                dimX2 = dimX1 + aMar
        End Select

        For i = 1 To N2 - 1
            aCount += 1
            aL1 = Me.myLins2.GridLines(i).Cord
            aL2 = Me.myLins2.GridLines(i + 1).Cord
            aTxt = xApp.FormatValue(aL2 - aL1, eDataTypes.Length)
            DLins.DimLines(aCount) = New cDimLine2D(aTxt, New sPoint2D(dimX1, aL1), New sPoint2D(dimX1, aL2), New sPoint2D(dimX1, aL2))
        Next i

        If N2 > 1 Then
            aCount += 1
            aL1 = Me.myLins2.GridLines(1).Cord
            aL2 = Me.myLins2.GridLines(N2).Cord
            aTxt = xApp.FormatValue(aL2 - aL1, eDataTypes.Length)
            DLins.DimLines(aCount) = New cDimLine2D(aTxt, New sPoint2D(dimX2, aL1), New sPoint2D(dimX2, aL2), New sPoint2D(dimX2, aL2))
        End If
        '
        ReDim Preserve DLins.DimLines(aCount)
        Return DLins
    End Function

    Public Overrides Sub Draw2D(inPaper As Graphics, inViewer As cGraphicViewerGDI)
        GenerateView2D().Draw2D(inPaper, inViewer)
    End Sub

    ''' <summary>
    ''' Lines start at coordinate 0 and are spaced by inDx or inDy. The method returns this object
    ''' so calls can be chained.
    ''' </summary>
    Public Function GenerateOrtho(inNx As Integer, inNy As Integer, inDx As Double, inDy As Double) As cGrGridSystemPlan
        Dim i As Integer
        '
        Dim id As String
        Dim aCord As Double
        '
        myLins1 = New cGridLines2D(inNx)
        For i = 1 To inNx
            aCord = (i - 1) * inDx
            ' The first set is named by letters from "A": i=3 gives "C".
            id = Chr(i + 65 - 1)
            myLins1.GridLines(i) = New cGridLine2D(id, GridLineDirections.X, aCord)
        Next i
        '
        myLins2 = New cGridLines2D(inNy)
        For i = 1 To inNy
            aCord = (i - 1) * inDy
            ' Str puts a leading space before positive numbers, so the names are " 1", " 2" and so
            ' on.
            id = Str(i)
            myLins2.GridLines(i) = New cGridLine2D(id, GridLineDirections.Y, aCord)
        Next i
        '
        Me.mySysType = GridSystemTypes.Ortho
        '
        Return Me
    End Function
    Public Property GridSystemType As GridSystemTypes
        Get
            Return mySysType
        End Get
        Set(value As GridSystemTypes)
            mySysType = value
        End Set
    End Property
    ''' <summary>
    ''' Any index other than 1 or 2 reads Nothing, and setting it does nothing.
    ''' </summary>
    Default Public Property GridLines(ByVal inID As Integer) As cGridLines2D
        Get
            Dim aLins As cGridLines2D
            Select Case inID
                Case 1
                    aLins = myLins1
                Case 2
                    aLins = myLins2
            End Select
            Return aLins
        End Get
        Set(value As cGridLines2D)
            Select Case inID
                Case 1
                    myLins1 = value
                Case 2
                    myLins2 = value
            End Select
        End Set
    End Property

    '*****************************************
    '**               CODE END              **
    '*****************************************
#End Region

End Class
End Namespace
