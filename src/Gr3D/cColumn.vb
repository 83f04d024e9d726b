Namespace Gr3D
    ''' <summary>
    ''' A column model. It keeps its own mesh when a geometric model is initialised from it.
    ''' </summary>
    Public Class cColumn
        Inherits cGeometricModel
    End Class
End Namespace
