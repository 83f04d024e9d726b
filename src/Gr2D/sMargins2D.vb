' Holds the four margins of a drawing area, either as absolute lengths or as fractions of the full
' size. GetNetWidth and GetNetHeight subtract the margins in whichever mode Absolute selects.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
''' <summary>
''' Holds a set of 2D margins for a drawing area
''' </summary>
''' <remarks>
''' 1/12/12: Edited to make orientation match normal convention
''' </remarks>
Public Structure sMargins2D

    Public Top As Double
    Public Left As Double
    Public Bottom As Double
    Public Right As Double
    ''' <summary>
    ''' False means fractions of the whole: 0.1 is a tenth, not a tenth of a percent.
    ''' </summary>
    Public Absolute As Boolean 'True = absolute, False=percent
    Public Params As sParameterInTextSet

    Public Sub New(ByVal inTop As Double, ByVal inLeft As Double, ByVal inBot As Double, ByVal inRight As Double, Optional ByVal isAbs As Boolean = True)

        Me.Top = inTop
        Me.Left = inLeft
        Me.Bottom = inBot
        Me.Right = inRight
        Me.Absolute = isAbs

    End Sub

    ''' <summary>
    ''' Element 0 is skipped. Absolute is not set here and stays False, so these values are treated
    ''' as fractions.
    ''' </summary>
    Sub New(ByVal inVars() As Double)

        Dim aMaxVar As Double
        aMaxVar = inVars.GetUpperBound(0)

        If aMaxVar > 0.0# Then Me.Top = inVars(1)
        If aMaxVar > 1.0# Then Me.Left = inVars(2)
        If aMaxVar > 2.0# Then Me.Bottom = inVars(3)
        If aMaxVar > 3.0# Then Me.Right = inVars(4)

    End Sub

    ''' <summary>
    ''' Strings become Doubles by implicit conversion with the current culture; element 5, if
    ''' present, sets Absolute through CBool.
    ''' </summary>
    Sub New(ByVal inVars() As String)

        Dim aMaxVar As Double
        aMaxVar = inVars.GetUpperBound(0)

        If aMaxVar > 0.0# Then Me.Top = inVars(1)
        If aMaxVar > 1.0# Then Me.Left = inVars(2)
        If aMaxVar > 2.0# Then Me.Bottom = inVars(3)
        If aMaxVar > 3.0# Then Me.Right = inVars(4)
        If aMaxVar > 4.0# Then Me.Absolute = CBool(inVars(5))

    End Sub

    Public Function GetNetWidth(ByVal inW As Double) As Double

        If Me.Absolute = True Then
            ' For example, a width of 200 with Left 10 and Right 15 gives 175.
            Return inW - (Me.Left + Me.Right)
        Else
            ' For example, a width of 200 with Left 0.1 and Right 0.15 gives 200 × 0.75 = 150.
            Return inW * (1 - (Me.Left + Me.Right))
        End If

    End Function


    Public Function GetNetHeight(ByVal inH As Double) As Double

        If Me.Absolute = True Then
            Return inH - (Me.Top + Me.Bottom)
        Else
            Return inH * (1 - (Me.Top + Me.Bottom))
        End If

    End Function

    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean

        With inFile

            ' Bottom is written under the attribute name "Bot".
            .WriteAttributeLine(inTag, inTabs, _
                                     "Top", xApp.DblToStr(Me.Top), _
                                     "Left", xApp.DblToStr(Me.Left), _
                                     "Bot", xApp.DblToStr(Me.Bottom), _
                                     "Right", xApp.DblToStr(Me.Right), _
                                     "Absolute", CStr(Me.Absolute))

        End With

        Return True

    End Function

End Structure
End Namespace
