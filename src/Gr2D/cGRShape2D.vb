' Groups a set of graphic entities into one shape that is moved, rotated, scaled, mirrored,
' selected and bounded as a unit. It does this by passing each operation on to every member of
' myEnts. Local rotation and mirroring first measure the combined bounding box of the members.
' They then shift each member so that the box's midpoint sits at the origin, apply the global
' operation, and shift the member back. Four hidden sizing handles are created at construction;
' hit testing checks them before the members, and mouse movement either drags the first two
' handles or moves the whole shape. Bounds combine the polygon collection with the entities.
Option Compare Text
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common


Namespace Gr2D
''' <summary>
''' Class for general block of graphic entities and associated methods.
''' </summary>
''' <remarks></remarks>
<cClassIDAttribute("9827c085-8114-4306-bafb-e5cf0be91824")> _
Public Class cGRShape2D
    Inherits cGraphicEntity

    ''' <summary>
    ''' Members that receive every transform, hit test and visibility change made on the shape.
    ''' </summary>
    Dim myEnts As cGraphicEntities
    Dim myMesh As cPolygons2D
    Dim myLins As cLines2D
    Dim myOLs As cPolygons2D
    Dim mySubShapes As cGrShapes2D 'own class

    Public Sub New()
        ClassName = "GRShape2D"
        myEnts = New cGraphicEntities
        mySubShapes = New cGrShapes2D
        ' The handles must exist before OnMouseMove looks up Item(0) and Item(1) by index.
        Call InitializeSizingHandles()
    End Sub

    ''' <summary>
    ''' Shadows hides the base version, so the constructor's call runs this one. It adds four
    ''' handles, all at (0,0) and sized from the application setting, then hides them, so
    ''' SizingHandles.IsAnyVisible stays False until something shows them.
    ''' </summary>
    Private Shadows Sub InitializeSizingHandles()
        SizingHandles.AddNew(0, 0, xApp.SizingHandleSize)
        SizingHandles.AddNew(0, 0, xApp.SizingHandleSize)
        SizingHandles.AddNew(0, 0, xApp.SizingHandleSize)
        SizingHandles.AddNew(0, 0, xApp.SizingHandleSize)
        Call SizingHandles.SetVisible(False)
    End Sub


    ''' <summary>
    ''' Stamps the polygon with this shape's IDName as its parent before adding it. It returns the
    ''' count after the add, which is the new polygon's index under the 1-based indexing that
    ''' UpdateBounds uses.
    ''' </summary>
    Public Function AddPolygon(ByVal inPg As cPolygon2D) As Integer
        inPg.ParentID = IDName
        myPgs.Add(inPg)
        Return myPgs.Count
    End Function
    'METHODS____________________________________________
    Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
        ' The base moves by the full delta, but members are moved only in X and Y, so Dz never
        ' reaches them.
        Call MyBase.Move(Dx, Dy, Dz)
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).Move(Dx, Dy, 0)
        Next
    End Sub

    ''' <summary>
    ''' Rotates every member about the global origin, not about the shape's own centre; RotateZLocal
    ''' does the centred version.
    ''' </summary>
    Public Overrides Sub RotateZ(ByVal Angle As Double)
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).RotateZ(Angle)
        Next
    End Sub

    Public Overrides Sub RotateZLocal(ByVal Angle As Double)
        'First find the cenroid.
        Dim BBx As New sBounds2D(0)
        For j As Integer = 0 To myEnts.Count - 1
            ' Each member widens BBx in turn, so after the loop the box encloses all members.
            myEnts.Item(j).UpdateBounds(BBx, True)
        Next
        Dim xC As Double = BBx.MidX
        Dim yC As Double = BBx.MidY
        'Now rotate each ent
        For j As Integer = 0 To myEnts.Count - 1
            ' Example: members spanning x 2..6 and y 1..3 give a centre of (4,2). Each member is
            ' shifted by (-4,-2), rotated about the origin, then shifted back, so the rotation
            ' pivots on (4,2).
            myEnts.Item(j).Move(-xC, -yC, 0)
            myEnts.Item(j).RotateZ(Angle)
            myEnts.Item(j).Move(xC, yC, 0)
        Next
    End Sub

    Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        For j As Integer = 0 To myEnts.Count - 1
            ' Members are scaled with their own Scale, with 0 passed in place of Sz.
            myEnts.Item(j).Scale(Sx, Sy, 0)
        Next
    End Sub
    ''' <summary>
    ''' Uses the same shift, transform and shift-back pattern as RotateZLocal, so the mirror axis
    ''' runs through the middle of the members' combined box rather than through the global axis.
    ''' </summary>
    Public Overrides Sub MirrorXLocal()
        'First find the cenroid.
        Dim BBx As New sBounds2D(0)
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).UpdateBounds(BBx, True)
        Next
        Dim xC As Double = BBx.MidX
        Dim yC As Double = BBx.MidY
        'Mirror each ent
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).Move(-xC, -yC, 0)
            myEnts.Item(j).MirrorXGlobal()
            myEnts.Item(j).Move(xC, yC, 0)
        Next
    End Sub
    ''' <summary>
    ''' Counterpart of MirrorXLocal for the other axis, pivoting on the same box midpoint.
    ''' </summary>
    Public Overrides Sub MirrorYLocal()
        'First find the cenroid.
        Dim BBx As New sBounds2D(0)
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).UpdateBounds(BBx, True)
        Next
        Dim xC As Double = BBx.MidX
        Dim yC As Double = BBx.MidY
        'Mirror each ent
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).Move(-xC, -yC, 0)
            myEnts.Item(j).MirrorYGlobal()
            myEnts.Item(j).Move(xC, yC, 0)
        Next
    End Sub

    ''' <summary>
    ''' Visible handles are tested first, and a hit on any of them selects the shape without testing
    ''' the members. Otherwise the first member that reports a hit selects the shape and ends the
    ''' search.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Selected = False
        Dim Found As Boolean
        If SizingHandles.IsAnyVisible Then
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If SizingHandles.IsAnySelected Then
            Selected = True
        Else
            For j As Integer = 0 To myEnts.Count - 1
                Found = myEnts.Item(j).SelectAtPoint(inX, inY)
                If Found Then
                    Selected = True
                    Exit For
                End If
            Next j
        End If
        ' Clears the member flags that the hit test set as a side effect, so only the shape itself
        ' stays marked as selected.
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).Selected = False
        Next
        Return Selected
    End Function
    ''' <summary>
    ''' Selects the shape only when every member reports being inside the rectangle; a single miss
    ''' returns False and leaves Selected as it was. With no members, 0 equals 0 and the shape
    ''' becomes selected.
    ''' </summary>
    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        Dim Cnt As Integer = myEnts.Count
        Dim CurCNt As Integer = 0
        For k As Integer = 0 To Cnt - 1
            If myEnts.Item(k).SelectInRectangle(inX1, inY1, inX2, inY2) Then
                CurCNt += 1
            End If
        Next
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).Selected = False
        Next
        If CurCNt = Cnt Then
            Selected = True
            Return Selected
        Else
            Return False
        End If

    End Function

    'PROPERTIES______________________________________________________________
    Public Property Entities As cGraphicEntities
        Get
            Return myEnts
        End Get
        Set(ByVal value As cGraphicEntities)
            myEnts = value
        End Set
    End Property
    Public Property Polygons As cPolygons2D
        Get
            Return myPgs
        End Get
        Set(ByVal value As cPolygons2D)
            myPgs = value
        End Set
    End Property

    ''' <summary>
    ''' Ghosting the shape hides every member, and un-ghosting shows them all again, whatever their
    ''' earlier visibility.
    ''' </summary>
    Public Overrides Property Ghost As Boolean
        Get
            Return MyBase.Ghost
        End Get
        Set(ByVal value As Boolean)
            MyBase.Ghost = value
            For j As Integer = 0 To myEnts.Count - 1
                myEnts.Item(j).Visible = Not value
            Next
        End Set
    End Property

    Public Overrides Property ProjectedBounds As sBounds2D
        Get
            ' Bounds are rebuilt from the members on every read, and the result is stored in the
            ' base property before it is returned.
            Dim bx1 As New sBounds2D(0)
            Call UpdateBounds(bx1, True)
            MyBase.ProjectedBounds = bx1
            Return bx1
        End Get
        Set(ByVal value As sBounds2D)
            MyBase.ProjectedBounds = value
        End Set
    End Property

    ''' <summary>
    ''' Widens inBound first with the polygons, indexed from 1, then with the entities, indexed from
    ''' 0. ReCompute is not forwarded, so members are called with their own default.
    ''' </summary>
    Public Overloads Sub UpdateBounds(ByRef inBound As sBounds2D, Optional ByVal ReCompute As Boolean = True)
        Dim Cnt As Integer = myPgs.Count
        For i As Integer = 1 To Cnt
            myPgs.Polygons(i).UpdateBounds(inBound)
        Next
        For j As Integer = 0 To myEnts.Count - 1
            myEnts.Item(j).UpdateBounds(inBound)
        Next
    End Sub
    'EVENT HANDLERS___________________________________________________________
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        Dim StillSizing As Boolean = False
        ' Only the first two of the four handles follow the pointer. While either is selected, it
        ' is placed at the pointer and the shape is not dragged.
        If SizingHandles.Item(0).Selected Then
            SizingHandles.Item(0).SetPosition(inArgs.X, inArgs.Y)
            StillSizing = True
        End If
        If SizingHandles.Item(1).Selected Then
            SizingHandles.Item(1).SetPosition(inArgs.X, inArgs.Y)
            StillSizing = True
        End If
        If Selected And Not StillSizing Then
            ' The offsets come from the mouse arguments relative to the anchor point's coordinates
            ' and go to Move, which shifts the base and every member.
            Dim dX As Double = inArgs.DeltaX(GetAnchorPoint.X)
            Dim dY As Double = inArgs.DeltaY(GetAnchorPoint.Y)
            Call Move(dX, dY, 0)
        End If
    End Sub
End Class

End Namespace
