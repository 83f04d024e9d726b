Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cGRSizingHandle
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A square handle of inSize centred at (inX, inY) that sizes in all directions.
    ''' </summary>
    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double)
        Me.New(inX, inY, inSize, BasicShapeTypes.Rectangle, SizingDirectionTypes.All)
    End Sub

    ''' <summary>
    ''' A handle of shape inShape and size inSize centred at (inX, inY) that sizes in all directions.
    ''' </summary>
    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double, ByVal inShape As BasicShapeTypes)
        Me.New(inX, inY, inSize, inShape, SizingDirectionTypes.All)
    End Sub

    ''' <summary>
    ''' A handle of shape inShape and size inSize centred at (inX, inY) that sizes along inDir. The
    ''' mesh is built at the origin and moved to the centre.
    ''' </summary>
    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inSize As Double, ByVal inShape As BasicShapeTypes, ByVal inDir As SizingDirectionTypes)
        MyBase.New()
        mySize = inSize
        myShape = inShape
        mySizingDir = inDir
        myDrawProps = New sDrawProperties(Color.Black, 1, Color.White, True, True)
        GenerateMesh()
        myX = 0 : myY = 0
        SetPosition(inX, inY)
    End Sub
End Class
End Namespace
