' Replaces all of the application's object models with one new model, built with default units or
' with the database units the caller passes. Each overload initializes the model and its display
' unit set and marks it alive. It then clears the list, adds the model and makes the returned
' index current.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon

Namespace Common
Class cProgramControlTools
    Inherits cProgramControl
    Public Overrides Sub SetNewObjectModel()

        Dim tOM As New cObjectModel(False)
        tOM.Initialize()
        tOM.Alive = True
        tOM.CurrentDisplayUnitSet.InitializeDisplayUnitSet()
        ' The list is cleared before the add, so the new model is always the only one and its
        ' index is the current one.
        xApplication.ObjectModels.Clear()
        xApplication.CurrentObjectModelIndex = xApplication.ObjectModels.Add(tOM)

    End Sub
    Public Overrides Sub SetNewObjectModel(ByVal desiredDatabaseUnits As cUnits)

        Dim tOM As New cObjectModel(False, desiredDatabaseUnits)
        tOM.Initialize()
        tOM.Alive = True
        tOM.CurrentDisplayUnitSet.InitializeDisplayUnitSet()
        xApplication.ObjectModels.Clear()
        xApplication.CurrentObjectModelIndex = xApplication.ObjectModels.Add(tOM)

    End Sub

End Class
End Namespace
