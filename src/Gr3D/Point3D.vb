' Provides sPoint3D, a value-type 3D point with a W component, a colour, a tag and parameters,
' plus sPoints3D, a growable 1-based list of such points. Point operations change the point in
' place: translation, scaling, axis and arbitrary-line rotation, axis flips and 4×4 matrix
' transforms. Other methods measure distance, test coincidence against the application's
' point-merge tolerance, and widen bounding boxes. In sPoints3D, slot 0 of the array is left
' unused, Count is the array's upper bound, and adding points resizes the array with ReDim
' Preserve.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Namespace Gr3D
Public Structure sPoint3D
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public W As Double
    Public OnArc As Boolean
    Public Color As Integer
    Public Tag As String
    Public Params As sParameterInTextSet
    Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
        X = inX
        Y = inY
        Z = inZ
    End Sub
    Sub New(ByVal inPt As sPoint2D)
        X = inPt.X
        Y = inPt.Y
        ' Z is taken from the 2D point's W field.
        Z = inPt.W
    End Sub
    ''' <summary>
    ''' Reads a 1-based array and ignores slot 0; an array with upper bound 2 sets X and Y and
    ''' leaves Z at 0.
    ''' </summary>
    Sub New(ByVal inVars() As Double)
        Dim loUB As Double = inVars.GetUpperBound(0)
        If loUB > 0 Then X = inVars(1)
        If loUB > 1 Then Y = inVars(2)
        If loUB > 2 Then Z = inVars(3)
    End Sub
    Function ToVector3() As sVector3
        ' Coordinates are narrowed to Single, so precision beyond about seven significant digits
        ' is lost.
        Dim loVect As New sVector3(CSng(X), CSng(Y), CSng(Z))
        Return loVect
    End Function
    Function ToPoint2D() As sPoint2D
        Dim loPt As New sPoint2D(X, Y)
        Return loPt
    End Function
    Sub Normalize()
        ' Divides by the length; (3,0,4) becomes (0.6,0,0.8).
        Dim loLen As Double = Math.Sqrt(X * X + Y * Y + Z * Z)
        X /= loLen
        Y /= loLen
        Z /= loLen
    End Sub
    Sub FromPoint2D(ByVal inPt As sPoint2D)
        X = inPt.X
        Y = inPt.Y
        Z = inPt.W
    End Sub
    Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        X += inDx
        Y += inDy
        Z += inDz
    End Sub
    ''' <summary>
    ''' CX and CY are the cosine and sine. With CX 0 and CY 1, (1,0) maps to (0,-1), which is a
    ''' clockwise turn seen from +Z.
    ''' </summary>
    Sub RotateAboutZ(ByVal CX As Double, ByVal CY As Double)
        Dim loX As Double = X
        Dim loY As Double = Y
        X = loX * CX + loY * CY
        Y = -loX * CY + loY * CX
    End Sub
    Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double)
        Dim loRad As Double = xApp.DegToRad(inAngle)
        Rotate(inAxis, Math.Cos(loRad), Math.Sin(loRad))
    End Sub
    Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double)
        ' The old coordinates are kept so that each new value is computed from pre-rotation
        ' values. Undefined is treated as X. For X and Y the turn is right-handed, so (0,1,0) goes
        ' to (0,0,1) about X at 90°. For Z the sense matches RotateAboutZ, so (1,0,0) goes to
        ' (0,-1,0).
        Dim loPt As New sGMPoint(X, Y, Z)
        Select Case inAxis
            Case eAxisDirections.X, eAxisDirections.Undefined
                Y = loPt.Y * inCX - loPt.Z * inCY
                Z = loPt.Y * inCY + loPt.Z * inCX
            Case eAxisDirections.Y
                Z = loPt.Z * inCX - loPt.X * inCY
                X = loPt.Z * inCY + loPt.X * inCX
            Case eAxisDirections.Z
                X = loPt.X * inCX + loPt.Y * inCY
                Y = -loPt.X * inCY + loPt.Y * inCX
        End Select
    End Sub
    ''' <summary>
    ''' inAngle is in degrees, turning by the right hand about the line from Pt1 to Pt2.
    ''' </summary>
    Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D)
        ' Uses the Rodrigues rotation about a unit axis through inLine.Pt1. A point at (1,0,0)
        ' turned 90° about the line from the origin to (0,0,1) goes to (0,1,0).
        Dim loL As Double = inLine.Length(), loC As Double = Math.Cos(xApp.DegToRad(inAngle)), loS As Double = Math.Sin(xApp.DegToRad(inAngle))
        Dim kX As Double = inLine.Dx / loL, kY As Double = inLine.Dy / loL, kZ As Double = inLine.Dz / loL
        Dim vX As Double = X - inLine.Pt1.X, vY As Double = Y - inLine.Pt1.Y, vZ As Double = Z - inLine.Pt1.Z
        Dim loD As Double = (kX * vX + kY * vY + kZ * vZ) * (1 - loC)
        X = inLine.Pt1.X + vX * loC + (kY * vZ - kZ * vY) * loS + kX * loD
        Y = inLine.Pt1.Y + vY * loC + (kZ * vX - kX * vZ) * loS + kY * loD
        Z = inLine.Pt1.Z + vZ * loC + (kX * vY - kY * vX) * loS + kZ * loD
    End Sub
    Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        X *= inSx
        Y *= inSy
        Z *= inSz
    End Sub
    Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes)
        ' Each case negates two coordinates, which is a half-turn about the named axis: XAxis maps
        ' (1,2,3) to (1,-2,-3). Local axes are treated the same as global ones, and values not
        ' listed leave the point unchanged.
        Select Case inAxis
            Case eMirrorPlaneTypes.XAxis, eMirrorPlaneTypes.LocalX
                Y = -Y
                Z = -Z
            Case eMirrorPlaneTypes.YAxis, eMirrorPlaneTypes.LocalY
                X = -X
                Z = -Z
            Case eMirrorPlaneTypes.ZAxis, eMirrorPlaneTypes.LocalZ
                Y = -Y
                X = -X
        End Select
    End Sub
    Sub Transform(ByVal inMat As sMatrix)
        ' A default W of 0 is stored as 1, so the translation terms M41 to M43 always apply; the
        ' change to W persists in the point.
        If W = 0 Then W = 1
        Dim loX As Double = X * inMat.M11 + Y * inMat.M12 + Z * inMat.M13 + W * inMat.M41
        Dim loY As Double = X * inMat.M21 + Y * inMat.M22 + Z * inMat.M23 + W * inMat.M42
        Dim loZ As Double = X * inMat.M31 + Y * inMat.M32 + Z * inMat.M33 + W * inMat.M43
        X = loX
        Y = loY
        Z = loZ
    End Sub
    Sub MirrorAboutPlane(ByVal inPlane As sPlane)
    End Sub
    ''' <summary>
    ''' Only widens the box, so the caller must start it from extreme values; a MinX starting at 0
    ''' stays 0 for a point at x = 5.
    ''' </summary>
    Sub UpdateBounds(ByRef inBound As sBounds3D)
        inBound.MinX = Math.Min(inBound.MinX, X)
        inBound.MinY = Math.Min(inBound.MinY, Y)
        inBound.MinZ = Math.Min(inBound.MinZ, Z)
        inBound.MaxX = Math.Max(inBound.MaxX, X)
        inBound.MaxY = Math.Max(inBound.MaxY, Y)
        inBound.MaxZ = Math.Max(inBound.MaxZ, Z)
    End Sub
    Function CheckOnPoint(ByVal inPt As sPoint3D) As Boolean
        Dim loRet As Boolean
        ' The comparison is inclusive: a distance exactly equal to PointMerge counts as the same
        ' point.
        If DistanceFromPoint(inPt) <= xApp.App.Tol.PointMerge Then
            loRet = True
        End If
        Return loRet
    End Function
    Function DistanceFromPoint(ByVal inPt As sPoint3D) As Double
        ' Euclidean distance; (0,0,0) to (3,4,0) gives 5.
        Return Math.Sqrt((X - inPt.X) ^ 2 + (Y - inPt.Y) ^ 2 + (Z - inPt.Z) ^ 2)
    End Function
    ''' <summary>
    ''' The angle is in degrees and turns in the same sense as the cosine/sine overload, so 90° maps
    ''' (1,0) to (0,-1).
    ''' </summary>
    Sub RotateAboutZ(ByVal Angle As Double)
        Dim loCX As Double = Math.Cos(xApp.DegToRad(Angle))
        Dim loCY As Double = Math.Sin(xApp.DegToRad(Angle))
        Dim loX As Double = X
        Dim loY As Double = Y
        X = loX * loCX + loY * loCY
        Y = -loX * loCY + loY * loCX
    End Sub
    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        With inFile
            ' Writes a single "Point3D" element line with X, Y and Z as attributes.
            .WriteAttributeLine("Point3D", inTabs, "X", X.ToString, "Y", Y.ToString, "Z", Z.ToString)
        End With
    End Sub
    Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        Dim loRet As Boolean
        With inFile
            ' Same output as above, but under the caller's tag name.
            .WriteAttributeLine(inTag, inTabs, "X", X.ToString, "Y", Y.ToString, "Z", Z.ToString)
        End With
        Return loRet
    End Function
End Structure
Public Structure sPoints3D
    Public Points() As sPoint3D
    Public XMLTag As String
    Public Params As sParameterInTextSet
    Sub New(ByVal inCount As Integer)
        ' Allocates inCount + 1 slots so that indices 1 to inCount are usable; New sPoints3D(0)
        ' holds one unused slot and has Count 0.
        ReDim Points(inCount)
    End Sub
    Function Duplicate() As sPoints3D
        Dim loRet As New sPoints3D(Count())
        ' Copies elements 1 to Count into a fresh array, so the copy does not share the original's
        ' array.
        For loCtr As Integer = 1 To Count()
            loRet.Points(loCtr) = Points(loCtr)
        Next
        Return loRet
    End Function
    Function Count() As Integer
        If Points IsNot Nothing Then
            ' The upper bound equals the number of usable 1-based slots; Nothing gives 0.
            Return Points.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sPoint3D
        Get
            Dim loRet As sPoint3D
            ' Out-of-range reads, including 0 and negative indices, return a default all-zero
            ' point.
            If Index > 0 And Index <= Count() Then
                Return Points(Index)
            Else
                Return loRet
            End If
        End Get
        Set(ByVal value As sPoint3D)
            If Index > 0 And Index <= Count() Then
                Points(Index) = value
            ElseIf Index > Count() OrElse (Index = 0 And Points Is Nothing) Then
                ReDim Preserve Points(Index)
                Points(Index) = value
            End If
        End Set
    End Property
    Sub Add(ByVal inLins As sPoints3D)
        Dim loCount, loCtr As Integer
        Dim loNew As Integer = inLins.Count()
        loCount = Count()
        ' Appends the other list's points 1 to Count after the current last point; when Points is
        ' Nothing, Count returns 0 and the array is created here.
        ReDim Preserve Points(loCount + loNew)
        For loCtr = 1 To loNew
            Points(loCount + loCtr) = inLins(loCtr)
        Next
    End Sub
    Sub Add(ByVal inLin As sPoint3D)
        Dim loCount As Integer = Count()
        ' Every single-point add resizes and copies the whole array.
        ReDim Preserve Points(loCount + 1)
        Points(loCount + 1) = inLin
    End Sub
End Structure
End Namespace
