' Defines value types for straight-line geometry. sLine3D holds two end points and offers
' measuring, interpolation, transformation and XML output; sLines3D is a growable list of those
' lines; sArrow builds a cylinder-and-cone mesh between two points. The interpolation helpers all
' start from Pt1 and add a fraction of the Pt1-to-Pt2 delta, so fraction 0 is Pt1 and fraction 1
' is Pt2. Arrays here are used from index 1, with the upper bound acting as the count. Arrow
' meshes are built along local Z from the origin and only then rotated and moved into place.
Option Explicit On

Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D

Public Structure sLine3D

    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Params As sParameterInTextSet

    Public Sub New(ByVal inP1 As sPoint3D, ByVal inP2 As sPoint3D)
        Pt1 = inP1
        Pt2 = inP2
    End Sub

    ''' <summary>
    ''' Reads coordinates from slots 1 to 6 in the order X1, Y1, Z1, X2, Y2, Z2. Slot 0 is ignored
    ''' and any coordinate without a slot stays 0, so an array with upper bound 3 sets Pt1 only.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Dim max As Double = inVars.GetUpperBound(0)
        If max > 0 Then Pt1.X = inVars(1)
        If max > 1 Then Pt1.Y = inVars(2)
        If max > 2 Then Pt1.Z = inVars(3)
        If max > 3 Then Pt2.X = inVars(4)
        If max > 4 Then Pt2.Y = inVars(5)
        If max > 5 Then Pt2.Z = inVars(6)
    End Sub

    Public Function Length() As Double
        Length = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2 + (Pt2.Z - Pt1.Z) ^ 2)
    End Function

    Public Function ToLine2D() As cLine2D
        Dim out As New cLine2D(Pt1.ToPoint2D, Pt2.ToPoint2D)
        ' The 2D line keeps the mean of the two end Z values, so Z1 = 2 and Z2 = 6 give LevelZ 4.
        out.LevelZ = (Pt1.Z + Pt2.Z) / 2
        Return out
    End Function

    Public Function Dx() As Double
        Dx = Pt2.X - Pt1.X
    End Function

    Public Function Dy() As Double
        Dy = Pt2.Y - Pt1.Y
    End Function

    Public Function Dz() As Double
        Dz = Pt2.Z - Pt1.Z
    End Function

    Public Function GetMidPoint() As sPoint3D
        GetMidPoint = New sPoint3D((Pt1.X + Pt2.X) / 2, (Pt1.Y + Pt2.Y) / 2, (Pt1.Z + Pt2.Z) / 2)
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Pt1.Move(inDx, inDy, inDz)
        Pt2.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Transform(ByVal inMat As sMatrix)
        Pt1.Transform(inMat)
        Pt2.Transform(inMat)
    End Sub

    ''' <summary>
    ''' Returns inNSeg consecutive pieces in slots 1 to inNSeg, and slot 0 stays default. Each piece
    ''' starts where the previous one ends, so there are no gaps. With inNSeg = 4 the pieces end at
    ''' fractions 0.25, 0.5, 0.75 and 1, and the last end equals Pt2.
    ''' </summary>
    Public Function Divide(ByVal inNSeg As Integer) As sLine3D()
        Dim out(inNSeg) As sLine3D
        out(1).Pt1 = Pt1
        For i As Integer = 1 To inNSeg
            If (i > 1) Then
                out(i).Pt1 = out(i - 1).Pt2
            End If
            out(i).Pt2 = GetPointAtXFraction(i / inNSeg)
        Next
        Return out
    End Function

    ''' <summary>
    ''' The argument is a fraction of the whole Pt1-to-Pt2 vector applied to all three axes, not to
    ''' X alone. A value of 0.5 gives the midpoint, and values outside 0 to 1 extrapolate past the
    ''' ends.
    ''' </summary>
    Public Function GetPointAtXFraction(ByVal inDX As Double) As sPoint3D
        GetPointAtXFraction = New sPoint3D(Pt1.X + (Pt2.X - Pt1.X) * inDX, Pt1.Y + (Pt2.Y - Pt1.Y) * inDX, Pt1.Z + (Pt2.Z - Pt1.Z) * inDX)

    End Function

    ''' <summary>
    ''' Solves the fraction from Z and applies it to X and Y. For example, Pt1.Z = 0, Pt2.Z = 10 and
    ''' inZ = 4 give 0.4 of the way along. The end Z values must differ.
    ''' </summary>
    Public Function GetPointAtZ(ByVal inZ As Double) As sPoint3D
        Dim df As Double = (inZ - Pt1.Z) / Dz()
        GetPointAtZ = New sPoint3D(Pt1.X + Dx() * df, Pt1.Y + Dy() * df, inZ)
    End Function

    ''' <summary>
    ''' Same approach keyed on X, so the end points must have different X values.
    ''' </summary>
    Public Function GetPointAtX(ByVal inX As Double) As sPoint3D
        Dim df As Double = (inX - Pt1.X) / Dx()
        GetPointAtX = New sPoint3D(inX, Pt1.Y + Dy() * df, Pt1.Z + Dz() * df)
    End Function
    Public Function IsVertical() As Boolean
        ' The tolerance is one thousandth of the line's length, so a 1000-long line counts as
        ' vertical when both plan deltas are within 1. Otherwise the result stays at the default
        ' False.
        Dim tol As Double = Length() / 1000
        If Math.Abs(Dx) <= tol And Math.Abs(Dy) <= tol Then
            IsVertical = True
        Else
        End If
    End Function

    Public Function IsHorizontal() As Boolean
        ' Uses the same length-relative tolerance as IsVertical, applied to the Z delta only.
        Dim tol As Double = Length() / 1000
        If Math.Abs(Dz) <= tol Then
            IsHorizontal = True
        Else
        End If
    End Function
    ''' <summary>
    ''' A point lies on the segment when its distances to the two ends add up to the segment length,
    ''' and inTol allows some slack. The matching point is placed at d1 / length, clamped to 0 to 1.
    ''' For example, length 10 with d1 = 3 and d2 = 7 gives fraction 0.3. When the result is False,
    ''' outPtOnLine is left unchanged.
    ''' </summary>
    Public Function IsPointOnLineApprox(ByVal inPt As sPoint3D, ByVal inTol As Double, ByRef outPtOnLine As sPoint3D) As Boolean
        Dim lL As Double = Length()
        Dim d1 As Double = inPt.DistanceFromPoint(Pt1)
        Dim d2 As Double = inPt.DistanceFromPoint(Pt2)
        If Math.Abs(d1 + d2 - lL) < inTol Then
            Dim df As Double = d1 / lL
            If df < 0 Then df = 0
            If df > 1 Then df = 1
            outPtOnLine = GetPointAtXFraction(df)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Expects this line to be modelled along local Z from the origin. It is rotated so Z follows
    ''' the reference direction, then moved to the reference start. Rotating first keeps the
    ''' translation from being turned as well.
    ''' </summary>
    Public Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D)
        Dim dirCos As sVector3 = sVector3.Subtract(inRefLine.Pt2.ToVector3, inRefLine.Pt1.ToVector3)
        dirCos.Normalize()
        Me.Transform(sMatrix.GetMatrixForGlobalZToVector(dirCos))
        Me.Move(inRefLine.Pt1.X, inRefLine.Pt1.Y, inRefLine.Pt1.Z)
    End Sub

    Public Function DirVector() As sVector3
        DirVector = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        DirVector.Normalize()
    End Function

    ''' <summary>
    ''' Writes one element named inTag whose attributes X1 to Z2 hold the end coordinates, formatted
    ''' by xApp.DblToStr.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, New String() {"X1", xApp.DblToStr(Pt1.X), "Y1", xApp.DblToStr(Pt1.Y), "Z1", xApp.DblToStr(Pt1.Z), _
                                                               "X2", xApp.DblToStr(Pt2.X), "Y2", xApp.DblToStr(Pt2.Y), "Z2", xApp.DblToStr(Pt2.Z)})
    End Function
