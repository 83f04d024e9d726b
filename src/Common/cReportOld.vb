' Holds a report as an ordered list of pages with a cursor into it, drawn as a 2D graphic model.
' The navigation functions move the cursor and return the page under it, and Draw2D paints only
' that page. The cursor starts at -1, meaning no page yet. CurrentPage is a separate field that
' only the PageIndex setter keeps in step with the cursor.
Imports ZENLELIX.ZENLELIXCommon

Namespace Common

<cClassID("586b9b44-9e07-4a85-8dbb-979f194adfe9")> _
Public Class cReportOld
    Inherits Gr2D.cGraphicModel

    Private myPages As cReportPagesOld
    Private myCurrPage As cReportPageOld
    ''' <summary>
    ''' Cursor into myPages. NextPage, PreviousPage, FirstPage and LastPage move it but leave
    ''' myCurrPage as it was.
    ''' </summary>
    Private myPageIndex As Integer

    Sub New()
        MyBase.New()
        myPages = New cReportPagesOld
        myPageIndex = -1
    End Sub

    Sub New(ByVal inCap As String)
        MyBase.New()
        myPages = New cReportPagesOld
        myPageIndex = -1
    End Sub

    Public Property Pages As cReportPagesOld
        Get
            Return myPages
        End Get
        Set(value As cReportPagesOld)
            myPages = value
        End Set
    End Property

    Public Property CurrentPage As cReportPageOld
        Get
            Return myCurrPage
        End Get
        Set(value As cReportPageOld)
            myCurrPage = value
        End Set
    End Property

    Public Property PageIndex As Integer
        Get
            Return myPageIndex
        End Get
        Set(value As Integer)

            myPageIndex = value
            ' Any value is stored, but CurrentPage only follows when the value is in range. For
            ' example, with 3 pages, setting 5 keeps the old CurrentPage while Draw2D draws
            ' nothing.
            If value >= 0 And value < myPages.Count Then
                myCurrPage = myPages(myPageIndex)
            End If
        End Set
    End Property

    Public Function NextPage() As cReportPageOld

        ' From the starting -1 with 3 pages, this moves to 0 and returns the first page. At index
        ' 2 it falls through and returns page 2 again without moving. With no pages it returns
        ' Nothing.
        If myPageIndex < myPages.Count() - 1 Then
            myPageIndex += 1
            Return myPages(myPageIndex)
        ElseIf myPageIndex >= 0 And myPageIndex < myPages.Count Then
            Return myPages(myPageIndex)
        Else
            Return Nothing
        End If
    End Function

    Public Function PreviousPage() As cReportPageOld

        ' At index 0 the cursor stays put and the first page is returned again. At -1, or on an
        ' empty list, Nothing is returned.
        If myPageIndex > 0 Then
            myPageIndex -= 1
            Return myPages(myPageIndex)
        ElseIf myPageIndex >= 0 And myPageIndex < myPages.Count Then
            Return myPages(myPageIndex)
        Else
            Return Nothing
        End If
    End Function

    Public Function FirstPage() As cReportPageOld

        If myPages.Count >= 1 Then
            myPageIndex = 0
            Return myPages(myPageIndex)
        Else
            Return Nothing
        End If
    End Function

    Public Function LastPage() As cReportPageOld

        If myPages.Count >= 1 Then
            myPageIndex = myPages.Count - 1
            Return myPages(myPageIndex)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As Gr2D.cGraphicViewerGDI)

        'Draw current page
        If myPageIndex >= 0 And myPageIndex < myPages.Count Then
            Dim aPage As cReportPageOld
            aPage = myPages(myPageIndex)
            aPage.Draw2D(inPaper, inViewer)
        End If
    End Sub


End Class

End Namespace
