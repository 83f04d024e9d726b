Imports ZENLELIX.ZENLELIXCommon

Namespace Common

' These set different unit types to different base unit types (from list on enumeration).
' Depending on the base type, different sets of units will be used, for example, near zoom in may
' change from Inches to mils when the user checks the details setting as a future update for ease of viewing.
Public Structure sDOItemUnits
    Implements iDetPrefStructure

    ' Basic entity unit types, change counts and set info
    Public Length As eBasicUnitTypes        ' Beam length, general 2D legths and node locations, plates and other spatial units
    ''' <summary>
    ''' Each field holds an eBasicUnitTypes value. A new or default instance holds the enumeration's
    ''' zero value in every field until it is assigned.
    ''' </summary>
    Public XSSize As eBasicUnitTypes        ' Element cross section type dimensions
    Public RebarDia As eBasicUnitTypes      ' Rebar diameter
    Public BarSpacing As eBasicUnitTypes    ' Space between beam bar layers
    Public AreaSteel As eBasicUnitTypes     ' Area of reinforcing steel - Ast = P% of area
    Public StressF As eBasicUnitTypes       ' Stess Units (F/A)- PSI or KSI
    Public StressL As eBasicUnitTypes       ' Stess Units (FL/A)- PSI-INCH or KSI-INCH
    Public MomentF As eBasicUnitTypes       ' Moment Units (FL)- IN-KIP or K-FT
    Public MomentL As eBasicUnitTypes       ' Moment Units (L/L) - IN/IN
    Public BarLength As eBasicUnitTypes     ' Length of the rebar, and cable type elements
    Public Area As eBasicUnitTypes          ' area in Volume units (L2)
    Public Volume As eBasicUnitTypes        ' Volume unit type (L3)
    Public Weight As eBasicUnitTypes        ' Weight or mass unit type (F, M)
    Public BarDim As eBasicUnitTypes        ' Reinforcing bar size - Usually percent of area or U.S. or metric
    Public AstPerL As eBasicUnitTypes       ' Steel per length Ast/L (L2/L)
    Public Force As eBasicUnitTypes         ' General force units (unit mass acceleration)
    ' BOQ Unit type setting (different name so renumber only works on group)
    Public BOQLength As eBasicUnitTypes     ' material Length (L)
    ''' <summary>
    ''' The BOQ fields are a separate set from Length, Area, Volume and Weight above, so report
    ''' units can be set independently of model units.
    ''' </summary>
    Public BOQArea As eBasicUnitTypes       ' Material Area (L)
    Public BOQVol As eBasicUnitTypes        ' Material Volume (L3)
    Public BOQWeight As eBasicUnitTypes     ' Material Weight/Mass (M or F)
    Public BOQWPerL As eBasicUnitTypes      ' Material Weight or Mass per length (F/L or M/L)
    Public BOQWPerA As eBasicUnitTypes      ' Material Weight or Mass per Area (F/A or M/A)
    Public BOQWPerV As eBasicUnitTypes      ' Material Weight or Mass per Volume (F/L3 or M/L3)
    ' Setting grouped within Rebar/BOQ group
    Public Stress As eBasicUnitTypes        ' Stress Units (used for Ast units and stress - F/L2 or M/L/T2 or F/M)
    Public Moment As eBasicUnitTypes        ' Moment Units (FL usually, May need textline range set)

    'Below this is XML Export or Detail Setting Bindings

    ' Exported output setting for output in XML text files
    Public Params As sParameterInTextSet

    Public Function UpdateFromPrefs() As FunctionResponse
    End Function

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
    End Sub

    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
    End Sub

End Structure

End Namespace
