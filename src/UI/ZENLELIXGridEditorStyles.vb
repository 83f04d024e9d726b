Namespace UI
    ''' <summary>
    ''' Option for display of lists in GridViews
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ZENLELIXGridEditorStyles
        ''' <summary>
        ''' The Lists Tree Control is in Normal Mode
        ''' </summary>
        ''' <remarks></remarks>
        Normal

        ''' <summary>
        ''' No sorting is allowed, no nodes
        ''' </summary>
        PropertyGridSimple

        ''' <summary>
        ''' No sorting is allowed, nodes
        ''' </summary>
        PropertyGridHiararichal

        ''' <summary>
        ''' Derives from a datagridview - display only
        ''' </summary>
        TableDisplay

        ''' <summary>
        ''' Derives from a datagridview but is editable
        ''' </summary>
        TableEditable

        ''' <summary>
        ''' A table editable grid with number or rows fixed
        ''' </summary>
        TableEditableFixedRows

        ''' <summary>
        ''' Two columns, name and numerical value; only the value column is editable
        ''' </summary>
        Numerical

        ''' <summary>
        ''' Display only, nothing is editable
        ''' </summary>
        [ReadOnly]

        ''' <summary>
        ''' Rows cannot be added or removed
        ''' </summary>
        NoRows

        ''' <summary>
        ''' Neither columns nor rows can be added or removed
        ''' </summary>
        NoColumnsOrRows
    End Enum

End Namespace
