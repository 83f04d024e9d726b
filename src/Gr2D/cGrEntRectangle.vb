' Keeps a rotatable rectangle as a graphic entity, stored as a centre (myX0, myY0), an unrotated
' width and height, and the local Rz rotation. Every change to these ends in GenerateMesh:
' constructors with sizes, handle dragging, scaling, fitting, offsetting and size parameters all
' call it. GenerateMesh rebuilds the mesh from one polygon, updates the projected bounds and moves
' the four edge-midpoint sizing handles. Initialize must run before GenerateMesh, because
' SetSizingHandles indexes handles 0 to 3, which InitializeSizingHandles creates, and reads the
' polygon that GenerateMesh adds. While selected, Draw2D shows the handles and a size label, and
' OnMouseMove resizes through the handle that SelectAtPoint picked.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

    <cClassIDAttribute("2f97f298-a793-4c36-a9fa-33948de8fa44")> _
    Public Class cGrEntRectangle : Inherits cGraphicEntity
        ''' <summary>
        ''' Unrotated width and height; the inherited myX0 and myY0 hold the centre, so before
        ''' rotation the shape spans half of each size on either side of it.
        ''' </summary>
        Protected myW As Double
        Protected myH As Double
        Protected myAng As Double

        Public Sub New()

            ' Fields start at zero, so this gives an initialized rectangle of no size and no mesh
            ' until GenerateMesh runs.
            Me.New(True)

        End Sub

        Public Sub New(ByVal DoInitialize As Boolean)

            MyBase.New()

            ' With False, the class codes, IDName and sizing handles stay unset, and
            ' SetSizingHandles would find no handles to place.
            If DoInitialize Then
                Initialize()
            End If

        End Sub

        ''' <summary>
        ''' Initialize is not called here, so this constructor neither generates a new IDName nor
        ''' rebuilds the sizing handles: the base copies the mesh and handles, this the size.
        ''' </summary>
        Public Sub New(ByVal value As cGrEntRectangle)

            MyBase.New(value)
            myW = value.myW : myH = value.myH : myAng = value.myAng

        End Sub

        Public Sub New(ByVal inW As Double, ByVal inH As Double)
            MyBase.New()
            myW = inW
            myH = inH
            ' Initialize comes first because GenerateMesh ends with SetSizingHandles, which
            ' indexes the four handles that Initialize creates.
            Initialize()
            GenerateMesh()
        End Sub

        Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double)
            MyBase.New()

            myW = inW
            myH = inH
            ' The given point is the centre, not a corner: GenerateMesh builds the polygon around
            ' the origin and then moves it by (myX0, myY0).
            myX0 = inX0
            myY0 = inY0

            Initialize()
            GenerateMesh()

        End Sub

        Public Overloads Sub Initialize()
            MyBase.Initialize()
            ClassCode = "Rectangle"
            ClassName = "GrEntRectangle"
            ' Each call asks the application for a new ID, so running Initialize again renames the
            ' object.
            IDName = xApp.GenerateUniqueObjectID(Me)
            XMLTag = "Rectangle"
            TextProperties = New sTextProperties(System.Drawing.Color.Black, "Arial", 8)
            ' The four handles are created at the origin; their real positions come from
            ' SetSizingHandles once a mesh exists.
            InitializeSizingHandles()
        End Sub

        Public Overrides Function Clone() As ZENLELIXCommon.cModelBase

            Return New cGrEntRectangle(Me)

        End Function

        Public Property Width() As Double
            Get
                Return myW
            End Get
            Set(ByVal value As Double)
                myW = value
            End Set
        End Property
        Public Property Height() As Double
            Get
                Return myH
            End Get
            Set(ByVal value As Double)
                myH = value
            End Set
        End Property

        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
            MyBase.Draw2D(inPaper, inViewer)

            ' Handles are positioned and drawn only while selected; hiding them otherwise also
            ' stops SelectAtPoint from testing them.
            If Me.Selected Then
                Me.SizingHandles.SetVisible(True)
                Me.SetSizingHandles()
                Me.SizingHandles.Draw2D(inPaper, inViewer)

                ' The label shows the stored sizes times myScaleFact, formatted as lengths; a 10
                ' by 5 rectangle at factor 2 shows twenty by ten in whatever form FormatValue
                ' gives.
                Dim ss As String = xApp.FormatValue(Me.Width * Me.myScaleFact, eDataTypes.Length)
                Dim ss2 As String = xApp.FormatValue(Me.Height * Me.myScaleFact, eDataTypes.Length)

                Dim StrSize As String = "(" & ss & "x" & ss2 & ")"
                Dim dimTextBox As cTextBox = New cTextBox(StrSize, False)
                ' ToRectangle2D is the unrotated box around (myX0, myY0), so its midpoint is the
                ' centre at any rotation.
                dimTextBox.RefPoint = Me.ToRectangle2D.GetMidPoint
                dimTextBox.TextProps = Me.TextProperties
                dimTextBox.Draw2D(inPaper, inViewer)

            Else
                Me.SizingHandles.SetVisible(False)
            End If
        End Sub

        Public Overridable Sub GenerateMesh()

            ' The polygon is built centred on the origin so that Rotate turns it about its own
            ' centre; a 4 by 2 rectangle spans -2..2 by -1..1 before rotating.
            Dim aPoly As cPolygon2D = New cPolygon2D(New cRectangle2D(-0.5 * myW, -0.5 * myH, myW, myH))

            aPoly.Rotate(Me.TransformsLocal.Rz)
            aPoly.Move(myX0, myY0)

            ' The mesh is reset before adding, and the polygon added here is the one read as
            ' Polygons(1) by SetSizingHandles and ToPolygon.
            Me.InitializeMesh()
            Me.AddToPolygons(aPoly)

            ' Bounds come from the rotated and moved polygon, so a rotated rectangle projects to a
            ' larger box than W by H.
            Dim Bnds As sBounds2D = New sBounds2D(0)
            aPoly.UpdateBounds(Bnds)
            MyBase.ProjectedBounds = Bnds
            Me.SetSizingHandles()

        End Sub

        Protected Overrides Sub InitializeSizingHandles()
            Me.SizingHandles.Clear()

            ' The first two handles pair up along X and the last two along Y; OnMouseMove finds a
            ' handle's partner with idx Xor 1, so this order must stay.
            Me.SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Rectangle, SizingDirectionTypes.AlongX)
            Me.SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Rectangle, SizingDirectionTypes.AlongX)
            Me.SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Rectangle, SizingDirectionTypes.AlongY)
            Me.SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Rectangle, SizingDirectionTypes.AlongY)

            Me.SizingHandles.SetVisible(False)

        End Sub

        Protected Overrides Sub SetSizingHandles()
            ' Each handle sits at the midpoint of a polygon edge (points are 1-based): 0 and 1 on
            ' the opposite edges 1-2 and 3-4, 2 and 3 on edges 2-3 and 1-4, so each pair faces
            ' across the shape at any rotation.
            With Me.myPgs.Polygons(1)
                Me.SizingHandles(0).SetPosition(0.5 * (.Points(1).X + .Points(2).X),
                                                0.5 * (.Points(1).Y + .Points(2).Y))
                Me.SizingHandles(1).SetPosition(0.5 * (.Points(4).X + .Points(3).X),
                                                0.5 * (.Points(4).Y + .Points(3).Y))
                Me.SizingHandles(2).SetPosition(0.5 * (.Points(2).X + .Points(3).X),
                                                0.5 * (.Points(2).Y + .Points(3).Y))
                Me.SizingHandles(3).SetPosition(0.5 * (.Points(1).X + .Points(4).X),
                                                0.5 * (.Points(1).Y + .Points(4).Y))
            End With

        End Sub

        ''' <summary>
        ''' A dragged sizing handle takes its edge to the mouse while the opposite edge stays:
        ''' handles 0 and 1 set the width, 2 and 3 the height. With no handle dragged the shape moves.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
            Dim idx As Integer = Me.SizingHandles.SelectedIndex
            If idx < 0 Then
                MyBase.OnMouseMove(inArgs, inDrawMode)
                Exit Sub
            End If
            ' idx Xor 1 gives the partner on the opposite edge (0 with 1, 2 with 3), at the
            ' positions set by the last SetSizingHandles.
            Dim opp As sPoint2D = Me.SizingHandles(idx Xor 1).GetPoint
            Dim here As sPoint2D = Me.SizingHandles(idx).GetPoint
            ' L is the current width or height, measured between the two handles; a zero length
            ' gives no direction to drag along, so nothing changes.
            Dim L As Double = Math.Sqrt((here.X - opp.X) ^ 2 + (here.Y - opp.Y) ^ 2)
            If L <= 0 Then Exit Sub
            Dim ux As Double = (here.X - opp.X) / L, uy As Double = (here.Y - opp.Y) / L
            ' The mouse is projected onto the axis from the fixed edge towards the dragged one,
            ' and S is kept at least MinLength so dragging past the fixed edge never flips the
            ' shape. Example: fixed (-5, 0), dragged (5, 0), mouse (8, 3) give u = (1, 0) and S =
            ' 13.
            Dim S As Double = Math.Max((inArgs.X - opp.X) * ux + (inArgs.Y - opp.Y) * uy, xApp.App.Tol.MinLength)
            If idx < 2 Then myW = S Else myH = S
            ' The centre lands halfway along S from the fixed edge, which keeps that edge in
            ' place; in the example the width becomes 13 and the centre (1.5, 0).
            myX0 = opp.X + ux * S / 2 : myY0 = opp.Y + uy * S / 2
            Me.GenerateMesh()
        End Sub

        ''' <summary>
        ''' The centre and the size: X0, Y0, Width, Height.
        ''' </summary>
        Public Overrides Function GetSizeParameters() As List(Of Object)
            Return New List(Of Object) From {myX0, myY0, myW, myH}
        End Function
        Public Overrides Function SetSizeParameters(inObjects As List(Of Object)) As Boolean
            ' Fewer than four values leave the rectangle unchanged and return False; values after
            ' the fourth are ignored.
            If inObjects Is Nothing OrElse inObjects.Count < 4 Then Return False
            myX0 = CDbl(inObjects(0)) : myY0 = CDbl(inObjects(1)) : myW = CDbl(inObjects(2)) : myH = CDbl(inObjects(3))
            Me.GenerateMesh()
            Return True
        End Function

        Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean
            ' Handles are tested only while visible, which Draw2D arranges for a selected
            ' rectangle, so an unselected one is picked only by its body.
            If Me.SizingHandles(0).Visible Then
                Me.SizingHandles.SelectAtPoint(inX, inY)
            End If

            ' A handle hit selects the rectangle even when the point lies outside its polygon.
            If Not Me.SizingHandles.SelectedHandle Is Nothing Then
                Me.Selected = True
                Return True
            ElseIf MyBase.SelectAtPoint(inX, inY) Then
                Me.Selected = True
                Return True
            Else

            End If

        End Function

        Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
            ' Either diagonal, given in either order, gives the same result, e.g. (0, 0) and (4,
            ' -2) give centre (2, -1), width 4 and height 2; the rotation is kept and applies on
            ' top of these sizes.
            Me.myX0 = (inX1 + inX2) / 2
            Me.myY0 = (inY1 + inY2) / 2
            Me.myW = Math.Abs(inX2 - inX1)
            Me.myH = Math.Abs(inY2 - inY1)

            Me.GenerateMesh()

        End Sub

        Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
            ' Only absolute angles are tested below, so the sign change does not affect which
            ' branch runs.
            Dim rRZ As Double = -Me.TransformsLocal.Rz  'Change sign to be compatible with geometry

            MyBase.Scale(Sx, Sy, Sz)

            ' The centre is scaled about the origin like a point, so the rectangle moves as well
            ' as resizes unless it sits at the origin.
            myX0 *= Sx
            myY0 *= Sy

            ' Within 1 degree of 0, 180 or 360, the width lies along X; near 90 or 270 it lies
            ' along Y, so the factors swap. Example: at 90 degrees with Sx = 2 and Sy = 1, a 10 by
            ' 4 rectangle becomes 10 by 8.
            If Math.Abs(rRZ) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 360) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 180) < 1.0 Then
                myW *= Sx
                myH *= Sy
            ElseIf Math.Abs(Math.Abs(rRZ) - 90) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 270) < 1.0 Then
                myW *= Sy
                myH *= Sx
            Else
                myW *= Sx
                myH *= Sy
            End If

            Me.GenerateMesh()

        End Sub
        Public Overrides Sub FitInRectangle(ByVal inRect As cRectangle2D, Optional ByVal KeepAspect As Boolean = True)
            Dim rRZ As Double = -Me.TransformsLocal.Rz  'Change sign to be compatible with geometry

            ' Near 0 or 180 degrees the target's sides are the width and height directly, and near
            ' 90 or 270 they swap; in every branch the centre goes to the centre of inRect.
            If Math.Abs(rRZ) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 360) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 180) < 1.0 Then
                myX0 = inRect.X1 + inRect.Width / 2
                myY0 = inRect.Y1 + inRect.Height / 2
                myW = inRect.Width
                myH = inRect.Height
            ElseIf Math.Abs(Math.Abs(rRZ) - 90) < 1.0 Or Math.Abs(Math.Abs(rRZ) - 270) < 1.0 Then
                myX0 = inRect.X1 + inRect.Width / 2
                myY0 = inRect.Y1 + inRect.Height / 2
                myW = inRect.Height
                myH = inRect.Width
            ElseIf Math.Abs(Math.Abs(rRZ) Mod 90 - 45) < 1.0 Then
                ' Within 1 degree of 45 or 135 the target gives only W + H (the solve below would
                ' divide by zero), so the rectangle keeps its aspect and is scaled to fit inside.
                Dim f As Double = Math.Min(inRect.Width, inRect.Height) / ((myW + myH) * Math.Sqrt(0.5))
                myW *= f : myH *= f
                myX0 = inRect.X1 + inRect.Width / 2
                myY0 = inRect.Y1 + inRect.Height / 2
            Else
                ' The box depends only on the sizes of the sine and cosine, whatever the quadrant.
                Dim cosA As Double = Math.Abs(Math.Cos(xApp.DegToRad(rRZ)))
                Dim sinA As Double = Math.Abs(Math.Sin(xApp.DegToRad(rRZ)))

                With inRect
                    ' The rotated box is W·cos + H·sin wide and W·sin + H·cos high; solving gives
                    ' H here, W·sin on the next line and W after that. Example: a 2.232 by 1.866
                    ' target at 30 degrees gives H = (1.116 − 1.616) / (0.25 − 0.75) = 1 and W =
                    ' 2.
                    myH = (.Width * sinA - .Height * cosA) / (Math.Pow(sinA, 2) - Math.Pow(cosA, 2))
                    myW = .Height - (.Width * sinA * cosA - .Height * Math.Pow(cosA, 2)) / (Math.Pow(sinA, 2) - Math.Pow(cosA, 2))

                    ' sinA is not near zero here, because angles within 1 degree of 0 and 180 took
                    ' the first branch.
                    myW = myW / sinA

                    myX0 = inRect.X1 + inRect.Width / 2
                    myY0 = inRect.Y1 + inRect.Height / 2
                End With

            End If

            Me.GenerateMesh()

        End Sub

        Public Overrides Sub Offset(ByVal inOffset As Double)
            ' Each side moves out by inOffset around a fixed centre, so 10 by 4 with offset 1
            ' becomes 12 by 6; a negative offset shrinks it.
            myW = myW + (inOffset * 2)
            myH = myH + (inOffset * 2)
            Me.GenerateMesh()
        End Sub

        Public Overrides Sub Offset(ByVal inOffset As Double, ByVal inPt As sPoint2D)

        End Sub

        Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

            ' The centre goes into the global transform's translation because the node itself
            ' holds only the sizes; this also changes myTransGlobal in memory.
            myTransGlobal.Dx = Me.myX0
            myTransGlobal.Dy = Me.myY0

            With inFile
                .WriteNodeStart(Me.XMLTag, inTabs)

                .WriteValueLine("Caption", Me.Caption, inTabs + 1)

                .WriteValueLine("Width", Me.myW, inTabs + 1)
                .WriteValueLine("Height", Me.myH, inTabs + 1)
                ' ZOrder is written only when it is non-zero.
                If Me.ZOrder <> 0 Then .WriteValueLine("ZOrder", CDbl(Me.ZOrder), inTabs + 1)

                Me.DrawProperties.WriteToXML(inFile, inTabs + 1)
                Me.TransformsGlobal.WriteToXML(inFile, inTabs + 1)

                .WriteNodeEnd(Me.XMLTag, inTabs)
            End With
        End Sub

        Public Function ToRectangle2D() As cRectangle2D
            ' Axis-aligned box of the unrotated size around the centre; for a rotated rectangle it
            ' differs from the drawn outline and from ProjectedBounds.
            Return New cRectangle2D(myX0 - (myW / 2), myY0 - (myH / 2), Me.myW, Me.myH)
        End Function

        Public Function ToPolygon() As cPolygon2D

            Return Me.myPgs.Polygons(1)

        End Function

        Public Function GetDiagonalUpLine() As cLine2D
            Dim aR As cRectangle2D = Me.ToRectangle2D
            ' Runs from the (X1, Y1) corner to the opposite corner of that unrotated box.
            Return New cLine2D(aR.X1, aR.Y1, aR.GetX2, aR.GetY2)
        End Function

        Public Sub FromBounds2D(ByVal inBounds As sBounds2D)
            ' The centre is set to the bounds' minimum plus half their size, so an unrotated
            ' rectangle exactly fills the bounds.
            X0 = inBounds.MinX + inBounds.Width / 2
            Y0 = inBounds.MinY + inBounds.Height / 2

            Width = inBounds.Width
            Height = inBounds.Height

            GenerateMesh()
        End Sub


    End Class

End Namespace
