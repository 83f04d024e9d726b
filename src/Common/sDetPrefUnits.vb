Imports ZENLELIX.ZENLELIXCommon

Namespace Common

''' <summary>
''' Groups the unit and format settings for detailing and reports. Assigning this structure copies
''' ModelItemUnits and DetItemUnits by value, so changes to one copy do not reach the other.
''' </summary>
Public Structure sDetPrefUnits
    Implements iDetPrefStructure

    ' These settings give the user control over the overall units being used in this model and control the
    ' display and input of all common data. Each units of measurement can be adjusted independently or
    ' all sets can be changed with a default set, which the user can then override. All coversions are 
    ' exact but there us a precision limit on each, so repeated conversions can degenerate the data,
    ' but they are set to remove errors within about 0.000001% on each conversion to defaults.

    'Child structures are individually handled so they are displayed displayed separately and
    'any GUI groupings and layout can be different than the structure for convenieneces. 
    'However, the groups need to be logical, and within the groups and properties need to be
    'listed in ABC order in the class. Note not adding the prefix to the variable in the
    'class and structure. THis alos simplifies the naming scheme in sub structures
    Public ModelItemUnits As sDOItemUnits         'Combined into one group since all relate to items in the model
    ''' <summary>
    ''' Same type as ModelItemUnits but a separate value, so model and detail units can differ.
    ''' </summary>
    Public DetItemUnits As sDOItemUnits           'These are details page specific item units
    Public UnitConvertors As sDOUnitConvertors    'Individual conversions users might want like Cubic Yards to Cubic meters
    Public DimFormats As sDODimDispFormat         'Dimensioning formats
    Public Params As sParameterInTextSet          'Settings when we export a file to xml text format

    ''' <summary>
    ''' Leaves every field at its default value.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)
    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
    End Sub

    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
    End Sub

End Structure

End Namespace
