Imports ZENLELIX.ZENLELIXCommon
Namespace Common
Partial Public Structure sObjectDataInText
    ''' <summary>
    ''' Clears the name, class and version, and starts an empty parameter set.
    ''' </summary>
    Public Function Initialize() As Boolean Implements IFileIO.Initialize
        Name = ""
        ClassName = ""
        Version = 0
        Data = New sParameterInTextSet
        Data.Initialize()
        Return True
    End Function
End Structure
End Namespace
