Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cGridSystem2D
    ''' <summary>
    ''' With DoInitialize the grid system is orthogonal, at scale 1, and has no grid lines,
    ''' dimension lines or lines yet.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : DispTag = "" : XMLTag = ""
            myType = GridSystemTypes.Orthogonal
            myGLs = New cGridLines2D
            myDLs = New cDimLines2D(0)
            myLins = New cLines2D(0)
            myBounds = New sBounds2D(0)
            myOrigin = New sOriginPoint(0)
            myDrawProps = New sDrawProperties(Color.Black, 1)
            myScaleFact = 1
        End If
    End Sub

    ''' <summary>
    ''' An empty grid system of the given type, margins and scale.
    ''' </summary>
    Public Sub New(ByVal inMargins As sMargins2D, ByVal inType As GridSystemTypes, ByVal inScaleFact As Double)
        Me.New(True)
        myMargins = inMargins
        myType = inType
        myScaleFact = inScaleFact
    End Sub

    ''' <summary>
    ''' A grid system holding inGLs, with the given margins, type and scale.
    ''' </summary>
    Public Sub New(ByVal inGLs As cGridLines2D, ByVal inMargins As sMargins2D, ByVal inType As GridSystemTypes, ByVal inScaleFact As Double)
        Me.New(inMargins, inType, inScaleFact)
        myGLs = inGLs
    End Sub
End Class
End Namespace
