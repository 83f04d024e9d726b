Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Forms


Namespace Gr2D


''' <summary>
''' cGraphicObject is the base class for graphic, drawable objects
'''   
''' </summary>
''' <remarks>
'''   The object may be cloned (Clone()).  If the object is to be translated or rotated to a new location two transformations are available:
'''   -  TransformsLocal transforms the object about the local origin and rotates about it's local Z-Axis
'''   -  TransformsGlobal transforms/rotates the object about the global origin and also about the global z-axis
'''
''' </remarks>
<ZENLELIXCommon.cClassIDAttribute("1f5a0325-aa3d-4ea4-95bf-86c742a5f5ff")> <TypeConverter(GetType(cGraphicObject.PropertyNameSorter))> Partial Public Class cGraphicObject
    Inherits cBaseObject
    Private myVisible As Boolean
    Private mySelected As Boolean
    Private mySelectable As Boolean
    Private mySizeable As Boolean
    Private myMoveable As Boolean
    Private myDeletable As Boolean
    Private myShowNodes As Boolean
    Private myShowCaption As Boolean
    Private myShowConstruction As Boolean
    Private myShowDimensions As Boolean
    Private myGhost As Boolean
    Private myZOrder As Integer
    Private myLevelID As String
    Private myDispTag As String
    ''' <summary>
    ''' ProjectedBounds, SelectInRectangle and GetAnchorPoint all read these bounds. Selection and
    ''' anchoring follow the bounds only as well as they are kept current.
    ''' </summary>
    Private myBounds As sBounds2D
    Private myAnchorPoint As BoxAlignTypes
    Private myRotationOffsetX As Double
    Private myRotationOffsetY As Double
    ''' <summary>
    ''' The Selected setter and OnMouseHover both read this collection.
    ''' </summary>
    Private mySizingHandles As cGRSizingHandles
    Private myImages As cGrEntImages
    Private myDrawObjMode As GraphicObjectsDrawModes
    Private myUseFixedBounds As Boolean
    Private myDescTarget As Windows.Forms.Control
    Private myImageTarget As Windows.Forms.Control
    Private WithEvents myPropGrid As Windows.Forms.DataGridView
    Protected myDrawProps As sDrawProperties 'user can set these properties or read them after drawing
    Protected myTextProps As sTextProperties
    Protected myTransHistory As sTransformSequence
    ''' <summary>
    ''' These are the values that drawing applies. The Move, Scale and Rotate methods change them
    ''' and also record each step in myTransHistory.
    ''' </summary>
    Protected myTransGlobal As sTransforms2D 'these arrays permit the object to be transformed at draw time
    Protected myTransLocal As sTransforms2D

    ''' <summary>
    ''' outResetView is passed through to handlers. In this class the event is raised only through
    ''' OnGraphicsRefreshNeeded.
    ''' </summary>
    Public Event GraphicRefreshNeeded(ByVal outResetView As Boolean)
    Public Sub New()
        Me.New(True)
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim NewObject As Boolean = True
        ' A source that is Nothing or not a cGraphicObject gives a fresh object with the defaults
        ' below.
        If Not value Is Nothing Then
            Dim d0 As cGraphicObject = TryCast(value, cGraphicObject)
            If d0 IsNot Nothing Then
                NewObject = False
                Me.Alive = d0.Alive
                Me.myVisible = d0.myVisible
                Me.mySelected = d0.mySelected
                Me.mySelectable = d0.mySelectable
                Me.mySizeable = d0.mySizeable
                Me.myMoveable = d0.myMoveable
                Me.myDeletable = d0.myDeletable
                Me.myShowNodes = d0.myShowNodes
                Me.myShowCaption = d0.myShowCaption
                Me.myShowConstruction = d0.myShowConstruction
                Me.myShowDimensions = d0.myShowDimensions
                Me.myGhost = d0.myGhost
                Me.myZOrder = d0.myZOrder
                Me.myLevelID = d0.myLevelID
                Me.myDispTag = d0.myDispTag
                Me.myBounds = d0.myBounds.Clone
                Me.myAnchorPoint = d0.myAnchorPoint
                Me.myRotationOffsetX = d0.myRotationOffsetX
                Me.myRotationOffsetY = d0.myRotationOffsetY
                ' When the source has no sizing handles, the copy has none either. The Selected
                ' setter and OnMouseHover then have none to use.
                If Not d0.mySizingHandles Is Nothing Then Me.mySizingHandles = d0.mySizingHandles.Clone
                If Not d0.myImages Is Nothing Then Me.myImages = CType(d0.myImages.Clone(), cGrEntImages)
                Me.myDrawObjMode = d0.myDrawObjMode
                Me.myUseFixedBounds = d0.myUseFixedBounds
                ' The form controls and the property grid are shared with the source, not
                ' duplicated. Both objects write to the same controls.
                Me.myDescTarget = d0.myDescTarget
                Me.myImageTarget = d0.myImageTarget
                Me.myPropGrid = d0.myPropGrid
                Me.myDrawProps = d0.myDrawProps.Clone
                Me.myTextProps = d0.myTextProps.Clone
                Me.myTransHistory = d0.myTransHistory.Clone
                Me.myTransGlobal = d0.myTransGlobal.Clone
                Me.myTransLocal = d0.myTransLocal.Clone
            End If
        End If
        ' Fields not set here keep their type defaults: ZOrder 0, no level or tag, and
        ' ShowConstruction and ShowDimensions False. A ZOrder of 0 is what makes the collection's
        ' Add assign one.
        If NewObject Then
            Me.mySizingHandles = New cGRSizingHandles
            Me.myImages = New cGrEntImages
            Me.Alive = True
            Me.myVisible = True
            Me.mySelected = False
            Me.mySelectable = True
            Me.mySizeable = True
            Me.myDeletable = True
            Me.myMoveable = True
            Me.myGhost = False 'set to True to not draw this object
            Me.myShowNodes = False
            Me.myShowCaption = False
            Me.myDrawObjMode = GraphicObjectsDrawModes.DefaultBehaviour
        End If
    End Sub

    ''' <summary>
    ''' This always builds a cGraphicObject, never a derived type. A derived class must override
    ''' Clone if its copies are to keep their own type and fields.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Dim myClone As New cGraphicObject(Me)
        Return myClone
    End Function

