Namespace DX
    ''' <summary>
    ''' The explicit values 0 and 1 fix the integer each member is stored as.
    ''' </summary>
    Public Enum MouseToolTypes
        Pointer = 0
        Camera = 1
    End Enum
End Namespace
