' Stores a triangle mesh as arrays: Points holds the vertices, Normals holds one normal per vertex
' at the same index, and each row of Connect gives the three vertex indices of one facet in
' columns 1 to 3. Every loop runs from index 1 to the upper bound, so slot 0 is never read and the
' upper bound serves as the count. The Get methods export these arrays as Single coordinates and
' facet rows, and the geometry methods walk Points together with the matching Normals entry
' wherever they handle normals. Arrays are reference types, so copies of this structure share
' them; Clone gives a mesh with its own arrays.
Imports ZENLELIX.LorvoLix.Gr2D


Namespace Gr3D
    Public Structure sGMTriangleMesh
        Implements iGeomEntity3D

        Private myEnt As sBaseEnt3D

        Public Points() As sPoint3D
        Public Normals() As sPoint3D
        ''' <summary>
        ''' Facet table: row i holds the three vertex indices of facet i in columns 1, 2 and 3, and
        ''' these refer to the 1-based Points array.
        ''' </summary>
        Public Connect(,) As Integer
        ''' <summary>
        ''' AssignColor sets this field and the colour of every point in the same call.
        ''' </summary>
        Public Color As Integer

        Public Params As Common.sParameterInTextSet

        ''' <summary>
        ''' Keeps the caller's arrays by reference, so a later change to an element made from either
        ''' side shows in both.
        ''' </summary>
        Public Sub New(ByVal inPts() As sPoint3D, ByVal inConnect(,) As Integer)
            Me.Points = inPts
            Me.Connect = inConnect
        End Sub

        Public Sub New(ByVal inPts() As sPoint3D, ByVal inConnect(,) As Integer, ByVal inParentType As String, ByVal inParentID As String)
            Me.Points = inPts
            Me.Connect = inConnect
            ParentID = inParentID
            ParentType = inParentType
        End Sub

        Public Sub New(ByVal inPts() As sPoint3D, ByVal inNorm() As sPoint3D, ByVal inConnect(,) As Integer)
            Me.Points = inPts
            Me.Normals = inNorm
            Me.Connect = inConnect
        End Sub

        Public Sub New(ByVal inPts() As sPoint3D, ByVal inNorm() As sPoint3D, ByVal inConnect(,) As Integer, ByVal inParentType As String, ByVal inParentID As String)
            Me.Points = inPts
            Me.Connect = inConnect
            Me.Normals = inNorm
            ParentID = inParentID
            ParentType = inParentType
        End Sub

        ''' <summary>
        ''' Copies the coordinates into Single arrays sized to the upper bound of Points, and
        ''' outCount is that bound rather than the length. For Points dimensioned 0 To 4, outCount
        ''' is 4, slots 1 to 4 are filled and slot 0 stays 0. When the mesh has no Points, outCount
        ''' is set to 0 and the output arrays are left as passed.
        ''' </summary>
        Public Sub GetCords(ByRef outCount As Integer, ByRef outX() As Single, ByRef outY() As Single, ByRef outZ() As Single)
            If Points IsNot Nothing Then
                outCount = Points.GetUpperBound(0)
                ReDim outX(outCount)
                ReDim outY(outCount)
                ReDim outZ(outCount)
                For i As Integer = 1 To outCount
                    outX(i) = CSng(Points(i).X)
                    outY(i) = CSng(Points(i).Y)
                    outZ(i) = CSng(Points(i).Z)
                Next
            Else
                outCount = 0
            End If
        End Sub


        ''' <summary>
        ''' When Points is set, copies rows 1 to the upper bound of Connect into a new array
        ''' dimensioned (outCount, 3), columns 1 to 3 only, so row 0 and column 0 stay 0. outCount
        ''' is again the upper bound, so facets stored in rows 1 to 12 give 12.
        ''' </summary>
        Public Sub GetFacets(ByRef outCount As Integer, ByRef outCon(,) As Integer)
            If Points IsNot Nothing Then
                outCount = Connect.GetUpperBound(0)
                ReDim outCon(outCount, 3)
                For i As Integer = 1 To outCount
                    outCon(i, 1) = Connect(i, 1)
                    outCon(i, 2) = Connect(i, 2)
                    outCon(i, 3) = Connect(i, 3)
                Next
            Else
                outCount = 0
            End If
        End Sub

        Public Sub GetNormals(ByRef outX() As Single, ByRef outY() As Single, ByRef outZ() As Single)
            If Normals IsNot Nothing Then
                ' No count is returned, so callers read the bound of the output arrays. That bound
                ' follows Normals, not Points. A mesh without normals leaves the outputs as they were.
                Dim tct As Integer = Normals.GetUpperBound(0)
                ReDim outX(tct)
                ReDim outY(tct)
                ReDim outZ(tct)
                For i As Integer = 1 To tct
                    outX(i) = CSng(Normals(i).X)
                    outY(i) = CSng(Normals(i).Y)
                    outZ(i) = CSng(Normals(i).Z)
                Next
            End If
        End Sub

        Public Sub ComputeNormalCCW()

        End Sub

        Public Sub ComputeNormalCW()

        End Sub


        Public Sub AlignFromLineToOrigin(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

        End Sub

        Public Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

        End Sub

        Public Property Caption As String Implements iGeomEntity3D.Caption
            Get
                Return myEnt.Caption
            End Get
            Set(ByVal value As String)
                myEnt.Caption = value
            End Set
        End Property

        Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
            Dim asReturn As iGeomEntity3D
            ' Each array is cloned, so reassigning or resizing elements in the copy leaves this
            ' mesh's arrays alone. Points and Connect must be set; a mesh made without normals
            ' gives a copy without them.
            Dim tPts() As sPoint3D = Points.Clone
            Dim tnorms() As sPoint3D = Normals?.Clone
            Dim tcon As Integer(,) = Connect.Clone
            ' Passing ParentType and ParentID through the constructor carries them into the copy;
            ' caption, ID name, display tag, colour, object type and Params follow through the
            ' initializer.
            asReturn = New sGMTriangleMesh(tPts, tnorms, tcon, ParentType, ParentID) With {.Caption = Caption, .IDName = IDName, .DisplayTag = DisplayTag,
                .Color = Color, .ObjType = ObjType, .Params = Params}
            Return asReturn
        End Function

        ''' <summary>
        ''' Sets the mesh colour and also copies it into every point from index 1 up, so the two
        ''' always agree right after this call.
        ''' </summary>
        Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
            Me.Color = inClr
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Points(i).Color = inClr
                Next
            End If


        End Sub

        Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
            Get
                Return myEnt.DisplayTag
            End Get
            Set(ByVal value As String)
                myEnt.DisplayTag = value
            End Set
        End Property

        Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
            Return eGeomEntityTypes.TriangleMesh
        End Function

        Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

        End Sub

        ''' <summary>
        ''' Builds new bounds from points 1 to the upper bound; a mesh with no Points returns the
        ''' bounds exactly as constructed.
        ''' </summary>
        Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
            Dim sb As New sBounds3D(0.0)
            If Points IsNot Nothing Then
                Dim ct As Integer = Points.GetUpperBound(0)
                For i As Integer = 1 To ct
                    Me.Points(i).UpdateBounds(sb)
                Next
            End If
            Return sb
        End Function

        Public Property IDName As String
            Get

            End Get
            Set(ByVal value As String)

            End Set
        End Property

        Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
            Get

            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' Mirrors each point together with the normal at the same index, so Normals must be set
        ''' and must reach at least the upper bound of Points.
        ''' </summary>
        Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).MirrorAboutAxis(inAxis)
                    Me.Normals(i).MirrorAboutAxis(inAxis)
                Next
            End If
        End Sub

        Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

        End Sub

        ''' <summary>
        ''' Only the points move, because translation leaves directions unchanged, so the normals
        ''' need no update.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).Move(inDx, inDy, inDz)
                Next
            End If
        End Sub

        Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
            Get
                Return myEnt.ObjType
            End Get
            Set(ByVal value As eZENLELIXObjectTypes)
                myEnt.ObjType = value
            End Set
        End Property

        Public Property ParentID As String Implements iGeomEntity3D.ParentID
            Get
                Return myEnt.ParentID
            End Get
            Set(ByVal value As String)
                myEnt.ParentID = value
            End Set
        End Property

        Public Property ParentType As String Implements iGeomEntity3D.ParentType
            Get
                Return myEnt.ParentType
            End Get
            Set(ByVal value As String)
                myEnt.ParentType = value
            End Set
        End Property

        Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGeomEntity3D.ReadFromXML

        End Sub

        ''' <summary>
        ''' Takes the angle in degrees and turns it into a cosine and sine pair for the overload
        ''' below; 90 gives a cosine near 0 and a sine of 1.
        ''' </summary>
        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
            Dim loRad As Double = Common.xApp.DegToRad(inAngle)
            Rotate(inAxis, Math.Cos(loRad), Math.Sin(loRad))
        End Sub

        ''' <summary>
        ''' Turns each point and the normal at the same index by the same cosine and sine, so
        ''' Normals must cover every index in Points.
        ''' </summary>
        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).Rotate(inAxis, inCX, inCY)
                    Me.Normals(i).Rotate(inAxis, inCX, inCY)
                Next
            End If
        End Sub

        Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
            ' The normals turn about the same direction through the origin.
            Dim tDir As New sLine3D(New sPoint3D(0, 0, 0), New sPoint3D(inLine.Dx, inLine.Dy, inLine.Dz))
            ' tDir is built once before the loop and shared by every normal; as in the other
            ' overloads, Normals must cover every point index.
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).Rotate(inAngle, inLine)
                    Me.Normals(i).Rotate(inAngle, tDir)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the points are scaled, and the normals keep their old values; any normals
        ''' recomputed afterwards must come from the scaled points.
        ''' </summary>
        Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).Scale(inSx, inSy, inSz)
                Next
            End If
        End Sub

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

        End Function

        Public Property Tag As String Implements iGeomEntity3D.Tag
            Get

            End Get
            Set(ByVal value As String)

            End Set
        End Property

        Public Function ToGraphicEnt2D(ByVal inPlane As Common.ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D

        End Function

        Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform
            ' The normals take the matrix without its translation.
            Dim tRot As New sMatrix(inMat.MatDx) With {.M41 = 0, .M42 = 0, .M43 = 0}
            ' The matrix without translation is built once before the guard and reused for every
            ' normal in the loop.
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Me.Points(i).Transform(inMat)
                    ' Normals is indexed with the point index. Points without a normal, or a
                    ' mesh without normals, move their points alone.
                    If Normals IsNot Nothing AndAlso i <= Normals.GetUpperBound(0) Then Me.Normals(i).Transform(tRot)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Grows the caller's bounds, passed ByRef, by each point from index 1 up; a mesh with no
        ''' Points leaves the bounds as they were.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Points(i).UpdateBounds(inBound)
                Next
            End If
        End Sub
        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        End Function
    End Structure
End Namespace