End Structure

Public Structure sLines3D
    Public Lines() As sLine3D
    Public XMLTag As String

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inCount As Integer)
        ReDim Lines(inCount)
    End Sub

    ''' <summary>
    ''' Copies only the Lines entries, by value, into a new list with the same count. XMLTag and
    ''' Params keep their defaults.
    ''' </summary>
    Public Function Duplicate() As sLines3D
        Duplicate = New sLines3D(Count)
        For i As Integer = 1 To Count
            Duplicate.Lines(i) = Lines(i)
        Next
    End Function

    ''' <summary>
    ''' Count is the upper bound because slot 0 is not counted, so New(3) gives Count 3 with items 1
    ''' to 3.
    ''' </summary>
    Public Function Count() As Integer
        If Lines Is Nothing Then
            Count = 0
        Else
            Count = Lines.GetUpperBound(0)
        End If
    End Function

    ''' <summary>
    ''' Reading outside 1 to Count returns a default sLine3D. Writing past Count grows the array so
    ''' that Index becomes the new upper bound, and existing lines are kept. Index 0 is stored in
    ''' the uncounted slot 0, and negative indexes are ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sLine3D
        Get
            If Index > 0 And Index <= Count() Then
                Item = Lines(Index)
            Else
            End If
        End Get
        Set(ByVal Value As sLine3D)
            If Index > 0 And Index <= Count() Then
                Lines(Index) = Value
            Else
                If Index >= 0 Then
                    ReDim Preserve Lines(Math.Max(Index, Count()))
                    Lines(Index) = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Appends the other list's items after the current last one, so 3 lines plus 2 gives new items
    ''' 4 and 5. It also works while Lines is Nothing, because Count then returns 0.
    ''' </summary>
    Public Sub Add(ByVal inLins As sLines3D)
        Dim n As Integer = inLins.Count
        Dim o As Integer = Count()
        ReDim Preserve Lines(o + n)
        For i As Integer = 1 To n
            Lines(o + i) = inLins.Item(i)
        Next
    End Sub

    Public Sub Add(ByVal inLin As sLine3D)
        Dim n As Integer = Count()
        ReDim Preserve Lines(n + 1)
        Lines(n + 1) = inLin
    End Sub

