' Holds data for two kinds of solids: a pedestal built from two rectangular plates, and an
' extrusion path made of stations that each carry two offsets and two scale factors. The path list
' is used from slot 1, so slot 0 of Points stays unused. The arrays passed to its constructors are
' read from index 0 upward.
Option Explicit On

Namespace Gr3D

Public Structure sCylinricalPedestal

    Public R1 As Double
    Public W1 As Double
    Public H1 As Double
    Public WX2 As Double
    Public LY2 As Double
    Public T1 As Double
    Public T2 As Double
    Public Params As Common.sParameterInTextSet
    ''' <summary>
    ''' The first plate uses W1, H1 and T1; it is meshed through GetGlobalMesh and then raised by H1
    ''' / 2. The second plate uses WX2, LY2 and T2 and is added from its local mesh without any
    ''' move.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, Optional ByVal inReverseDirCos As Boolean = False) As sGMEntities
        GetLocalMesh = New sGMEntities(0)
        Dim tW2 As Double, tTh As Double, tW3 As Double
        tW2 = W1
        tTh = H1
        tW3 = T1
        Dim rPlt As New sPlateRectangle(tW2, tTh, tW3, New sPoint3D(0, 0, 0), New sPoint3D(100, 0, 0), 0)
        Dim mes As sGMEntities = rPlt.GetGlobalMesh(inMeshPref)
        mes.Move(0, 0, H1 / 2)
        GetLocalMesh.Add(mes)
        Dim rPlt2 As New sPlateRectangle(WX2, LY2, T2, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 0), 0)
        Dim mes2 As sGMEntities = rPlt2.GetLocalMesh(inMeshPref)
        GetLocalMesh.Add(mes2)
    End Function

End Structure


Public Structure sExtrudeParam
    Public Station As Double
    Public Offset2 As Double
    Public Offset3 As Double
    Public Offset1 As Double
    Public Scale2 As Double
    Public Scale3 As Double
    Public Colors() As Integer


    Public Params As Common.sParameterInTextSet
    ''' <summary>
    ''' Both scales start at 1, so only the offsets change the section at this station.
    ''' </summary>
    Public Sub New(ByVal inDist As Double, ByVal inD2 As Double, ByVal inD3 As Double)
        Station = inDist
        Offset2 = inD2
        Offset3 = inD3
        Scale2 = 1
        Scale3 = 1
    End Sub
    Public Sub New(ByVal inDist As Double, ByVal inD2 As Double, ByVal inD3 As Double, ByVal inS2 As Double, ByVal inS3 As Double)
        Station = inDist
        Offset2 = inD2
        Offset3 = inD3
        Scale2 = inS2
        Scale3 = inS3
    End Sub
End Structure

Public Structure sExtrudeParams
    Public NPoints As Integer
    Public Points() As sExtrudeParam
    Public IsNormalized As Boolean
    Public Params As Common.sParameterInTextSet

    Public Sub New(ByVal inNPts As Integer)
        NPoints = inNPts
        ReDim Points(NPoints)
    End Sub

    ''' <summary>
    ''' Copies input element i into Points(i + 1), so NPoints = 3 reads indexes 0 to 2 into slots 1
    ''' to 3. Each input array needs at least NPoints elements. The 1.0F literals widen to a Double
    ''' value of 1.
    ''' </summary>
    Public Sub New(ByVal inNPts As Integer, ByVal inDist() As Double, ByVal inD2() As Double, ByVal inD3() As Double)
        NPoints = inNPts
        ReDim Points(NPoints)
        For i As Integer = 0 To NPoints - 1
            Points(i + 1).Station = inDist(i)
            Points(i + 1).Offset2 = inD2(i)
            Points(i + 1).Offset3 = inD3(i)
            Points(i + 1).Scale2 = 1.0F
            Points(i + 1).Scale3 = 1.0F
        Next
    End Sub
    ''' <summary>
    ''' inForScale decides what inD2 and inD3 mean. True stores them as scales and leaves both
    ''' offsets at 0. False stores them as offsets and sets both scales to 1.
    ''' </summary>
    Public Sub New(ByVal inNPts As Integer, ByVal inDist() As Double, ByVal inD2() As Double, ByVal inD3() As Double, ByVal inForScale As Boolean)
        NPoints = inNPts
        ReDim Points(NPoints)
        For i As Integer = 0 To NPoints - 1
            Points(i + 1).Station = inDist(i)
            If inForScale = True Then
                Points(i + 1).Scale2 = inD2(i)
                Points(i + 1).Scale3 = inD3(i)

            Else
                Points(i + 1).Offset2 = inD2(i)
                Points(i + 1).Offset3 = inD3(i)
                Points(i + 1).Scale2 = 1
                Points(i + 1).Scale3 = 1
            End If
        Next
    End Sub
    Public Sub New(ByVal inNPts As Integer, ByVal inDist() As Double, ByVal inD2() As Double, ByVal inD3() As Double, ByVal inS2() As Double, ByVal inS3() As Double)
        NPoints = inNPts
        ReDim Points(NPoints)
        For i As Integer = 0 To NPoints - 1
            Points(i + 1).Station = inDist(i)
            Points(i + 1).Offset2 = inD2(i)
            Points(i + 1).Offset3 = inD3(i)
            Points(i + 1).Scale2 = inS2(i)
            Points(i + 1).Scale3 = inS3(i)
        Next
    End Sub


End Structure

End Namespace
