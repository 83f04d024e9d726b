' Holds one triangle as three vertices with a normal at each corner, and carries it through the
' geometry operations of the 3D entity interface. Caption, display tag, object type and parent
' data live in the private myEnt, which the matching properties read and write. Normals can be
' passed in, or derived from the vertex order by ComputeNormalCCW or ComputeNormalCW and copied to
' all three corners by UpdateNormals. Rotate, MirrorAboutAxis and Transform change the normals
' along with the vertices, while Move and Scale change only the vertices. As a structure, a
' triangle is copied on assignment, so transforming a copy leaves the original as it was.
Namespace Gr3D
    Public Structure sGMTriangle
        Implements iGeomEntity3D

        ''' <summary>
        ''' Backing store for Caption, DisplayTag, ObjType, ParentID and ParentType; the parent
        ''' constructor fills the parent fields through those properties.
        ''' </summary>
        Private myEnt As sBaseEnt3D

        Public Pt1 As sPoint3D
        Public Pt2 As sPoint3D
        Public Pt3 As sPoint3D
        ''' <summary>
        ''' Per-corner normals, N1 for Pt1, N2 for Pt2 and N3 for Pt3. They are set only by the
        ''' six-point constructor, by UpdateNormals or by direct assignment; the other constructors
        ''' leave them at their default value.
        ''' </summary>
        Public N1 As sPoint3D
        Public N2 As sPoint3D
        Public N3 As sPoint3D

        ''' <summary>
        ''' AssignColor colours the vertices and leaves this field unchanged.
        ''' </summary>
        Public Color As Integer

        Public Params As Common.sParameterInTextSet


        ''' <summary>
        ''' Leaves the normals at their default, so call UpdateNormals before anything reads them.
        ''' </summary>
        Public Sub New(ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D)
            Pt1 = inPt1
            Pt2 = inPt2
            Pt3 = inPt3
        End Sub

        Public Sub New(ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D,
                       ByVal inN1 As sPoint3D, ByVal inN2 As sPoint3D, ByVal inN3 As sPoint3D)
            Pt1 = inPt1
            Pt2 = inPt2
            Pt3 = inPt3
            N1 = inN1
            N2 = inN2
            N3 = inN3
        End Sub

        Public Sub New(ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D,
                       ByVal inParentType As String, ByVal inParentID As String)
            Pt1 = inPt1
            Pt2 = inPt2
            Pt3 = inPt3
            ParentType = inParentType
            ParentID = inParentID
        End Sub

        ''' <summary>
        ''' Rescales the stored normals in place; it does not recompute them from the vertices.
        ''' </summary>
        Public Sub NormalizeNormals()
            N1.Normalize()
            N2.Normalize()
            N3.Normalize()
        End Sub

        ''' <summary>
        ''' Returns the unit face normal for a counter-clockwise vertex order: the cross product of
        ''' the side from Pt1 to Pt2 with the side from Pt2 to Pt3, then normalized. Whichever way
        ''' Subtract orders its operands, both sides flip sign together, so only the vertex order
        ''' sets the direction. For Pt1=(0,0,0), Pt2=(1,0,0) and Pt3=(0,1,0), the sides are (-1,0,0)
        ''' and (1,-1,0) and the result is (0,0,1). Collinear vertices give a zero cross product
        ''' before Normalize.
        ''' </summary>
        Public Function ComputeNormalCCW() As sVector3
            'Both a vector and point can hold x,y,z values.
            'Now all the NPts of the element as a vector.
            Dim vPt1 As sVector3
            Dim vPt2 As sVector3
            Dim vPt3 As sVector3

            vPt1 = Pt1.ToVector3
            vPt2 = Pt2.ToVector3
            vPt3 = Pt3.ToVector3


            Dim vDisp2 As sVector3
            Dim vDisp3 As sVector3
            Dim vCrossTemp As sVector3

            'Now the three vectors.

            vDisp2 = sVector3.Subtract(vPt1, vPt2)
            vDisp3 = sVector3.Subtract(vPt2, vPt3)

            'From the three points we have 2 side vectors.


            vCrossTemp = sVector3.Cross(vDisp2, vDisp3)
            'Now the normal is the vector cross product
            'of the 2 side vectors.


            vCrossTemp.Normalize()
            'Now the normal is normalized.

            Return vCrossTemp

        End Function

        ''' <summary>
        ''' Uses the sides Pt1 to Pt3 and Pt3 to Pt2, which reverses the direction given by
        ''' ComputeNormalCCW. For the same three example points the sides are (0,-1,0) and (-1,1,0)
        ''' and the result is (0,0,-1).
        ''' </summary>
        Public Function ComputeNormalCW() As sVector3
            'Both a vector and point can hold x,y,z values.
            'Now all the N, nodes of the element as a vector.
            Dim vPt1 As sVector3
            Dim vPt2 As sVector3
            Dim vPt3 As sVector3

            vPt1 = Pt1.ToVector3
            vPt2 = Pt2.ToVector3
            vPt3 = Pt3.ToVector3

            Dim vDisp1 As sVector3
            Dim vDisp2 As sVector3
            Dim vCrossTemp As sVector3

            'Now the three vectors.

            vDisp1 = sVector3.Subtract(vPt1, vPt3)
            vDisp2 = sVector3.Subtract(vPt3, vPt2)

            'From the three points we have 2 side vectors.
            vCrossTemp = sVector3.Cross(vDisp1, vDisp2)
            'Now the normal is the vector cross product
            'of the 2 side vectors.


            vCrossTemp.Normalize()
            'Now the normal is normalized.

            Return vCrossTemp

        End Function


        ''' <summary>
        ''' Computes one face normal, with the winding chosen by inCW, and copies it to all three
        ''' corners, so any per-corner normals set earlier are replaced by a single flat normal.
        ''' </summary>
        Public Sub UpdateNormals(ByVal inCW As Boolean)
            If inCW Then
                Dim tv As sVector3 = ComputeNormalCW()
                Me.N1 = tv.ToPoint
                Me.N2 = Me.N1
                Me.N3 = Me.N1
            Else
                Dim tv As sVector3 = ComputeNormalCCW()
                Me.N1 = tv.ToPoint
                Me.N2 = Me.N1
                Me.N3 = Me.N1
            End If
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

        ''' <summary>
        ''' The copy gets the vertices, normals, caption, ID name and display tag; Color, Params,
        ''' ObjType and the parent fields start at their defaults. The result is boxed as
        ''' iGeomEntity3D, so it is a separate value from this triangle.
        ''' </summary>
        Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
            Dim asReturn As iGeomEntity3D
            asReturn = New sGMTriangle(Pt1, Pt2, Pt3) With {.Caption = Caption, .IDName = IDName,
                .DisplayTag = DisplayTag,
                .N1 = N1,
                .N2 = N2,
                .N3 = N3
            }
            Return asReturn
        End Function

        ''' <summary>
        ''' Colours the three vertices only; the triangle's own Color field keeps its value.
        ''' </summary>
        Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
            Pt1.Color = inClr
            Pt2.Color = inClr
            Pt3.Color = inClr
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
            Return eGeomEntityTypes.Triangle
        End Function

        Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

        End Sub

        ''' <summary>
        ''' Builds new bounds from the three vertices alone, whereas UpdateBounds grows bounds the
        ''' caller already holds.
        ''' </summary>
        Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
            Dim sb As New sBounds3D(0.0)
            Me.Pt1.UpdateBounds(sb)
            Me.Pt2.UpdateBounds(sb)
            Me.Pt3.UpdateBounds(sb)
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
        ''' Normals are mirrored with the vertices so that they stay matched to the reflected face.
        ''' </summary>
        Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
            Pt1.MirrorAboutAxis(inAxis)
            Pt2.MirrorAboutAxis(inAxis)
            Pt3.MirrorAboutAxis(inAxis)
            N1.MirrorAboutAxis(inAxis)
            N2.MirrorAboutAxis(inAxis)
            N3.MirrorAboutAxis(inAxis)
        End Sub

        Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

        End Sub

        ''' <summary>
        ''' Only the vertices move, because a translation does not change a direction, so the
        ''' normals need no update.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
            Pt1.Move(inDx, inDy, inDz)
            Pt2.Move(inDx, inDy, inDz)
            Pt3.Move(inDx, inDy, inDz)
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
        ''' Vertices and normals turn by the same cosine and sine about the same axis, so each
        ''' normal keeps its angle to the face.
        ''' </summary>
        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
            Pt1.Rotate(inAxis, inCX, inCY)
            Pt2.Rotate(inAxis, inCX, inCY)
            Pt3.Rotate(inAxis, inCX, inCY)
            N1.Rotate(inAxis, inCX, inCY)
            N2.Rotate(inAxis, inCX, inCY)
            N3.Rotate(inAxis, inCX, inCY)
        End Sub

        Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
            Pt1.Rotate(inAngle, inLine)
            Pt2.Rotate(inAngle, inLine)
            Pt3.Rotate(inAngle, inLine)
            ' The normals turn about the same direction through the origin.
            Dim tDir As New sLine3D(New sPoint3D(0, 0, 0), New sPoint3D(inLine.Dx, inLine.Dy, inLine.Dz))
            ' Rotating about inLine itself would also move the normals by the line's offset from
            ' the origin, which has no meaning for a direction.
            N1.Rotate(inAngle, tDir)
            N2.Rotate(inAngle, tDir)
            N3.Rotate(inAngle, tDir)
        End Sub

        ''' <summary>
        ''' Only the vertices are scaled, and the normals keep their old direction and length, so
        ''' call UpdateNormals afterwards when the normals must match the scaled face.
        ''' </summary>
        Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
            Pt1.Scale(inSx, inSy, inSz)
            Pt2.Scale(inSx, inSy, inSz)
            Pt3.Scale(inSx, inSy, inSz)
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
            Me.Pt1.Transform(inMat)
            Me.Pt2.Transform(inMat)
            Me.Pt3.Transform(inMat)
            ' The normals take the matrix without its translation.
            Dim tRot As New sMatrix(inMat.MatDx) With {.M41 = 0, .M42 = 0, .M43 = 0}
            ' The normals are not normalized again after this step, so a matrix that scales also
            ' changes their length; NormalizeNormals restores unit length.
            N1.Transform(tRot)
            N2.Transform(tRot)
            N3.Transform(tRot)
        End Sub

        ''' <summary>
        ''' Grows the caller's bounds, passed ByRef, to include the three vertices; the triangle
        ''' itself stays unchanged.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
            Pt1.UpdateBounds(inBound)
            Pt2.UpdateBounds(inBound)
            Pt3.UpdateBounds(inBound)
        End Sub

        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        End Function
    End Structure
End Namespace