End Structure

''' <summary>
''' Dia1 sizes the shaft, Dia2 and LHead size the head, and Offset1 and Offset2 are the gaps left at
''' Pt1 and at Pt2.
''' </summary>
Public Structure sArrow
    Public Dia1 As Double
    Public Dia2 As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public LHead As Double
    Public Offset1 As Double
    Public Offset2 As Double

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inDia1 As Double, ByVal inDia2 As Double, ByVal inLHead As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inOffset1 As Double, ByVal inOffset2 As Double)
        Dia1 = inDia1
        Dia2 = inDia2
        LHead = inLHead
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
        Offset2 = inOffset2
    End Sub

    Public Function DirVector() As sVector3
        DirVector = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        DirVector.Normalize()
    End Function

    Public Function Length() As Double
        Length = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function

    ''' <summary>
    ''' Shifting by Offset1 before rotating keeps the gap along the arrow axis. Moving to Pt1 last
    ''' keeps that translation out of the rotation.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities

        Dim lMesh As sGMEntities = GetLocalMesh(inMeshPref)
        lMesh.Move(0, 0, Offset1)
        Dim tMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        lMesh.Transform(tMat)
        lMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetGlobalMesh = lMesh
    End Function
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        GetLocalMesh = New sGMEntities(0)
        ' The shaft length is what remains after the head and both gaps. For example, length 100
        ' with LHead 10, Offset1 5 and Offset2 5 gives a shaft of 80 and a head from 80 to 90,
        ' before the Offset1 shift. If the gaps and head exceed the length, the shaft height
        ' becomes negative.
        Dim hCl As Double = Me.Length() - (LHead + Offset1 + Offset2)
        Dim cyl As New sCylinder(Dia1 / 2, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, hCl))
        ' The head cone gets radii Dia2 / 2 and Dia2 / 100 and starts exactly where the shaft
        ' ends, running from hCl to hCl + LHead.
        Dim cone As New sCone(Dia2 / 2, Dia2 / 100, New sPoint3D(0, 0, hCl), New sPoint3D(0, 0, hCl + LHead))
        GetLocalMesh.Add(cyl.GetGlobalMesh(inMeshPref))
        GetLocalMesh.Add(cone.GetGlobalMesh(inMeshPref))
    End Function

End Structure

End Namespace
