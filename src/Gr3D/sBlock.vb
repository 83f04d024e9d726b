Option Explicit On

Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D

''' <summary>
''' A box of sides Lx, Ly, Lz centred on the origin.
''' </summary>
Public Structure sBlock
    ''' <summary>
    ''' Lx, Ly and Lz are full edge lengths, since the corners sit at plus or minus half of each. A
    ''' zero length flattens the box so that corners coincide. A negative length swaps corners
    ''' across the origin, which reverses each face's winding relative to its fixed normal.
    ''' </summary>
    Public Lx As Double
    Public Ly As Double
    Public Lz As Double

    ''' <summary>
    ''' The constructor does not assign Params, so a box made through it keeps the structure's
    ''' default Params. Neither GetTriangles nor GetQuads reads it.
    ''' </summary>
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Sets only the three lengths. No corners are stored, so each call to GetTriangles or GetQuads
    ''' recomputes them from the current Lx, Ly and Lz.
    ''' </summary>
    Public Sub New(ByVal inLx As Double, ByVal inLy As Double, ByVal inLz As Double)
        Lx = inLx
        Ly = inLy
        Lz = inLz
    End Sub

    ''' <summary>
    ''' Twelve triangles, two per face. The faces are in the same order in both branches, but the
    ''' vertex order is reversed, which flips the winding.
    ''' </summary>
    Public Function GetTriangles(ByVal inCW As Boolean) As sGMEntities
        ' The result starts as a new collection and takes the twelve triangles through Add in face
        ' order +z, +x, -z, -x, +y, -y, two per face.
        GetTriangles = New sGMEntities(0)
        Dim P1 As sPoint3D
        Dim P2 As sPoint3D
        Dim P3 As sPoint3D
        Dim P4 As sPoint3D
        Dim P5 As sPoint3D
        Dim P6 As sPoint3D
        Dim P7 As sPoint3D
        Dim P8 As sPoint3D
        Dim N1 As sPoint3D
        Dim N2 As sPoint3D
        Dim N3 As sPoint3D
        Dim N4 As sPoint3D
        Dim N5 As sPoint3D
        Dim N6 As sPoint3D
        ' P1 to P4 lie on the face y = -Ly/2 and P5 to P8 on y = +Ly/2. P(n+4) sits straight
        ' behind P(n). For example, Lx 2 puts the corners at x = ±1.
        P1 = New sPoint3D(-Lx / 2, -Ly / 2, -Lz / 2)
        P2 = New sPoint3D(Lx / 2, -Ly / 2, -Lz / 2)
        P3 = New sPoint3D(Lx / 2, -Ly / 2, Lz / 2)
        P4 = New sPoint3D(-Lx / 2, -Ly / 2, Lz / 2)
        P5 = New sPoint3D(-Lx / 2, Ly / 2, -Lz / 2)
        P6 = New sPoint3D(Lx / 2, Ly / 2, -Lz / 2)
        P7 = New sPoint3D(Lx / 2, Ly / 2, Lz / 2)
        P8 = New sPoint3D(-Lx / 2, Ly / 2, Lz / 2)

        ' These are outward unit normals, one per face: N1 +z, N2 +x, N3 -z, N4 -x, N5 +y, N6 -y.
        ' Each triangle repeats its face's normal at all three corners. A corner shared by three
        ' faces therefore gets three different normals, one per face, rather than an averaged one.
        N1 = New sPoint3D(0, 0, 1)
        N2 = New sPoint3D(1, 0, 0)
        N3 = New sPoint3D(0, 0, -1)
        N4 = New sPoint3D(-1, 0, 0)
        N5 = New sPoint3D(0, 1, 0)
        N6 = New sPoint3D(0, -1, 0)

        ' With positive lengths the else branch winds counter-clockwise seen from outside. For its
        ' first triangle P4, P3, P7, the cross product (P3-P4)×(P7-P4) = (Lx,0,0)×(Lx,Ly,0) =
        ' (0,0,Lx·Ly), which points along N1. The True branch lists the same corners backwards, so
        ' it runs clockwise seen from outside while keeping the same normals.
        If inCW = True Then
            ' The top face z = +Lz/2 (P3, P4, P7, P8) is split along its P4 to P7 diagonal. The
            ' other faces follow the same pattern.
            Dim tri1 As New sGMTriangle(P7, P3, P4, N1, N1, N1)
            GetTriangles.Add(tri1)
            Dim tri2 As New sGMTriangle(P8, P7, P4, N1, N1, N1)
            GetTriangles.Add(tri2)
            Dim tri3 As New sGMTriangle(P6, P2, P3, N2, N2, N2)
            GetTriangles.Add(tri3)
            Dim tri4 As New sGMTriangle(P7, P6, P3, N2, N2, N2)
            GetTriangles.Add(tri4)
            Dim tri5 As New sGMTriangle(P5, P1, P2, N3, N3, N3)
            GetTriangles.Add(tri5)
            Dim tri6 As New sGMTriangle(P6, P5, P2, N3, N3, N3)
            GetTriangles.Add(tri6)
            Dim tri7 As New sGMTriangle(P8, P4, P1, N4, N4, N4)
            GetTriangles.Add(tri7)
            Dim tri8 As New sGMTriangle(P5, P8, P1, N4, N4, N4)
            GetTriangles.Add(tri8)
            Dim tri9 As New sGMTriangle(P6, P7, P8, N5, N5, N5)
            GetTriangles.Add(tri9)
            Dim tri10 As New sGMTriangle(P5, P6, P8, N5, N5, N5)
            GetTriangles.Add(tri10)
            Dim tri11 As New sGMTriangle(P1, P4, P3, N6, N6, N6)
            GetTriangles.Add(tri11)
            Dim tri12 As New sGMTriangle(P2, P1, P3, N6, N6, N6)
            GetTriangles.Add(tri12)

        Else
            ' Each pair here also shares its diagonal. For example, tri1 and tri2 both use P4 and
            ' P7, so tri2 adds only P8.
            Dim tri1 As New sGMTriangle(P4, P3, P7, N1, N1, N1)
            GetTriangles.Add(tri1)
            Dim tri2 As New sGMTriangle(P4, P7, P8, N1, N1, N1)
            GetTriangles.Add(tri2)
            Dim tri3 As New sGMTriangle(P3, P2, P6, N2, N2, N2)
            GetTriangles.Add(tri3)
            Dim tri4 As New sGMTriangle(P3, P6, P7, N2, N2, N2)
            GetTriangles.Add(tri4)
            Dim tri5 As New sGMTriangle(P2, P1, P5, N3, N3, N3)
            GetTriangles.Add(tri5)
            Dim tri6 As New sGMTriangle(P2, P5, P6, N3, N3, N3)
            GetTriangles.Add(tri6)
            Dim tri7 As New sGMTriangle(P1, P4, P8, N4, N4, N4)
            GetTriangles.Add(tri7)
            Dim tri8 As New sGMTriangle(P1, P8, P5, N4, N4, N4)
            GetTriangles.Add(tri8)
            Dim tri9 As New sGMTriangle(P8, P7, P6, N5, N5, N5)
            GetTriangles.Add(tri9)
            Dim tri10 As New sGMTriangle(P8, P6, P5, N5, N5, N5)
            GetTriangles.Add(tri10)
            Dim tri11 As New sGMTriangle(P3, P4, P1, N6, N6, N6)
            GetTriangles.Add(tri11)
            Dim tri12 As New sGMTriangle(P3, P1, P2, N6, N6, N6)
            GetTriangles.Add(tri12)

        End If
    End Function

    ''' <summary>
    ''' Six quads covering the same faces in the same order and winding as GetTriangles. Each quad
    ''' joins the corners of one triangle pair.
    ''' </summary>
    Public Function GetQuads(ByVal inCW As Boolean) As sGMEntities
        ' Six polygons are appended in the same +z, +x, -z, -x, +y, -y face order as GetTriangles.
        ' Counting from zero, quad k here covers triangles 2k and 2k+1 there.
        GetQuads = New sGMEntities(0)
        Dim P1 As sPoint3D
        Dim P2 As sPoint3D
        Dim P3 As sPoint3D
        Dim P4 As sPoint3D
        Dim P5 As sPoint3D
        Dim P6 As sPoint3D
        Dim P7 As sPoint3D
        Dim P8 As sPoint3D
        Dim N1 As sPoint3D
        Dim N2 As sPoint3D
        Dim N3 As sPoint3D
        Dim N4 As sPoint3D
        Dim N5 As sPoint3D
        Dim N6 As sPoint3D
        P1 = New sPoint3D(-Lx / 2, -Ly / 2, -Lz / 2)
        P2 = New sPoint3D(Lx / 2, -Ly / 2, -Lz / 2)
        P3 = New sPoint3D(Lx / 2, -Ly / 2, Lz / 2)
        P4 = New sPoint3D(-Lx / 2, -Ly / 2, Lz / 2)
        P5 = New sPoint3D(-Lx / 2, Ly / 2, -Lz / 2)
        P6 = New sPoint3D(Lx / 2, Ly / 2, -Lz / 2)
        P7 = New sPoint3D(Lx / 2, Ly / 2, Lz / 2)
        P8 = New sPoint3D(-Lx / 2, Ly / 2, Lz / 2)

        N1 = New sPoint3D(0, 0, 1)
        N2 = New sPoint3D(1, 0, 0)
        N3 = New sPoint3D(0, 0, -1)
        N4 = New sPoint3D(-1, 0, 0)
        N5 = New sPoint3D(0, 1, 0)
        N6 = New sPoint3D(0, -1, 0)

        If inCW = True Then
            ' The four corners run round the face perimeter rather than across it: P7 to P3 to P4
            ' to P8 on the top face. The P4 to P7 diagonal that splits the triangle pair is not an
            ' edge here. Only corner positions are passed to each polygon.
            Dim quad1 As New sGMPolygon(P7, P3, P4, P8)
            GetQuads.Add(quad1)
            Dim quad2 As New sGMPolygon(P6, P2, P3, P7)
            GetQuads.Add(quad2)
            Dim quad3 As New sGMPolygon(P5, P1, P2, P6)
            GetQuads.Add(quad3)
            Dim quad4 As New sGMPolygon(P8, P4, P1, P5)
            GetQuads.Add(quad4)
            Dim quad5 As New sGMPolygon(P6, P7, P8, P5)
            GetQuads.Add(quad5)
            Dim quad6 As New sGMPolygon(P1, P4, P3, P2)
            GetQuads.Add(quad6)
        Else
            ' Each quad is the True branch's order reversed, as in GetTriangles. For example, the
            ' top face P4, P3, P7, P8 runs counter-clockwise seen from +z when the lengths are
            ' positive.
            Dim quad1 As New sGMPolygon(P4, P3, P7, P8)
            GetQuads.Add(quad1)
            Dim quad2 As New sGMPolygon(P3, P2, P6, P7)
            GetQuads.Add(quad2)
            Dim quad3 As New sGMPolygon(P2, P1, P5, P6)
            GetQuads.Add(quad3)
            Dim quad4 As New sGMPolygon(P1, P4, P8, P5)
            GetQuads.Add(quad4)
            Dim quad5 As New sGMPolygon(P8, P7, P6, P5)
            GetQuads.Add(quad5)
            Dim quad6 As New sGMPolygon(P3, P4, P1, P2)
            GetQuads.Add(quad6)
        End If

    End Function

End Structure

End Namespace