#Region "Properties"
    ''' <summary>
    ''' Gets or sets whether this object is selected
    ''' </summary>
    <Browsable(False)> Public Overridable Property Selected() As Boolean
        Get
            Return mySelected
        End Get
        Set(ByVal isSelected As Boolean)
            ' Deselecting also deselects every sizing handle, so that no handle stays active on an
            ' unselected object. Selecting leaves the handles as they are. Both paths require
            ' mySizingHandles to be set.
            mySelected = isSelected
            If Not mySelected Then
                For i As Integer = 0 To mySizingHandles.Count - 1
                    mySizingHandles(i).Selected = False
                Next
            End If
        End Set
    End Property
    <Browsable(False)> Public Overridable Property DrawObjectMode() As GraphicObjectsDrawModes
        Get
            Return myDrawObjMode
        End Get
        Set(ByVal inDrawMode As GraphicObjectsDrawModes)
            myDrawObjMode = inDrawMode
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this object is selectable
    ''' </summary>
    <Browsable(False)> Public Overridable Property Selectable() As Boolean
        Get
            Return mySelectable
        End Get
        Set(ByVal value As Boolean)
            mySelectable = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this object can have varying sizing properties
    ''' </summary>
    <Browsable(False)> Public Overridable Property Sizeable() As Boolean
        Get
            Return mySizeable
        End Get
        Set(ByVal value As Boolean)
            mySizeable = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this obect is allowed to be deleted
    ''' </summary>
    <Browsable(False)> Public Overridable Property Deletable() As Boolean
        Get
            Return myDeletable
        End Get
        Set(ByVal value As Boolean)
            myDeletable = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this object should be visible
    ''' </summary>
    <Browsable(False)> Public Overridable Property Visible() As Boolean
        Get
            Return myVisible
        End Get
        Set(ByVal isVisible As Boolean)
            myVisible = isVisible
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this collection entity is allowed to be moved 
    ''' </summary>
    <Browsable(False)> Public Overridable Property Moveable() As Boolean
        Get
            Return myMoveable
        End Get
        Set(ByVal value As Boolean)
            myMoveable = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether node arrows and anchor points should be visible when this object is selected
    ''' </summary>
    <Browsable(False)> Public Overridable Property ShowNodes() As Boolean
        Get
            Return myShowNodes
        End Get
        Set(ByVal isVisible As Boolean)
            myShowNodes = isVisible
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this object should have any name caption
    ''' </summary>
    <Browsable(False)> Public Overridable Property ShowCaption() As Boolean
        Get
            Return myShowCaption
        End Get
        Set(ByVal isVisible As Boolean)
            myShowCaption = isVisible
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether dimensions are to be shown for this object
    ''' </summary>
    <Browsable(False)> Public Overridable Property ShowDimensions() As Boolean
        Get
            Return myShowDimensions
        End Get
        Set(ByVal isVisible As Boolean)
            myShowDimensions = isVisible
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the short name for this object, which may not be unique and has no meaning besides identifying the object for caption purposes
    ''' </summary>
    <Browsable(False)> Public Overridable Property DisplayTag() As String
        Get
            Return myDispTag
        End Get
        Set(ByVal value As String)
            myDispTag = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the name of the assigned level of this object to be displayed; depends on how the calling procedure treats the level name
    ''' </summary>
    <Browsable(False)> Public Overridable Property LevelID() As String
        Get
            Return myLevelID
        End Get
        Set(ByVal value As String)
            myLevelID = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether this object should be erased from drawing rather than drawed
    ''' </summary>
    <Browsable(False)> Public Overridable Property Ghost() As Boolean
        Get
            Return myGhost
        End Get
        Set(ByVal value As Boolean)
            myGhost = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the drawing properties that control filL, line etc. of this object
    ''' </summary>
    <Browsable(False)> Public Overridable Property DrawProperties() As sDrawProperties
        Get
            Return myDrawProps
        End Get
        Set(ByVal inProps As sDrawProperties)
            myDrawProps = inProps
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the text properties of this object, if it has a label or caption
    ''' </summary>
    <Browsable(False)> Public Overridable Property TextProperties() As sTextProperties
        Get
            Return myTextProps
        End Get
        Set(ByVal inTextProperties As sTextProperties)
            myTextProps = inTextProperties
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the maximim bounds of this object as transformed to global coordinates
    ''' </summary>
    <Browsable(False)> Public Overridable Property ProjectedBounds() As sBounds2D
        Get
            Return myBounds
        End Get
        Set(ByVal inBounds As sBounds2D)
            myBounds = inBounds
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the property grid this object is to be displayed in
    ''' </summary>
    <Browsable(False)> Public Overridable Property PropertyGrid() As Windows.Forms.DataGridView
        Get
            Return myPropGrid
        End Get
        Set(ByVal inGrid As DataGridView)
            myPropGrid = inGrid
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the form item to write description info to
    ''' </summary>
    <Browsable(False)> Public Overridable Property DescriptionLabel() As Windows.Forms.Control
        Get
            Return myDescTarget
        End Get
        Set(ByVal inTarget As Windows.Forms.Control)
            myDescTarget = inTarget
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the form item to write image graphics to
    ''' </summary>
    <Browsable(False)> Public Overridable Property ImageTarget() As Windows.Forms.Control
        Get
            Return myImageTarget
        End Get
        Set(ByVal inTarget As Windows.Forms.Control)
            myImageTarget = inTarget
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the global transformations for drawing
    ''' </summary>
    <Browsable(False)> Public Property TransformsGlobal() As sTransforms2D
        Get
            Return myTransGlobal
        End Get
        Set(ByVal inTrans As sTransforms2D)
            myTransGlobal = inTrans
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the local transformations for drawing
    ''' </summary>
    <Browsable(False)> Public Property TransformsLocal() As sTransforms2D
        Get
            Return myTransLocal
        End Get
        Set(ByVal inTrans As sTransforms2D)
            myTransLocal = inTrans
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether to show assigned construction lines in a cls results view
    ''' </summary>
    <Browsable(False)> Public Property ShowConstruction() As Boolean
        Get
            Return myShowConstruction
        End Get
        Set(ByVal inShow As Boolean)
            myShowConstruction = inShow
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the color of this object's line
    ''' </summary>
    <Browsable(False)> Public Property LineColor() As System.Drawing.Color
        Get
            Return myDrawProps.LineColor
        End Get
        Set(ByVal inColor As System.Drawing.Color)
            ' This writes into myDrawProps, so it is the same value as DrawProperties.LineColor.
            myDrawProps.LineColor = inColor
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the width of this object's line
    ''' </summary>
    <Browsable(False)> Public Property LineWidth() As Double
        Get
            Return myDrawProps.LineWidth
        End Get
        Set(ByVal value As Double)
            myDrawProps.LineWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the dash style of this object's line
    ''' </summary>
    <Browsable(False)> Public Property LineStyle() As System.Drawing.Drawing2D.DashStyle
        Get
            Return myDrawProps.LineStyle
        End Get
        Set(ByVal style As System.Drawing.Drawing2D.DashStyle)
            myDrawProps.LineStyle = style
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the object's base fill color
    ''' </summary>
    <Browsable(False)> Public Property FillColor() As System.Drawing.Color
        Get
            Return myDrawProps.FillColor1
        End Get
        Set(ByVal inColor As System.Drawing.Color)
            ' The base fill colour is FillColor1 in the drawing properties.
            myDrawProps.FillColor1 = inColor
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether the object's borders are outlined (true) or not (false)
    ''' </summary>
    <Browsable(False)> Public Property OutLined() As Boolean
        Get
            Return myDrawProps.Outlined
        End Get
        Set(ByVal inoL As Boolean)
            myDrawProps.Outlined = inoL
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether the object's borders are filled (true) or not (false)
    ''' </summary>
    <Browsable(False)> Public Property Filled() As Boolean
        Get
            Return myDrawProps.Filled
        End Get
        Set(ByVal inFill As Boolean)
            myDrawProps.Filled = inFill
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the assigned order in which to draw this object
    ''' </summary>
    <Browsable(False)> Public Property ZOrder() As Integer
        Get
            Return myZOrder
        End Get
        Set(ByVal value As Integer)
            myZOrder = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the current maximim bounds of this object
    ''' </summary>
    <Browsable(False)> Public Property DrawnBounds() As sBounds2D
        Get
            Return Nothing
        End Get
        Set(ByVal inBounds As sBounds2D)

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the object sizing handles that define modification of this object
    ''' </summary>
    <Browsable(False)> Public Property SizingHandles() As cGRSizingHandles
        Get
            Return mySizingHandles
        End Get
        Set(ByVal inHandles As cGRSizingHandles)
            mySizingHandles = inHandles
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the images that represent and/or label this object
    ''' </summary>
    <Browsable(False)> Public Property Images() As cGrEntImages
        Get
            Return myImages
        End Get
        Set(ByVal value As cGrEntImages)
            myImages = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether the project bounds of this object is used instead of the global and local translations
    ''' </summary>
    <Browsable(False)> Public Property UseFixedBounds() As Boolean
        Get
            Return myUseFixedBounds
        End Get
        Set(ByVal infixed As Boolean)
            myUseFixedBounds = infixed
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the initial anchor point; that point on this object to be clicked when changing it's position
    ''' </summary>
    <Browsable(False)> Public Property AnchorPoint() As BoxAlignTypes
        Get
            Return myAnchorPoint
        End Get
        Set(ByVal inAnchor As BoxAlignTypes)
            myAnchorPoint = inAnchor
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the offset distance in the local x dimension when calculating a rotation about the local z-axis
    ''' </summary>
    <Browsable(False)> Public Property RotationOffsetX() As Double
        Get
            Return myRotationOffsetX
        End Get
        Set(ByVal inoffX As Double)
            myRotationOffsetX = inoffX
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the offset distance in the local y dimension when calculating a rotation about the local z-axis
    ''' </summary>
    <Browsable(False)> Public Property RotationOffsetY() As Double
        Get
            Return myRotationOffsetY
        End Get
        Set(ByVal inoffX As Double)
            myRotationOffsetY = inoffX
        End Set
    End Property
#End Region

#Region "Methods"
    'this method is crucial to this object, for all derived classes as well
    Public Overridable Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        'all classes derived from cGraphicObject will need there own Draw2D procedure
    End Sub
    Public Overridable Function DrawImage(ByVal inPaper As System.Drawing.Graphics, ByVal inImageIndex As Integer) As Boolean
        Dim outIsHit As Boolean
        Dim pt As New PointF(0.0F, 0.0F)
        ' An index past the last image draws nothing.
        If inImageIndex <= myImages.Count - 1 Then
            'draw the image that is whithin images;  the image is assumed to be aligned in the upper left of the object bounds
            Dim imgi As Image = myImages.Item(inImageIndex).Image
            If imgi IsNot Nothing Then
                ' The image is drawn at (0,0) of inPaper. Any placement must come from the
                ' transform already set on the Graphics object.
                inPaper.DrawImage(imgi, pt)
            End If
        End If
        Return outIsHit
    End Function
    ''' <summary>
    ''' Responds to a mouse down followings a user click on the draw surface
    ''' </summary>
    ''' <param name="inArgs"></param>
    ''' <param name="inDrawMode"></param>
    ''' <remarks></remarks>
    Public Overridable Sub OnMouseDown(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

    End Sub
    ''' <summary>
    ''' Responds to a mouse move event on the drawing surface, especially transforming this object and any selected handles
    ''' </summary>
    ''' <param name="inArgs"></param>
    ''' <param name="inDrawMode"></param>
    ''' <remarks></remarks>
    Public Overridable Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

    End Sub
    ''' <summary>
    ''' Responds to a mouse up event on the drawing surface
    ''' </summary>
    ''' <param name="inArgs"></param>
    ''' <param name="inDrawMode"></param>
    ''' <remarks></remarks>
    Public Overridable Sub OnMouseUp(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

    End Sub
    ''' <summary>
    ''' Responds to a double click on the draw surface
    ''' </summary>
    ''' <param name="inArgs"></param>
    ''' <param name="inDrawMode"></param>
    ''' <remarks></remarks>
    Public Overridable Sub OnDoubleClick(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

    End Sub
    ''' <summary>
    ''' Notifies any selected this object when hover occurs
    ''' </summary>
    ''' <param name="inArgs"></param>
    ''' <param name="inDrawMode"></param>
    ''' <remarks></remarks>
    Public Overridable Sub OnMouseHover(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        ' Hover is handled only for objects that are already selected. A hit on a visible sizing
        ' handle takes precedence over a hit on the object body.
        If Selected Then
            Try
                If SizingHandles.IsAnyVisible And Sizeable Then
                    ' A handle is tried first. When SelectedIndex stays below 0, no handle lies
                    ' under the pointer and the body hit test decides the cursor.
                    SizingHandles.SelectAtPoint(inArgs.X, inArgs.Y)
                    Dim lSelIndex As Integer = SizingHandles.SelectedIndex
                    If lSelIndex >= 0 Then
                        SizingHandles(lSelIndex).OnMouseHover(inArgs, inDrawMode)
                    Else
                        If SelectAtPoint(inArgs.X, inArgs.Y) Then
                            If Moveable Then
                                inArgs.Viewer.SetCursorType(GrCursorTypes.MoveXY)
                            Else
                                inArgs.Viewer.SetCursorType(GrCursorTypes.NotMoveable)
                            End If
                        Else
                            ' Previous restores the cursor from before the pointer entered the
                            ' object.
                            inArgs.Viewer.SetCursorType(GrCursorTypes.Previous)
                        End If
                    End If
                Else
                    If SelectAtPoint(inArgs.X, inArgs.Y) Then
                        If Moveable Then
                            inArgs.Viewer.SetCursorType(GrCursorTypes.MoveXY)
                        Else
                            inArgs.Viewer.SetCursorType(GrCursorTypes.NotMoveable)
                        End If
                    Else
                        inArgs.Viewer.SetCursorType(GrCursorTypes.Previous)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the global translation of this object with respect to the global coordinate system
    ''' </summary>
    ''' <param name="inDx">Global translation scalar in the x dimension</param>
    ''' <param name="inDy">Global translation scalar in the y dimension</param>
    ''' <param name="inRz">Global rotation scalar</param>
    ''' <param name="inSx">Global scale factor in the x dimension</param>
    ''' <param name="inSy">Global scale factor in the y dimension</param>
    ''' <remarks>Rotation /Local + Rotation/Global = Visible Rotation.  Therefore, only one may be used to rotate the object (preferably global).  If Rz is used, then the image is flipped/inverted, leaving one degree of freedom in Rz</remarks>
    Public Overloads Sub SetTransformsGlobal(ByVal inDx As Double, ByVal inDy As Double, ByVal inRz As Double, ByVal inSx As Double, ByVal inSy As Double)
        ' This overwrites all five global values outright and adds no step to myTransHistory.
        ' Move, Scale and RotateZ, by contrast, accumulate and record.
        myTransGlobal.Dx = inDx
        myTransGlobal.Dy = inDy
        myTransGlobal.Rz = inRz
        myTransGlobal.Sx = inSx
        myTransGlobal.Sy = inSy
    End Sub
    ''' <summary>
    ''' Sets the local translation of this object with respect to the local coordinate system
    ''' </summary>
    ''' <remarks>Rotation /Local + Rotation/Global = Visible Rotation.  Therefore, only one may be used to rotate the object (preferably local).  If Rz is used, then the image is flipped/inverted, leaving one degree of freedom in Rz</remarks>
    Public Overloads Sub SetTransformsLocal(ByVal inDx As Double, ByVal inDy As Double, ByVal inRz As Double, ByVal inSx As Double, ByVal inSy As Double)
        ' This overwrites the local values outright and records nothing in myTransHistory. The
        ' incremental local methods below both accumulate and record.
        myTransLocal.Dx = inDx
        myTransLocal.Dy = inDy
        myTransLocal.Rz = inRz
        myTransLocal.Sx = inSx
        myTransLocal.Sy = inSy
    End Sub
    ''' <summary>
    ''' Fits the maximum bounds of this object within the inputted rectangle; typically called after a new scale request
    ''' </summary>
    ''' <param name="inRect">Rectangle to fit the object within</param>
    ''' <param name="LockAspect">When true, always keeps the aspect ratio of the object fixed while maximizing, based on the smaller dimensional fit</param>
    ''' <remarks></remarks>
    Public Overridable Sub FitInRectangle(ByVal inRect As cRectangle2D, Optional ByVal LockAspect As Boolean = True)
        'This method is designed to scale an object in a specified view window
        '  Either the magnitude in the x or y direction is used to control the scaling
        '  of the object in both the x and y directions, as well as for the outlined opening
    End Sub
    ''' <summary>
    ''' Alters the rotation and scale of this object so that it lies along the input line segment
    ''' </summary>
    ''' <param name="inX1">First x coordinate of the input line</param>
    ''' <param name="inY1">First y coordinate of the input line</param>
    ''' <param name="inX2">second x coordinate of the input line</param>
    ''' <param name="inY2">Second y coordinate of the input line</param>
    ''' <param name="LockAspect">When true the magnitude and orientation the scale parameters are not optimized</param>
    ''' <remarks>The base objects transformation history is initially overwritten by these added transformations</remarks>
    Public Overridable Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)

    End Sub
    ''' <summary>
    ''' Used by the graph View to update the size of this object based on a sizing command (double click, shift-click or click-drag) issued each time the mouse moves
    ''' </summary>
    ''' <param name="inPath">List of points clicked by the user in the graphic view</param>
    ''' <remarks>If inPath contains 2 or more points the rotation and scale parameters are affected not the location.  If only a single point is inputted then only the translation parameters are optimized.</remarks>
    Public Overridable Sub SizeByMousePoints(ByVal inPath As sPath2D)
        'used by sizing routine to up date a sized object
    End Sub
    ''' <summary>
    ''' Scales an object's Local and Global Scales so that it fits precisely within the inputted rectangle
    ''' </summary>
    ''' <param name="inRect">Rectangle for this object to fit into</param>
    ''' <param name="KeepAspectRatio">If True aspect ratio is preserved by selecting a common scale factor based on the worst case fit in both the x and y dimensions</param>
    ''' <remarks></remarks>
    Public Overridable Sub ScaleToFitRectangle(ByVal inRect As cRectangle2D, Optional ByVal KeepAspectRatio As Boolean = True)

    End Sub
    ''' <summary>
    ''' Maintains a list of all transformation applied to this object
    ''' </summary>
    <Browsable(False)> Public Overridable Property TransformHistory() As sTransformSequence
        Get
            Return myTransHistory
        End Get
        Set(ByVal value As sTransformSequence)
            myTransHistory = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the local and global rotation about the local z-axis of this object so that it's current orientation matches or is the mirror reflection of the inputted line segment
    ''' </summary>
    ''' <param name="inLine">Mirror or reflection line to optimize the orientation to</param>
    ''' <remarks></remarks>
    Public Overridable Sub MirrorAboutLine(ByVal inLine As cLine2D)

    End Sub
    ''' <summary>
    ''' Records a global mirror of this object about the y-axis in its transformation history
    ''' </summary>
    Public Overridable Sub MirrorXGlobal()
        ' This only records a history step, with the x flag set. myTransGlobal and myTransLocal
        ' are not changed.
        myTransHistory.AddStep("Mirror", "Global", 1, 0, 0)

    End Sub
    ''' <summary>
    ''' Records a global mirror of this object about the x-axis in its transformation history
    ''' </summary>
    Public Overridable Sub MirrorYGlobal()
        ' The y flag is set and the x flag is 0. Only the history changes.
        myTransHistory.AddStep("Mirror", "Global", 0, 1, 0)

    End Sub
    ''' <summary>
    ''' Records a local mirror of this object about the y-axis in its transformation history
    ''' </summary>
    Public Overridable Sub MirrorXLocal()
        ' This is the local counterpart of MirrorXGlobal. It records a step and changes no
        ' transform.
        myTransHistory.AddStep("Mirror", "Local", 1, 0, 0)
    End Sub
    ''' <summary>
    ''' Records a local mirror of this object about the x-axis in its transformation history
    ''' </summary>
    Public Overridable Sub MirrorYLocal()
        ' This records a local y mirror step only.
        myTransHistory.AddStep("Mirror", "Local", 0, 1, 0)
    End Sub
    ''' <summary>
    ''' Rotates this object in the local coordinates the inputed angle greater than it's current local angle
    ''' </summary>
    ''' <param name="Angle">New increment in the local z-axis rotation</param>
    ''' <remarks></remarks>
    Public Overridable Sub RotateZLocal(ByVal Angle As Double)
        ' The angle is stored in the first history slot here, but RotateZ stores it in the third.
        ' Anything reading the history must check the scope to find the angle. Both methods add
        ' the angle to the local and the global Rz alike.
        myTransHistory.AddStep("Rotate", "Local", Angle, 0, 0)
        myTransLocal.Rz += Angle
        myTransGlobal.Rz += Angle
    End Sub
    ''' <summary>
    ''' Multiplies this object's x and y local scales by the inputted x and y scale factors
    ''' </summary>
    ''' <param name="Sx">Local scale factor to multiply the local x scale by</param>
    ''' <param name="Sy">Local scale factor to multiply the local y scale by</param>
    ''' <param name="Sz"> Local scale factor to multiply the local z scale by (not valid if object is defined in 2D Space)</param>
    ''' <remarks></remarks>
    Public Overridable Sub ScaleLocal(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        ' Scales multiply. A local Sx of 1 scaled by 2 and then by 1.5 becomes 3. A factor of 0
        ' collapses the scale, and no later scale can bring it back. Sz is recorded but applied
        ' nowhere, because there is no z scale.
        myTransHistory.AddStep("Scale", "Local", Sx, Sy, Sz)
        myTransLocal.Sx *= Sx : myTransLocal.Sy *= Sy
    End Sub
    ''' <summary>
    ''' Adds the inputted x and y local translation factors to this object's current local location
    ''' </summary>
    ''' <param name="Dx">Local translation in the x direction to be added</param>
    ''' <param name="Dy">Local translation in the y direction to be added</param>
    ''' <remarks></remarks>
    Public Overridable Sub MoveLocal(ByVal Dx As Double, ByVal Dy As Double)
        myTransHistory.AddStep("Move", "Local", Dx, Dy, 0)
        ' Local moves add onto the current local offset. The history step records 0 for z.
        myTransLocal.Dx += Dx : myTransLocal.Dy += Dy
    End Sub
    ''' <summary>
    ''' Rotates the object in Degrees an angle greater than the orientationof it's previous global and local rotations
    ''' </summary>
    ''' <param name="Angle"></param>
    ''' <remarks></remarks>
    Public Overridable Sub RotateZ(ByVal Angle As Double)
        ' The angle goes into the third history slot. RotateZLocal stores it in the first.
        myTransHistory.AddStep("Rotate", "Global", 0, 0, Angle)
        myTransLocal.Rz += Angle
        myTransGlobal.Rz += Angle
    End Sub
    ''' <summary>
    ''' Multiplies this object's x and y Global scales by the inputted scale factors
    ''' </summary>
    ''' <param name="Sx">Global scale factor to multiply the Global x scale by</param>
    ''' <param name="Sy">Global scale factor to multiply the Global y scale by</param>
    ''' <param name="Sz">Global scale factor to multiply the Global z scale by (valid only in 3D space)</param>
    ''' <remarks></remarks>
    Public Overridable Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        myTransHistory.AddStep("Scale", "Global", Sx, Sy, Sz)
        ' Global scales multiply in the same way as the local ones. A factor of 0 cannot be undone
        ' by later scaling.
        myTransGlobal.Sx *= Sx : myTransGlobal.Sy *= Sy
    End Sub
    ''' <summary>
    ''' Adds the inputted x and y Global translation factors to this object's current Global location
    ''' </summary>
    ''' <param name="Dx">Global translation in the x direction to be added</param>
    ''' <param name="Dy">Global translation in the y direction to be added</param>
    ''' <param name="inDz">Global translation in the z direction to be added</param>
    ''' <remarks></remarks>
    Public Overridable Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal inDz As Double)
        myTransHistory.AddStep("Move", "Global", Dx, Dy, inDz)
        ' inDz goes into the history only; the global transform has no z translation. Repeated
        ' moves add up, so moving by (2,3) and then by (-1,1) leaves Dx=1 and Dy=4.
        myTransGlobal.Dx += Dx : myTransGlobal.Dy += Dy
    End Sub
    ''' <summary>
    ''' Moves the sizing handle by the input distance in local x and y values
    ''' </summary>
    ''' <param name="inIndex"></param>
    ''' <param name="Dx"></param>
    ''' <param name="Dy"></param>
    ''' <remarks>The Handle indexed by inIndex is translated by the local translation and rotation factors for the object, which is then used to update the object</remarks>
    Public Overridable Sub MoveHandle(ByVal inIndex As Integer, ByVal Dx As Double, ByVal Dy As Double)

    End Sub
    ''' <summary>
    ''' Moves the sizing handle to the  local x and y values
    ''' </summary>
    ''' <param name="inIndex"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <remarks>The Handle indexed by inIndex is translated to the reverse local coordinates using the local translation and rotation factors for the object, which is then used to update the object</remarks>
    Public Overridable Sub MoveHandleTo(ByVal inIndex As Integer, ByVal X As Double, ByVal Y As Double)

    End Sub
    ''' <summary>
    ''' Returns the current sizing handle parameters of this object in order to define this object's properties
    ''' </summary>
    ''' <returns>A list of coordinates (x, y) defining the current position of each sizing handle associated with this object, in global coordinates, sorted by increasing sizing handle index starting at 0</returns>
    ''' <remarks>Use this method to prepare a list of objects which a form can use to take input from the user and then pass this list to SetSizeParameters method found below</remarks>
    Public Overridable Function GetSizeParameters() As List(Of Object)

    End Function
    ''' <summary>
    ''' Sets the matching sizing handles of this object based on the inputted objects
    ''' </summary>
    ''' <param name="inObjects">A list of numbers such that the ith number corresponds to the  pairs of  x and y coordinates (in total 2i+1 and 2i+2 entries in the list of numbers you provide) of the ith sizing handle</param>
    ''' <returns>FALSE is returned if the number input is not sufficient</returns>
    ''' <remarks>Typically objects returned from GetSizeParameters (above) is modified somehow by the user (in a dialog form) and then submitted to the sizing method</remarks>
    Public Overridable Function SetSizeParameters(ByVal inObjects As List(Of Object)) As Boolean
        ' Base objects accept no size parameters and always report failure.
        Return False
    End Function
    ''' <summary>
    ''' Selects this object if any part of it intersects with the inputted x-y coordinate
    ''' </summary>
    ''' <param name="inX">Coordinate in the global x-dimension used to test for a "hit"</param>
    ''' <param name="inY">Coordinate in the global y-dimension used to test for a "hit"</param>
    ''' <returns>TRUE is returned if the object is hit and then selected, otherwise FALSE is returned</returns>
    ''' <remarks>Note that the "Selected" property of this object will be set to TRUE whenever the point is "hit" on the object.  Therefore, it is best to turn off the selected status of all objects before using this method</remarks>
    Public Overridable Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

    End Function
    ''' <summary>
    ''' Selects this object if its bounds lie fully within the inputted rectangular region
    ''' </summary>
    ''' <param name="inX1">First point in the global x-dimension defining the inputted rectangular region</param>
    ''' <param name="inY1">First point in the global y-dimension defining the inputted rectangular region</param>
    ''' <param name="inX2">Second point in the global x-dimension defining the inputted rectangular region</param>
    ''' <param name="inY2">Second point in the global y-dimension defining the inputted rectangular region</param>
    ''' <returns>TRUE is returned otherwise FALSE</returns>
    ''' <remarks>Note that the "Selected" property of this object will be set to TRUE when the object is fully enclosed by the rectangular region.  Therefore, it is best to turn off the selected status of all objects before using this method</remarks>
    Public Overridable Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        ' When the object is not selectable or not enclosed, the function falls through and
        ' returns False. Selected is never cleared here, so earlier selections remain.
        If Me.Selectable Then
            With myBounds
                ' The corners must be ordered, with (inX1, inY1) at the minimum and (inX2, inY2)
                ' at the maximum. Given the other way round, no object can ever be enclosed.
                ' Bounds touching the edges count as inside. For rectangle (0,0)-(10,10), bounds
                ' 2..8 are selected, but bounds -1..8 are not.
                If inX1 <= .MinX And inY1 <= .MinY And inX2 >= .MaxX And inY2 >= .MaxY Then
                    Me.Selected = True
                    Return True
                End If
            End With
        End If
    End Function
    ''' <summary>
    ''' Selects this object if the bounds of this object do not intersect with the inputted rectangular region
    ''' </summary>
    ''' <param name="inX1">First point in the global x-dimension defining the inputted rectangular region</param>
    ''' <param name="inY1">First point in the global y-dimension defining the inputted rectangular region</param>
    ''' <param name="inX2">Second point in the global x-dimension defining the inputted rectangular region</param>
    ''' <param name="inY2">Second point in the global y-dimension defining the inputted rectangular region</param>
    ''' <returns>TRUE is returned when the inputted point does not intersect the bounds of this object and the object is not currently selected (or Selected=TRUE), otherwise FALSE is returned
    ''' </returns>
    ''' <remarks>Note that the "Selected" property of this object will be set to TRUE whenever the point is "hit" on the object.  Therefore, it is best to turn off the selected status of all objects before using this method</remarks>
    Public Overridable Function SelectByRectangleReverse(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean

    End Function
    ''' <summary>
    ''' Moves the local origin of this object which is currently located at (0,0) in the global system to the local anchor specified by it's Anchor point property
    ''' </summary>
    ''' <remarks>This method moves the locations of the local nodes/edges to new coordinates, so that the Anchor point is positioned at the origin (0,0) of the global_ and locally->  Typically, the new locations of the object's edges are determined and the edges updated with the new locations.</remarks>
    Public Overridable Function MoveAnchorPointToOrigin() As FunctionResponse

    End Function
    ''' <summary>
    ''' Gets the location of project node factors that may be used to snap other graphic objects to
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>These points maybe related in a local, global or transformed relationship to the local origin of this object and typically represent critical points that are tied to other geometry</remarks>
    Public Overridable Function GetSnapPoints() As cPoints2D
        Return New cPoints2D(0)
    End Function
    ''' <summary>
    ''' Gets the location of project edges that may be used to snap other graphic objects to
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>These edges maybe related in a local, global or transformed relationship to the local origin of this object and typically represent critical edges that are tied to other geometry</remarks>
    Public Overridable Function GetSnapLines() As cLines2D
        Return New cLines2D(0)

    End Function
    ''' <summary>
    ''' Gets the current coordinates of the selected anchor point
    ''' </summary>
    Public Overridable Function GetAnchorPoint() As sPoint2D
        ' An anchor value not listed below returns this default point.
        Dim outPt As New sPoint2D
        ' Top maps to MaxY, so y increases upward here, unlike GDI screen coordinates. For bounds
        ' with x from 0 to 10 and y from 0 to 4, LeftTop gives (0,4) and RightBottom gives (10,0).
        With ProjectedBounds
            Select Case myAnchorPoint
                ' Several names share a point. Bottom and MiddleBottom give the same point, and so
                ' do Top and MiddleTop. Center, Middle and MiddleMiddle all give the box middle.
                Case BoxAlignTypes.Bottom, BoxAlignTypes.MiddleBottom
                    outPt = New sPoint2D(.MidX, .MinY)
                Case BoxAlignTypes.LeftBottom
                    outPt = New sPoint2D(.MinX, .MinY)
                Case BoxAlignTypes.RightBottom
                    outPt = New sPoint2D(.MaxX, .MinY)
                Case BoxAlignTypes.Center
                    outPt = New sPoint2D(.MidX, .MidY)
                Case BoxAlignTypes.Middle
                    outPt = New sPoint2D(.MidX, .MidY)
                Case BoxAlignTypes.LeftMiddle
                    outPt = New sPoint2D(.MinX, .MidY)
                Case BoxAlignTypes.MiddleMiddle
                    outPt = New sPoint2D(.MidX, .MidY)
                Case BoxAlignTypes.RightMiddle
                    outPt = New sPoint2D(.MaxX, .MidY)
                Case BoxAlignTypes.Top
                    outPt = New sPoint2D(.MidX, .MaxY)
                Case BoxAlignTypes.LeftTop
                    outPt = New sPoint2D(.MinX, .MaxY)
                Case BoxAlignTypes.MiddleTop
                    outPt = New sPoint2D(.MidX, .MaxY)
                Case BoxAlignTypes.RightTop
                    outPt = New sPoint2D(.MaxX, .MaxY)
            End Select
        End With
        Return outPt
    End Function
    ''' <summary>
    ''' Loads the property grid with items from the property editor for this object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function UpdateEditorGrid() As FunctionResponse

    End Function
    ''' <summary>
    ''' Update the charateristics of the underlying graphic object to match what you specified in editor grid 
    ''' </summary>
    Public Overridable Function UpdateFromEditorGrid() As FunctionResponse

    End Function
    ''' <summary>
    ''' Define any operations that occur immediately following an edit based on either the results of the editor grid or by some other means
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateAfterEdit()

    End Sub
    ''' <summary>
    ''' Writes the key factors of this object onto a text file so that it may be later reconstructed.
    ''' </summary>
    ''' <param name="inGRFile">Graphic file object to store this object on</param>
    ''' <remarks></remarks>
    Public Overridable Function WriteToGraphicFile(ByVal inGRFile As cGraphicFileWriter) As FunctionResponse

    End Function
    ''' <summary>
    ''' VB lets only the declaring class raise an event, so derived classes call this to request a
    ''' redraw.
    ''' </summary>
    Protected Sub OnGraphicsRefreshNeeded(ByVal inResetNeeded As Boolean)
        RaiseEvent GraphicRefreshNeeded(inResetNeeded)
    End Sub

#End Region
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

    End Class


    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                ' MyType returns cGraphicObject even when the attribute is placed on a member of a
                ' derived class.
                Return GetType(cGraphicObject)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphicObject)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphicObject)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphicObject)
            End Get
        End Property
    End Class
End Class
End Namespace
