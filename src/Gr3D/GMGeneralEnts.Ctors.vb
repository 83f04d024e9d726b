Namespace Gr3D
Partial Public Structure sGeomModel
    ''' <summary>
    ''' An empty, living model named inIDName, with empty entity, sub-model and grid system sets.
    ''' </summary>
    Public Sub New(ByVal inIDName As String)
        IDName = inIDName
        Entities = New sGMEntities(0)
        SubModels = New sGeomModels(0)
        GridSystems = New sGridSystems3D(0)
        IsAlive = True
    End Sub
End Structure
End Namespace
