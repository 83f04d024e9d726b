Namespace Common
''' <summary>
''' A group of the detailing preferences (sDetPrefUnits and its parts).
''' </summary>
''' <remarks></remarks>
Public Interface iDetPrefStructure
    Sub ConvertToModelUnits()
    Sub UpdateFromDetPrefSets()
End Interface

''' <summary>
''' Individual unit conversions users might want, like cubic yards to cubic meters.
''' </summary>
Public Structure sDOUnitConvertors
    ' Settings when we export a file to xml text format
    Public Params As sParameterInTextSet
End Structure

''' <summary>
''' Dimensioning formats of the detailing preferences.
''' </summary>
Public Structure sDODimDispFormat
    ' Settings when we export a file to xml text format
    Public Params As sParameterInTextSet
End Structure

End Namespace
