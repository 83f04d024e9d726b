Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Structure sCellItem
    ''' <summary>
    ''' With DoInitialize the cell is empty, spans one row and one column, and has black 10 point
    ''' Arial text and a black 1 unit border.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : Text = "" : ImageFile = "" : StyleName = "" : Tag = ""
            NCols = 1 : NRows = 1
            TextFmt = New sTextProperties(Color.Black, "Arial", 10)
            BorderFmt = New sDrawProperties(Color.Black, 1)
        End If
    End Sub
End Structure
End Namespace
