' Describes points placed along a line, such as holes. sPointPatternPoint holds a single point's
' count, diameter and caption. sPointPatternLine.GetPoints builds a cPoints2D along a centre line.
' The number of points comes either from Specing or from TotalNumber, and each point gets the
' pattern's diameter and caption. Both structures can load Cap, NP and Dia from an XML attribute
' pair list.
Imports ZENLELIX.LorvoLix.Common


Namespace Gr2D
Public Structure sPointPatternPoint

    Public TotalNumber As Integer
    Public NPerGroup As Integer
    Public Dia As Double
    Public Caption As String
    Public Alive As Boolean
    Public Params As sParameterInTextSet

    Sub New(ByVal inDia As Double)

        Me.TotalNumber = 1
        Me.Dia = inDia
        Me.Caption = Me.Dia.ToString
        Me.Alive = True
        Me.NPerGroup = 1

    End Sub

    ''' <summary>
    ''' NPerGroup is not read here and keeps its earlier value.
    ''' </summary>
    Public Sub FromAttrPairList(ByVal inList() As String)
        Me.Caption = cXMLFile.FindStrAttrFromPairList(inList, "Cap", "")
        Me.TotalNumber = cXMLFile.FindIntAttrFromPairList(inList, "NP", 0)
        Me.Dia = cXMLFile.FindDblAttrFromPairList(inList, "Dia", 1)

        Me.Alive = True

    End Sub


End Structure

Public Structure sPointPatternLine

    Public TotalNumber As Integer
    Public NPerGroup As Integer
    ''' <summary>
    ''' Distance between points, used only when UseSpacing is True.
    ''' </summary>
    Public Specing As Double
    Public Dia As Double
    Public Caption As String
    Public Alive As Boolean
    Public UseSpacing As Boolean
    Public OmitCorners As Boolean
    Public OffsetStart As Double
    Public OffsetEnd As Double
    Public OffsetFromCL As Double
    Public Params As sParameterInTextSet

    Sub New(ByVal inNPoints As Integer, ByVal inDia As Double)

        Me.TotalNumber = inNPoints
        Me.Dia = inDia
        Me.Caption = Me.Dia.ToString
        Me.Alive = True
        Me.UseSpacing = False

    End Sub

    Sub New(ByVal inSpacing As Double, ByVal inDia As Double, ByVal inOffset As Double)

        Me.TotalNumber = 0
        Me.Specing = inSpacing
        Me.Dia = inDia
        Me.Caption = Me.Dia.ToString
        Me.Alive = True
        Me.UseSpacing = True
        Me.OffsetFromCL = inOffset

    End Sub

    ''' <summary>
    ''' The argument only selects this overload; Alive set to False marks the pattern as empty.
    ''' </summary>
    Sub New(ByVal inDummy As Double)

        Me.Alive = False

    End Sub

    ''' <summary>
    ''' A point count of zero or less returns an empty collection without touching the line.
    ''' </summary>
    Public Function GetPoints(ByVal inCL As cLine2D) As cPoints2D

        Dim aNumber As Integer
        Dim aCL As cLine2D
        Dim aLength As Double = inCL.Length
        ' With UseSpacing set the point count comes from Specing, otherwise from TotalNumber. Assigning to an
        ' Integer rounds to nearest, ties to even: length 100 with spacing 30 gives 3, and with
        ' spacing 40 gives 2. A Specing of 0 makes the quotient infinite or NaN, and the
        ' conversion throws.
        If Me.UseSpacing Then
            aNumber = aLength / Me.Specing
        Else
            aNumber = Me.TotalNumber
        End If
        aCL = inCL
        Dim oPoints As New cPoints2D(0)

        Dim aDivBy As Double = 1.0

        If aNumber > 0 Then
            ' With a nonzero OffsetFromCL, the points are laid on a line offset from the centre
            ' line.
            If Me.OffsetFromCL <> 0 Then aCL = inCL.GetOffsetLine(Me.OffsetFromCL)
            oPoints.Add(aCL.GetPointsAlongLength(aNumber, False))
            For ii As Integer = 1 To oPoints.Count()
                oPoints.Points(ii).Dia = Me.Dia / aDivBy
                oPoints.Points(ii).IDName = Me.Caption
            Next ii
        End If

        Return oPoints

    End Function

    ''' <summary>
    ''' Only Cap, NP and Dia are read. UseSpacing, Specing and the offsets keep their earlier
    ''' values, so on a fresh value GetPoints takes its count from NP.
    ''' </summary>
    Public Sub FromAttrPairList(ByVal inList() As String)
        Me.Caption = cXMLFile.FindStrAttrFromPairList(inList, "Cap", "")
        Me.TotalNumber = cXMLFile.FindIntAttrFromPairList(inList, "NP", 0)
        Me.Dia = cXMLFile.FindDblAttrFromPairList(inList, "Dia", 1)

        Me.Alive = True

    End Sub

End Structure

End Namespace
