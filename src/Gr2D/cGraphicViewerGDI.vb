Option Compare Text

#Region "Imports"

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.ZENLELIXCommon.cProgBar
Imports System.Drawing.Drawing2D
Imports System

Imports ZENLELIX.LorvoLix.UI
Imports System.Windows.Forms
#End Region

Namespace Gr2D
<cClassID("325e19ec-2398-4086-ba6d-f81b7b62ebd6")> _
Partial Public Class cGraphicViewerGDI

#Region "PicBox and KeyboardDataTextbox"

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this class follow whichever control is
    ''' assigned here. Assigning a new control detaches those handlers from the previous one and
    ''' attaches them to the new one.
    ''' </summary>
    Private WithEvents myPic As PictureBox

    Private WithEvents myTB As TextBox
#End Region

    'used for key down in drawing keeps focus in picbox
    Private myUseDrawTBs As Boolean 'to determine whether to use the drawing textboxes

    ''' <summary>
    ''' These drawing-entry textboxes and the forms below are also WithEvents. Their handlers
    ''' therefore move with each reassignment and stop firing when a field is set to Nothing.
    ''' </summary>
    Private WithEvents myTBX1Y1 As TextBox  'holds 2 different set of data(x1,y1:dx,dy) and (x2,y2;dx,a,d,z) depending on the cs coords chosen
    Private WithEvents myTBX2Y2 As TextBox
    Private WithEvents myTBDxDy As TextBox
    Private WithEvents myTBLenth As TextBox
    Private WithEvents myTBAngle As TextBox

    Private WithEvents myDrawDataForm As frmGRDrawControls

    Private WithEvents mySelListForm As frmGRSelectedList

    'for drawing
    Private myFocusTB As TextBox    'Store which textbox has the focus
    ''' <summary>
    ''' Unlike the textboxes, the comboboxes are not WithEvents, so no Handles clause can bind to
    ''' them. The viewer only keeps them for the host (ComboBox1, ComboBox2).
    ''' </summary>
    Private myComboBox1 As ComboBox 'combobox1 is used for temporary coordinate system
    Private myComboBox2 As ComboBox 'combobox2 is used for temporary angle system
    'end for drawing

    Protected myModel As cGraphicModel           'the cad model to view
    Private myPaper As Graphics     'the paper to draw on
    Private myPen As Pen            'the pen to use
    Private myBrush As Brush
    Private myImage As Bitmap       'hold the unzoomed image so zoom part of old images does not keep getting bigger and smaller
    ''' <summary>
    ''' Created by Initialize, screen sized, with myDoubleBuffer turned on.
    ''' </summary>
    Private myBM As Bitmap        'double buffering bitmap. Used if myDoubleBuffer is true in refresh view.
    Private myGrBM As Graphics    'double buffering graphic. Used if myDoubleBuffer is true in refresh view.
    Private myViewSettings As cViewSettings   'holds my zoom percentage and pan values and screen dimensions
    Private myPaperGrid As cPaperGrid      'holds the grid values
    Private myBackImage As Image
    Private myImageDrawOpts As sImageDrawOpts
    Private myShowGrid As Boolean
    Private myShowImage As Boolean
    Private myShowHover As Boolean = False
    Private myShowSelCords As Boolean = True       'to show coordinates while selecting objects
    Private myShowSnaps As Boolean = False          'to show coordinates while drawing
    Private mySnapGrid As Boolean           'actived grid snap settings
    Private mySnapPoints As Boolean         'activates node snap settings
    Private mySnapLineMids As Boolean       'activates midpoint snap while drawing lines requires search of myCLines2D for grid or myCpoints2D for other objects
    Private mySnapLines As Boolean          'activates the nearest point to a line snap while drawing lines
    Private mySnapIntersections As Boolean  'activates the nearest intersection for two lines
    Private mySnapNormals As Boolean        'activates the normal from the cursor to the nearest line
    Private mySnapParallels As Boolean      'activates the line along which the line being drawn is parallel
    Private mySnapAngles As Boolean         'activates the line at the given angle whose start point lies on another snap line
    Private mySnapLength As Double = 1.0    'to hold the snap length from the item chosen to the cursor while drawing.
    Private myDrawSnapPoint As Boolean      'flag to display snap location
    Private myDrawSnapLine As Boolean       'flag to display snap line
    Private myDrawSnapObject As Boolean     'Flag to draw snap object
    Private myDrawSnapParallel As Boolean   'flag to display parallel line
    Private myDrawSnapAngle As Boolean      'flag to display line along angle
    Private myDrawSnapExtend As Boolean     'flag to display the dotted extension of the snap line selected
    Private mySnapPoint As sPoint2D         'the snap point selected
    Private mySnapLine As cLine2D           'the snap line selected
    Private mySnapParallelLine As cLine2D   'line parallel to it
    Private mySnapAlongAngleLine As cLine2D 'line at a given angle
    Private mySnapObject As cRectangle2D
    ''' <summary>
    ''' Both limits start at 500. Lowering them below the number of candidates near the cursor
    ''' changes which snap targets remain in play.
    ''' </summary>
    Private myMaxSnapPoints As Integer = 500    'to hold the number of nearby snap points found.
    Private myMaxSnapLines As Integer = 500     'to hold the number of nearby lines found.
    ''' <summary>
    ''' Selection, move and delete start enabled, while multi-select starts disabled. A host that
    ''' wants the reverse must change these after construction.
    ''' </summary>
    Private myAllowSelect As Boolean = True     'flag to allow selection of objects
    Private myAllowMove As Boolean = True       'flag to allow moving of objects
    Private myAllowDelete As Boolean = True     'flag to allow deletion of objects right clicking or delete key etc
    Private myAutoPanOff As Boolean = True      'flag
    Private myIsModelMoving As Boolean = False  'flag
    Private myModelMoveStarted As Boolean = False  'flag
    Private myAllowMultiSelect As Boolean = False  'flag
    'to skip select by mouse click(not by code) when picbox is not in focus
    Private mySkipSelectByMouse As Boolean = False
    'to track when selecion rectangle is drawn when model is moving for last refresh
    Private myModelJustMoved As Boolean = False
    'to allow object draw by mouse down at start point and mouse up at end point
    Private myUseSingleMouseClickForObjectDraw As Boolean
    'to allow multiple selection without pressing the shift key
    Private myUseMultiSelctWithoutShift As Boolean
    'Max Z angle when drawing using Polar and Spherical coordinates
    Private myMaxAngZ As Double = 90.0
    'to use when internally adding and objects (such as viewedges or win objects while drawing)
    'skips the step of calls to ref graphic when first object is drawn and no objects are added when user
    'draws using mouse.
    Private myCalledInternal As Boolean


    Private myHandleDelete As Boolean = True        'To handle delete key when picbox has focus
    Private myHandleMouseWheel As Boolean = True    'To handle mouse wheel when in picbox
    Private myShowLockSymbol As Boolean = False

    'for models to pass parameters when calling methods to draw objects,etc.
    Private myTempObjParams As Object

    'to hold textbox working variables when in productition
    Private myTextBoxActive As Boolean
    'added to have one place for textbox and any dblclick with the object selected set the text source object
    'then when user calls invokedbl click to make the textbox active when when picbox is dblclicked, then
    'textsourceobj = myselected(0) is not done everywhere unnecessarily
    Private myTextSourceObj As cGraphicObject
    Private myTextBoxActiveForDblClick As Boolean


    'to handle mouse click movemement and mouse movements after selection
    Private myMouseTrack As sPath2D             'to store current mouse move starting at click by user.
    Private myMouseMovement As sMouseMovement   'to store mouse movements ( both p1 and p2) for one second
    Private myCurrMouse As sCurrentMouse
    Private myPicHasMousePointer As Boolean = False

    'key downs
    Private myKeyDown As Boolean    'set at day down and checked at keyup else it is generated continuosly
    Private myKeyEventArgs As System.Windows.Forms.KeyEventArgs

    'drawing properties
    'Drawing objects
    'to indicate we have started drawing some object and have received atleast one mouse click after a completed object
    Private myDrawBusy As Boolean
    'to keep track that draw is active in case we return to draw next object after its mouse up
    'finish refresh
    Private myContDrawActive As Boolean
    ''' <summary>
    ''' Starts at 0, so a new viewer counts clicks from its first draw.
    ''' </summary>
    Private myObjDrawClickCount As Integer
    Private myDrawMode As GrViewerModes     'draw or edit object or points current status
    Private myObjDrawEnd As GrDrawEndModes     'to indicate how we end the current draw

    Private myDrawConstData As sDrawConstraintData  'To hold constraint values entered by user while drawing
    ''' <summary>
    ''' Not created at declaration but by Initialize, so it can be used straight after construction.
    ''' </summary>
    Private myTempObjList As cGraphicObjects   'To hold temp objects while drawing line.w

    Private mySnapPtList As cPoints2D       'array list to hold pointer to the points in cnodes for snapping points
    Private mySnapMidPtList As cPoints2D    'array list to hold pointer to the points in cnodes for midpoints on the line
    Private mySnapLinList As cLines2D       'array list to hold pointer to the lines in clines for snapping lines
    ''' <summary>
    ''' Evaluates to 0.1 in graphic units. With myAutoSnapDist True, this starting value can be
    ''' replaced on each refresh.
    ''' </summary>
    Private mySnapDist As Double = 100.00 / 1000.0    'to be used by the viewer for snapping distance.
    Private myAutoSnapDist As Boolean = True 'used auto snap distance calc and update every refresh

    Private myDoubleBuffer As Boolean  'draw on a separate surface and swap

    Protected myCurrWin As sViewWindow
    ''' <summary>
    ''' One slot for each GrCursorTypes value, filled by Initialize through AddCursor.
    ''' </summary>
    Private myCursors() As Cursor
    Private myDefWin As sViewWindow
    Private myTempWin As sViewWindow
    Private myViewBounds As sBounds2D
    Private myBasicBounds As sBounds2D
    Private myOldBounds As sBounds2D
    Private myKeySeq As String
    ''' <summary>
    ''' The default of 1.0 leaves user and graphic units equal. For example, a 2.0 display scale
    ''' combined with a graphic-to-user factor of 0.5 gives a real scale of 1.0.
    ''' </summary>
    Private myDimScale As Double = 1.0  'used only for set and get user to gr unit. To store the current
    'scale of the model for user set or get x,y points. default scale is 1.0 (gr unit = user unit)which means
    'real scale = gr to user unit * display scale
    Private myNDigits As Integer = 3   'default number of digits after decimal point for length values
    ''' <summary>
    ''' Initialize sets White; DrawnImage clears its bitmap with it.
    ''' </summary>
    Private myBackColor As System.Drawing.Color

    ''' <summary>
    ''' Created with the viewer, so refresh and hover code can add to these lists without a Nothing
    ''' check.
    ''' </summary>
    Private myClipObjects As New cGraphicObjects   'to hold the visible objects for this refresh.

    'hover add
    Private myHoverList As New cGraphicObjects
    Private mySelHandleMouseDownCords As sPoint2D

    'to come from model,select,mouse down,up,move etc.
    'select--> move/draw/

    'to use by mouse subs and refresh view when the mouse is moving along with
    ' mouse button or not and the object is being drawn
    Private myMouseDrawObj As cGraphicObject

    'cursors for the viewer:not for the individual objects
    Private myZoomCur As Cursor

    'to use zenlelix scheme for drawing lines
    Private myUseZENLELIXDrawScheme As Boolean = True   'to use zenlelix scheme for drawing lines

    Private myLastDrawnLineProps As sDrawProperties 'To hold the last drawn line properties
    Private myCurrentDrawnLineProps As sDrawProperties  'To hold the current line properties to set and restore if edge line are drawn and need other than last line
    Private myPrevDrawnLineProps As sDrawProperties     'To hold the properties of the previously drawnline (if any) to draw the dxf for ZenleLix.
    Private myDrawnObjTextDP As sDrawProperties    'for object elevation values
    Private myDrawnObjTextTP As sTextProperties
    Private mySnapSymbDP As sDrawProperties         'for snap points to display details
    Private mySnapParallelDP As sDrawProperties     'for snap parallel lines
    Private mySnapSymbTP As sTextProperties

    'for snap symbols
    Private mySnapSymbType As eSnapSymbols          'holds the snap symbols chosen in options
    ''' <summary>
    ''' In device pixels; Initialize sets 10.
    ''' </summary>
    Private mySnapSymbSize As Double

    'to add snap selction of objects and points during object drawing
    Private myShowSnapsOnMouseMove As Boolean

    Private mySkipTBEvents As Boolean = False

    ''' <summary>
    ''' These are raised to the host. RaiseEvent with no subscriber does nothing, so the viewer
    ''' works with none of them handled.
    ''' </summary>
    Public Event ObjectsSelected As ObjectsSelectedEventHandler
    Public Event HoverSelected As HoverSelectedEventHandler
    Public Event DrawEnded As DrawEndedEventHandler
    Public Event DrawCancelled As DrawCancelledEventHandler
    Public Event DrawMouseDown As DrawMouseDownEventHandler
    Public Event MouseMoveEnded As MouseMoveEndedEventHandler
    Public Event ObjectsDeleted As ObjectsDeletedEventHandler
    Public Event TextEdited As TextEditedEventHandler
    Public Event KeyPressed As KeyPressedEventHandler
    Public Event CancelContinuousDrawByRightClick As CancelContinuousDrawByRightClickEventHandler
    Public Event SnapPointsDeactivated As SnapPointsDeactivatedEventHandler
    Public Event SnapLinesDeactivated As SnapLinesDeactivatedEventHandler
    Public Event BeforeResetView As BeforeResetViewEventHandler
    Public Event AfterResetView As AfterResetViewEventHandler
    Public Event BeforeRefreshView As BeforeRefreshViewEventHandler
    Public Event AfterRefreshView As AfterRefreshViewEventHandler
    Public Event UndoUpdated As UndoUpdatedEventHandler

    ''' <summary>
    ''' Both constructors call Initialize first, so they start from the same state.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' The picture box is assigned only after Initialize has run, so the state Initialize sets
    ''' already exists when the PicBox property receives the control.
    ''' </summary>
    Public Sub New(ByVal inPic As PictureBox)
        Initialize()
        PicBox = inPic
    End Sub

End Class
End Namespace
