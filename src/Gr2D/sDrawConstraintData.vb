' Holds one drawing constraint: its type, an angle, a length, offsets Dx and Dy, and points X1,Y1
' and X2,Y2. The constructor sets the type, angle, length and offsets, marks the constraint active
' with AutoOff off, and leaves the points at zero.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Public Structure sDrawConstraintData
    Public DrawType As GrDrawContraintTypes
    Public Angle As Double
    Public Length As Double
    Public Dx As Double
    Public Dy As Double
    Public X1 As Double
    Public Y1 As Double
    Public X2 As Double
    Public Y2 As Double
    Public IsActive As Boolean
    Public AutoOff As Boolean
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inType As GrDrawContraintTypes, _
                   ByVal inAng As Double, ByVal inLength As Double, _
                ByVal inDx As Double, ByVal inDy As Double)
        DrawType = inType
        Angle = inAng
        Length = inLength
        Dx = inDx
        Dy = inDy
        IsActive = True
        AutoOff = False
    End Sub
End Structure

End Namespace
