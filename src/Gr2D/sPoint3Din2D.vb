' Holds a point with X, Y, Z and an extra W coordinate, which can be moved, rotated about Z,
' measured against another point and converted to and from a 2D point. It is saved in two ways: as
' XML attributes, which carry only X, Y and Z, and through the IFileIO stream, which carries all
' four values. W is set by neither constructor.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Public Structure sPoint3Din2D
  Implements IFileIO
  Public X As Double
  Public Y As Double
  Public Z As Double
  Public W As Double

  'Constructors
  Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
    X = inX
    Y = inY
    Z = inZ
  End Sub

  ''' <summary>
  ''' The array is read from index 1, and index 0 is ignored; any coordinate past the array's end
  ''' stays zero. For example, {0, 5, 6} gives X=5, Y=6 and Z=0.
  ''' </summary>
  Public Sub New(ByVal inVars() As Double)
    Dim nMax As Double = inVars.GetUpperBound(0)
    If nMax > 0 Then
      X = inVars(1)
    End If
    If nMax > 1 Then
      Y = inVars(2)
    End If
    If nMax > 2 Then
      Z = inVars(3)
    End If
  End Sub


  Public Function Clone() As sPoint3Din2D
    Clone = New sPoint3Din2D
    Clone.X = X
    Clone.Y = Y
    Clone.Z = Z
    Clone.W = W
  End Function

  ''' <summary>
  '''   Returns x, y values only as a 2D Point object
  ''' </summary>
  ''' <returns>sPoint2D</returns>
  ''' <remarks></remarks>
  Public Function ToPoint2D() As sPoint2D
    Dim sPt As New sPoint2D(X, Y)
    Return sPt
  End Function

  ''' <summary>
  '''   Updates the X and Y values form the input Point2D
  ''' </summary>
  ''' <param name="inPt">sPoint2D</param>
  ''' <remarks></remarks>
  Public Sub FromPoint2D(ByVal inPt As sPoint2D)
    X = inPt.X
    Y = inPt.Y
    Z = inPt.W
  End Sub

  Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
    X += inDx
    Y += inDy
    Z += inDz
  End Sub

  ''' <summary>
  ''' CX and CY are used as the cosine and sine of the angle. X'=x·CX+y·CY and Y'=-x·CY+y·CX turn
  ''' the point clockwise about the origin; with CX=0 and CY=1, (1,0) becomes (0,-1). Z is left
  ''' unchanged.
  ''' </summary>
  Public Sub RotateAboutZ(ByVal CX As Double, ByVal CY As Double)
    Dim dX As Double
    Dim dY As Double
    dX = X
    dY = Y
    X = dX * CX + dY * CY
    Y = -dX * CY + dY * CX
  End Sub

  Public Function CheckOnPoint(ByVal inPt As sPoint3Din2D) As Boolean
    ' Two points match when their 3D distance is within the app's point-merge tolerance; otherwise
    ' the function falls through and returns the default False.
    If DistanceFromPoint(inPt) <= xApp.App.Tol.PointMerge Then
      Return True
    End If
  End Function

  Public Function DistanceFromPoint(ByVal inPt As sPoint3Din2D) As Double
    Return Math.Sqrt(Math.Pow(X - inPt.X, 2) + Math.Pow(Y - inPt.Y, 2) + Math.Pow(Z - inPt.Z, 2))
  End Function

  ''' <summary>
  ''' This applies the same clockwise formula as the cosine/sine overload, taking the angle in
  ''' degrees and converting it to radians first.
  ''' </summary>
  Public Sub RotateAboutZ(Angle As Double)
    Dim CA As Double = Math.Cos(xApp.DegToRad(Angle))
    Dim CB As Double = Math.Sin(xApp.DegToRad(Angle))
    Dim dX As Double
    Dim dY As Double
    dX = X
    dY = Y
    X = dX * CA + dY * CB
    Y = -dX * CB + dY * CA
  End Sub
  ''' <summary>
  ''' The element is always tagged Point3D, and W is not written.
  ''' </summary>
  Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    inFile.WriteAttributeLine("Point3D", inTabs, "X", X.ToString(), "Y", Y.ToString(), "Z", Z.ToString)
  End Sub
  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
    inFile.WriteAttributeLine(inTag, inTabs, "X", X.ToString(), "Y", Y.ToString(), "Z", Z.ToString)
  End Function


#Region "IFileIO"
  Public Function Initialize() As Boolean Implements ZENLELIXCommon.IFileIO.Initialize
    Return True
  End Function
  Public ReadOnly Property CanSkip As Boolean Implements ZENLELIXCommon.IFileIO.CanSkip
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property ClassID As String Implements ZENLELIXCommon.IFileIO.ClassID
    Get
      Return Me.GetType.ToString
    End Get
  End Property
  ''' <summary>
  ''' Only ClassVersion 1 is accepted; anything else raises BadFormat. The fields are read in the
  ''' same order that WriteSelf writes them.
  ''' </summary>
  Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements ZENLELIXCommon.IFileIO.ReadSelf
    Dim Version As Integer

    If stream Is Nothing Then
      Throw New cException(cException.eType.AssertionFailure)
    End If

    With stream
      .Read("ClassVersion", Version)
      If (Version <= 0) OrElse (Version > 1) Then
        Throw New cException(cException.eType.BadFormat)
      End If

      If Version <= 1 Then
        Dim clientID As Integer = 0 ' not used
        Dim outOrigID As String = "" ' not used
        .Read("X", X)
        .Read("Y", Y)
        .Read("Z", Z)
        .Read("W", W)
      Else
        Throw New cException(cException.eType.BadFormat)
      End If
    End With
  End Sub

  Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements ZENLELIXCommon.IFileIO.WriteSelf
    If stream Is Nothing Then
      Throw New cException(cException.eType.AssertionFailure)
    End If

    With stream
      ' The version is written first so that ReadSelf can reject unknown layouts before it reads
      ' X, Y, Z and W.
      .Write("ClassVersion", 1)
      .Write("X", X)
      .Write("Y", Y)
      .Write("Z", Z)
      .Write("W", W)
    End With
  End Sub
#End Region


End Structure
End Namespace
