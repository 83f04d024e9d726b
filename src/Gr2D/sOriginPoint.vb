' Holds an origin as a position, a rotation, a normal and a scale, each an sPoint3Din2D, plus a
' flag for using the normal. Saving and loading go through IFileIO. Each sub-point reads and
' writes its own fields on the same stream in a fixed order: Point, Rot, Normal, Scale, then
' UseNormal and Params.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Holds properties for a typical origin point
''' </summary>
''' <remarks>
'''  In some fields this is called a "ContextPoint"
''' </remarks>
Public Structure sOriginPoint
    Implements IFileIO
    Public Point As sPoint3Din2D
    Public Rot As sPoint3Din2D
    Public Normal As sPoint3Din2D
    Public Scale As sPoint3Din2D
    ''' <summary>
    ''' Saved and restored with the other fields but not read by any code in this structure.
    ''' </summary>
    Public UseNormal As Boolean
    Public Params As sParameterInTextSet

    ''' <summary>
    ''' The argument only selects this overload. The scale is set to 1,1 so the default origin
    ''' leaves sizes unchanged, and Normal and UseNormal keep their defaults.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)

        Point.X = 0
        Point.Y = 0
        Rot.X = 0
        Rot.Y = 0
        Scale.X = 1.0
        Scale.Y = 1.0

    End Sub

    ''' <summary>
    ''' Only X and Y of Point and Rot are assigned, and the scale is set to 1,1.
    ''' </summary>
    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double, ByVal inRX As Double, ByVal inRY As Double, ByVal inRZ As Double)

        Point.X = inX
        Point.Y = inY
        Rot.X = inRX
        Rot.Y = inRY
        Scale.X = 1.0
        Scale.Y = 1.0

    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

    End Sub


#Region "  Save / Restore  "

    Public Function Initialize() As Boolean Implements ZENLELIXCommon.IFileIO.Initialize
        Return True
    End Function

    Public ReadOnly Property CanSkip() As Boolean Implements ZENLELIXCommon.IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ClassID() As String Implements ZENLELIXCommon.IFileIO.ClassID
        Get
            Return Me.GetType.ToString
        End Get
    End Property

    ''' <summary>
    ''' There is no Try here, so a Nothing stream, a version other than 1 or an error from a
    ''' sub-point read goes straight to the caller.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements ZENLELIXCommon.IFileIO.ReadSelf

        Dim version As Integer
        If stream Is Nothing Then Throw New ZENLELIXCommon.cException(cException.eType.NothingError)
        With stream
            .Read("ClassVersion", version)
            If Not (version > 0 AndAlso version <= 1) Then Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ReadError)
            If version <= 1 Then
                Dim val As Integer
                Dim sval As String = ""
                ' Each sub-point reads its own fields and moves the stream forward, so this order
                ' must match WriteSelf exactly.
                Point.ReadSelf(stream)
                Rot.ReadSelf(stream)
                Normal.ReadSelf(stream)
                Scale.ReadSelf(stream)
                .Read("UseNormal", Me.UseNormal)
                .Read("Params", sval)
                Params.UpdateTextString(sval)
            Else
                Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ReadError)
            End If
        End With

    End Sub

    Friend Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite) Implements ZENLELIXCommon.IFileIO.WriteSelf

        If stream Is Nothing Then Throw New ZENLELIXCommon.cException(cException.eType.NothingError)
        With stream
            ' The version comes first, so ReadSelf can reject data it does not know before reading
            ' any point.
            .Write("ClassVersion", 1)
            Point.WriteSelf(stream)
            Rot.WriteSelf(stream)
            Normal.WriteSelf(stream)
            Scale.WriteSelf(stream)
            .Write("UseNormal", Me.UseNormal)
            .Write("Params", Me.Params.ToString)
        End With

    End Sub

#End Region

End Structure
End Namespace
