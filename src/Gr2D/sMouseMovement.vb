Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Defines structure for a mouse movement event
''' </summary>
''' <remarks>
''' 1/12/12: Added raw input values for X and Y in mouse event for snaps
''' </remarks>
Public Structure sMouseMovement

    ''' <summary>
    ''' Tracks one mouse drag. X and Y may be snapped, while XRaw and YRaw hold the cursor position
    ''' as moved.
    ''' </summary>
    Public Button As Windows.Forms.MouseButtons
    Public DownX As Double
    Public DownY As Double
    Public OldX As Double 'X value at last event step
    Public OldY As Double 'Y value at last event step
    Public X As Double 'Latest x value after this event step
    Public Y As Double 'Latest y value after this event step
    Public XRaw As Double 'Actual (unaltered) x value - not snapped.
    Public YRaw As Double 'Actual (unaltered) Y value - not snapped.
    Public UpX As Double
    Public UpY As Double
    Public SnapIsOn As Boolean
    Public Viewer As cGraphicViewerGDI
    Public Key As Windows.Forms.Keys
    Public Tag As Double
    Public Params As sParameterInTextSet

    ''' <summary>
    ''' Viewer is not set here. It must be assigned before SnapX or SnapY, and before the snapping
    ''' deltas when SnapIsOn.
    ''' </summary>
    Sub New(ByVal inDnX As Double, ByVal inDnY As Double, ByVal inButton As Windows.Forms.MouseButtons)

        Me.DownX = inDnX
        Me.DownY = inDnY
        Me.Button = inButton

    End Sub

    ''' <summary>
    ''' Uses the possibly snapped X, so the step follows the snapped cursor.
    ''' </summary>
    Function DeltaX() As Double
        Return Me.X - Me.OldX
    End Function

    Function DeltaY() As Double
        Return Me.Y - Me.OldY
    End Function

    ''' <summary>
    ''' Moves inX by the raw cursor step and then snaps the result, so the object lands on the grid
    ''' instead of shifting by the grid step. Example: inX 3 and a raw step of 4.3, with a grid that
    ''' snaps 7.3 to 7, return 4.
    ''' </summary>
    Function DeltaX(ByVal inX As Double) As Double
        Dim delX As Double = (Me.XRaw - Me.OldX)
        Dim aNewX As Double = inX + delX
        If Me.SnapIsOn Then aNewX = Me.Viewer.SnapXToGrid(aNewX)
        Return aNewX - inX
    End Function

    Function DeltaY(ByVal inY As Double) As Double
        Dim delY As Double = (Me.YRaw - Me.OldY)
        Dim aNewY As Double = inY + delY
        If Me.SnapIsOn Then aNewY = Me.Viewer.SnapYToGrid(aNewY)
        Return aNewY - inY
    End Function

    Function SnapX(ByVal inX As Double) As Double
        Return Me.Viewer.SnapXToGrid(inX)
    End Function

    Function SnapY(ByVal inY As Double) As Double
        Return Me.Viewer.SnapYToGrid(inY)
    End Function

End Structure
End Namespace
