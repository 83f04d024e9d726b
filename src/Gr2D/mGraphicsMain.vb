Imports System.Drawing

Namespace Gr2D
''' <summary>
''' Device context helpers for the graphics: take a context of a window (0 is the screen), read its
''' capabilities and give it back.
''' </summary>
''' <remarks>A context number from GetDC is valid until ReleaseDC. Where no display can be opened,
''' as in a service or a run without a desktop, the context is that of an off-screen bitmap, at the
''' 96 dpi baseline.</remarks>
Public Module mGraphicsMain

    ''' <summary>
    ''' GetDeviceCaps index: pixels per logical inch across.
    ''' </summary>
    Public Const LOGPIXELSX As Integer = 88
    ''' <summary>
    ''' GetDeviceCaps index: pixels per logical inch down.
    ''' </summary>
    Public Const LOGPIXELSY As Integer = 90

    Private myContexts As New Dictionary(Of Integer, Graphics)
    Private myImages As New Dictionary(Of Integer, Image)
    Private myLastContext As Integer = 0

    ''' <summary>
    ''' Takes a device context of the window hWnd, or of the screen when hWnd is 0, and returns its
    ''' number. Each context taken must be given back with ReleaseDC.
    ''' </summary>
    Public Function GetDC(ByVal hWnd As Integer) As Integer
        Dim g As Graphics
        Dim img As Image = Nothing
        Try
            g = Graphics.FromHwnd(New IntPtr(hWnd))
        Catch ex As Exception
            img = New Bitmap(1, 1)
            g = Graphics.FromImage(img)
        End Try
        SyncLock myContexts
            myLastContext += 1
            myContexts.Add(myLastContext, g)
            If img IsNot Nothing Then myImages.Add(myLastContext, img)
            Return myLastContext
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the capability nIndex of the context hdc (LOGPIXELSX, LOGPIXELSY), or 0 for a
    ''' context not taken or an index not known.
    ''' </summary>
    Public Function GetDeviceCaps(ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
        Dim g As Graphics = Nothing
        SyncLock myContexts
            If Not myContexts.TryGetValue(hdc, g) Then Return 0
            Select Case nIndex
                Case LOGPIXELSX
                    Return CInt(Math.Round(g.DpiX))
                Case LOGPIXELSY
                    Return CInt(Math.Round(g.DpiY))
                Case Else
                    Return 0
            End Select
        End SyncLock
    End Function

    ''' <summary>
    ''' Gives back the context hdc taken by GetDC. Returns 1 if it was released, 0 if it was not
    ''' taken.
    ''' </summary>
    Public Function ReleaseDC(ByVal hWnd As Integer, ByVal hdc As Integer) As Integer
        Dim g As Graphics = Nothing
        Dim img As Image = Nothing
        SyncLock myContexts
            If Not myContexts.TryGetValue(hdc, g) Then Return 0
            myContexts.Remove(hdc)
            g.Dispose()
            If myImages.TryGetValue(hdc, img) Then
                myImages.Remove(hdc)
                img.Dispose()
            End If
        End SyncLock
        Return 1
    End Function

End Module
End Namespace
