' Loads a comma-separated text file into a 1-based string grid and writes it back out.
' ReadFromFile sets NRows from the non-blank lines and NCols from the third of them, then fills
' Data. WriteSheet walks the same 1..NRows by 1..NCols range, so row 0 and column 0 of Data are
' never used.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon


Namespace Common

    <cClassIDAttribute("b89f24b2-e803-416e-adc3-9f8dfa7eeba0")> Public Class cTextArray

        Public NRows As Integer
        Public NCols As Integer
        Public Data(,) As String

        Public Sub New()
            NRows = 0
            NCols = 0
            Data = New String(0, 0) {}
        End Sub

        Public Sub New(ByVal inRow As Integer, ByVal inCol As Integer)
            NRows = inRow
            NCols = inCol
            ReDim Data(inRow, inCol)
        End Sub

        ''' <summary>
        ''' Returns False on any exception. A line made only of commas, such as ",,,", is skipped
        ''' and does not count as a row.
        ''' </summary>
        Public Function ReadFromFile(ByVal inFile As String) As Boolean
            Dim N As Integer = 0
            Dim wdata As Boolean
            Dim DFile As Integer
            Try
                DFile = FreeFile()
                FileOpen(DFile, inFile, OpenMode.Input)
                Dim xs() As String
                Dim Pars() As String

                ' xs is 1-based and grows in steps of 1000 slots as lines arrive.
                ReDim xs(1000)

                Do While Not EOF(DFile)
                    Dim X As String = LineInput(DFile)
                    Dim Y As String = X.Replace(",", "")
                    If Y <> "" Then
                        N += 1
                        If N > xs.GetUpperBound(0) Then
                            ReDim Preserve xs(N + 1000)
                        End If
                        xs(N) = X
                    End If
                Loop
                FileClose(DFile)
                NRows = N

                ' NCols comes only from the third kept line, so with two or fewer lines it keeps
                ' its previous value.
                If N > 2 Then
                    Pars = xs(3).Split(CChar(","))
                    NCols = Pars.GetUpperBound(0) + 1
                End If

                ReDim Data(NRows, NCols)

                For row_idx As Integer = 1 To NRows
                    Dim S() As String = xs(row_idx).Split(CChar(","))
                    ' Short rows leave their trailing cells Nothing and extra fields are dropped.
                    ' An empty field becomes "0", so "a,,b" with NCols 3 stores a, 0, b.
                    For col_idx As Integer = 1 To Math.Min(NCols, S.GetUpperBound(0) + 1)
                        If S(col_idx - 1) = "" Then S(col_idx - 1) = "0"
                        Data(row_idx, col_idx) = S(col_idx - 1)
                    Next
                Next
                wdata = True
            Catch ex As Exception
                wdata = False
            End Try
            Return wdata
        End Function

        Public Sub WriteSheet(ByVal inFile As String)
            Using Printstream As New IO.StreamWriter(inFile)
            For row_idx As Integer = 1 To NRows
                Dim line As String = ""
                For col_idx As Integer = 1 To NCols
                    ' Every field, including the last, is followed by a comma, so a row a, 0, b is
                    ' written as "a,0,b,".
                    line += Data(row_idx, col_idx).ToString + ","
                Next
                Printstream.WriteLine(line)
            Next
            End Using
        End Sub

    End Class

End Namespace
