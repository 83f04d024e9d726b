Namespace Common
''' <summary>
''' ActivityLogTypes - The levels of activity logs
''' </summary>
''' <remarks></remarks>
Public Enum ActivityLogTypes
    ''' <summary>
    ''' Members take the values 0, 1, 2 and so on in declaration order, so inserting a member
    ''' renumbers every member after it. None is 0, which is what an unassigned variable holds.
    ''' </summary>
    None
    Comment
    Ready
    NotOK
    Fatal
    Wait
    Warning
End Enum
Public Enum ArcTypes
    None
    OpenArc
    Sector
    Segment
    Polyline
End Enum
''' <summary>
''' Basic shape types
''' </summary>
''' <remarks></remarks>
Public Enum BasicShapeTypes
    None
    Triangle
    Rectangle
    Diamond
    Hexagon
    Octagon
    Circle
    Ellipse
    Trapezoid
    AlmostRectangle
    Square
    AlmostSquare
    QuadTriangle
    GenPolygon
End Enum
''' <summary>
''' Text box alignment types
''' </summary>
''' <remarks>This alignment provides for auto calculation of the text extent based on the number of lines and the longest line.
''' There are 3 ways text extents can be specified to place the text box appropriately.
''' 1. Backward compatibility - Default value 0 is used (FullAuto)--> You get the best extent the text can fit into
''' 2. Backward compatible on vertical direction (vert Auto), but the text line is snapped to Left, Mid, or Right
''' 3. Specific position in Horizontal and vertical direction (if the developer wishes to change text, they can regenerate
'''    text extent at a later state, or employ a marker function to get the extent. Many of these cases can be achieved by a programmatic loop
'''    till the text is of the required width.</remarks>
Public Enum BoxAlignTypes
    ''' <summary>
    ''' None is 0 and FullAuto is 1, so an unassigned BoxAlignTypes holds None, not FullAuto.
    ''' </summary>
    None
    FullAuto
    TopAuto
    TopLeft
    TopMid
    TopRight
    MidAuto
    MidLeft
    MidMid
    MidRight
    BotAuto
    BotLeft
    BotMid
    BotRight
    Bottom = BotMid
    MiddleBottom = BotMid
    LeftBottom = BotLeft
    RightBottom = BotRight
    Center = MidMid
    Middle = MidMid
    MiddleMiddle = MidMid
    LeftMiddle = MidLeft
    RightMiddle = MidRight
    Top = TopMid
    MiddleTop = TopMid
    LeftTop = TopLeft
    RightTop = TopRight
End Enum
''' <summary>
''' Specifies the cardinal points on the bounding box //rectangle
''' </summary>
''' <remarks></remarks>
Public Enum BoxCardinalPoints
    None
    Center
    Centroid
    TopLeft
    TopMid
    TopRight
    MidLeft
    MidMid
    MidRight
    BotLeft
    BotMid
    BotRight
End Enum
''' <summary>
''' Lead to text enum for methods creating durrings.
''' </summary>
''' <remarks></remarks>
Public Enum CallOutTypes
    ''' <summary>
    ''' There is no None member here. TextPointer is 0, so an unassigned value holds TextPointer.
    ''' </summary>
    TextPointer
    Extents
    ExtentWithDots
    TwoDotCall
    MultiPoint
    LoopCall
    ExtentsWithDots = ExtentWithDots
    NPointTextPointer = MultiPoint
End Enum
Public Enum ClipReturnTypes
    None
    Inside
    Outside
    OnBoudary
    All
    Boundary = OnBoudary
    Both = All
    Intersect
    InsideInvert
End Enum
''' <summary> The code check status types which is relating to a code check of a member or a load case etc... </summary>
Public Enum CodeCheckStatusTypes
    None
    OK
    Recommendation
    Warning
    Violation
    NotOK
    NotComputed
End Enum
''' <summary>
''' Levels of a C.O.L entity
''' </summary>
''' <remarks></remarks>
Public Enum ColumnMainDataItemTypes
    ColumnObject
    Section
    Corner
    Edge
    Arc
    Region
End Enum
''' <summary>
''' Specifies the coordinate system 
''' </summary>
''' <remarks></remarks>
Public Enum CoordinateTypes
    Model
    Projected
    Device
End Enum
''' <summary>
''' The various interpolation types between the xy data points in each of the polylines.
''' </summary>
''' <remarks></remarks>
Public Enum CurveTypes
    None
    Linear
    Multilinear
    Circular
    Hermite
    Bezier4Pt
    BezierCont
    Cardinal
    CardinalClosed
    BSpline
    BSplineClosed
    ArcSegment = Circular
    Polyline = Multilinear
    CubicBezierSegs = BezierCont
End Enum
''' <summary>
''' Side of a grid plan the dimension lines are placed on
''' </summary>
''' <remarks></remarks>
Public Enum DimLocation
    ''' <summary>
    ''' Bottom is 0, so an unassigned location is the bottom side.
    ''' </summary>
    Bottom
    Top
    Left
    Right
End Enum
''' <summary>
''' (Pls see Radius Dimension in AutoCAD)
''' </summary>
''' <remarks></remarks>
Public Enum DimMarkerTypes
    ''' <summary>
    ''' FullAuto is -1, which makes TickVerticle 0 and None 13. An unassigned marker is therefore
    ''' TickVerticle, not None, and None has the highest value of all.
    ''' </summary>
    FullAuto = -1
    TickVerticle
    TickVertLong
    TickInclined
    TickInclShort
    ArrowSimple
    ArrowTriangle
    ArrowParallel
    MarkCircle
    MarkSquare
    ArrowSimpleFilled
    ArrowShort
    ArrowShortFilled
    ArrowTriangleShort
    None
End Enum
''' <summary>
''' Actions taken on exceptions thrown while running
''' </summary>
''' <remarks></remarks>
Public Enum ExceptionActions
    ''' <summary>
    ''' None is 0 and Ignore is 1, so an unassigned action is None rather than Ignore.
    ''' </summary>
    None
    Ignore
    AddToLog
    ShowMessage
    ShowMessageAndLog
End Enum
''' <summary>
''' Levels of exceptions thrown while running
''' </summary>
''' <remarks></remarks>
Public Enum ExceptionLevels
    None
    Information
    Question
    Warning
    Serious
    Fatal
End Enum
''' <summary>
''' Defines the axis about which the flip is defines
''' </summary>
''' <remarks>A flip about the X axis negates Y (GlobalX, X, Vertical, FlipYAtY0); about the Y axis it negates X
''' (GlobalY, Y, Horizontal, FlipXAtX0). The local axes pass through the centre of the object's bounds
''' (LocalX, midx, FlipYAtYC; LocalY, midy, FlipXAtXC).</remarks>
Public Enum FlipAxisTypes
    None
    GlobalX
    GlobalY
    LocalX
    LocalY
    X = GlobalX
    Vertical = GlobalX
    FlipYAtY0 = GlobalX
    Y = GlobalY
    Horizontal = GlobalY
    FlipXAtX0 = GlobalY
    midx = LocalX
    FlipYAtYC = LocalX
    midy = LocalY
    FlipXAtXC = LocalY
End Enum
Public Enum FunctionResponse
    None
    OK
    NotOK
    Aborted
    Cancelled
End Enum
Public Enum GrEntityTypes
    ''' <summary>
    ''' There is no None member here. sPoint2D is 0, so an unassigned value reads as a point.
    ''' </summary>
    sPoint2D
    sLine2D
    sPolyline2D
    sPolygon2D
    sCircle2D
    sCallout2D
    sTextBox
    sDimLine2D
    sGridLine2D
    sGridSystem2D
    sLineDotCall
    sSymbol2D
    sTextTable
End Enum
Public Enum GraphicEntityTypes
    None
    LineDotCallout
    SectionCut2D
End Enum
Public Enum GraphicObjectsDrawModes
    ''' <summary>
    ''' DefaultBehaviour is 0, so an unset draw mode holds it.
    ''' </summary>
    DefaultBehaviour
    OutlineOnly
    ObjectOnly
    ObjectAndOutline
End Enum
Public Enum GridBubleLocations
    None
    AtStart
    AtEnd
End Enum
Public Enum GridLineDirections
    None
    X
    Y
    Z
    R
    T
    Gen
    A
End Enum
Public Enum GridLineTypes
    ''' <summary>
    ''' Primary is 0, so an unassigned grid line type is Primary.
    ''' </summary>
    Primary 'one cardinal direction gridline //Both ends have bubles
    Secondary ' one cardinal direction between secondary
    Guide 'Its generated from intersection
End Enum
Public Enum GridSystemTypes
    ''' <summary>
    ''' Ortho is 0, so an unassigned grid system type is Ortho.
    ''' </summary>
    Ortho
    Cylindrical
    ObliqueXY
    General
    Orthogonal = Ortho
End Enum
Public Enum HorAlignTypes
    None
    FullAuto
    Left
    Mid
    Right
    OutLeft
    OutRight
    Center = Mid
    HA_Center = Mid
    HA_Left = Left
    HA_Right = Right
    Outside = OutLeft
    After = OutRight
    Middle
    Aligned
    Fit
    Fill
    Justify
    Far
    FarOut
End Enum
Public Interface IPointPattern ' Used to draw points having a pattern in their visual // Such as a member placement point(_]---[_)
    Property PointPattern As Gr2D.sPointPatternPolyline
    Property DrawProperties As Gr2D.sDrawProperties
    Property Alive As Boolean
    Sub AssignPointScale(ByVal inScale As Double)
    Function InsertPoint(ByVal inPt As Gr2D.sPoint2D) As Boolean
    Function RemovePoint(ByVal inPt As Gr2D.sPoint2D) As Boolean
    Function GetPointsFromPointPattern() As Gr2D.cPoints2D
End Interface
Public Enum LineLineChecks
    ''' <summary>
    ''' Intersect is 0, so an unassigned check result reads as an intersection.
    ''' </summary>
    Intersect
    Parallel
    SameRay
    Normal
    OutofSegment
    CanNotIntersect
    NoIntersect
    OnLine
    Overlapped
End Enum
Public Enum LineOffsetChecks
    ''' <summary>
    ''' Intersect is 0 here as well, so an unassigned offset check also reads as an intersection.
    ''' </summary>
    Intersect
    OnLevel
    FullyAbove
    FullyBelow
    Both = FullyBelow
    OnLine = OnLevel
    AbvOnly = Intersect
    BlwOnly = FullyAbove
End Enum
Public Enum LocalLanguages
    ''' <summary>
    ''' English is 0, so an unassigned language is English.
    ''' </summary>
    English
    Chinese
    Thai
End Enum
Public Enum MemberDetViewTypes
    ''' <summary>
    ''' General is 0, so an unassigned view type is General.
    ''' </summary>
    General
    Framing
    Plan
    PlanTop
    PlanBot
    PlanAllBars
    PlanAllBarsTop
    PlanAllBarsBot
    PlanNoBars
    Elevation
    ElevationNoBars
    ElevationAllBars
    Section
    SectionNoBars
    Table
    Symbol
    AstProfile
    RebarTable
    RebarSchedule
    BOQ
End Enum
Public Enum NorthSymbolTypes
    None
    Arrow
End Enum
Public Enum ObjectCompareResults
    ''' <summary>
    ''' None is 0, so an unassigned compare result reads as no match.
    ''' </summary>
    None
    PartailMatch
    ExactMatch
End Enum
''' <summary>
''' The device the graphics are drawn on
''' </summary>
''' <remarks></remarks>
Public Enum OutputDevices
    ''' <summary>
    ''' GDIPlus is 0, so an unassigned output device is the screen.
    ''' </summary>
    GDIPlus
    Printer
End Enum
''' <summary>
''' Title block, header and footer layouts of drawing and report pages
''' </summary>
''' <remarks></remarks>
Public Enum PageTitleBlockStyles
    None
    DrawingTitleRight
    DrawingTitleRightFull
    DrawingTitlebottom
    ViewTitleBottom
    ReportPageHeader
    ReportNormalPageHeader
    ReportNormalPageFooter
    ReportCalcPageHeader
    ReportCalcPageHeaderSimple
    ReportCalcPageFooter
End Enum
''' <summary>
''' Where a point lies relative to a line segment and the ray through it
''' </summary>
''' <remarks>Right, RightHand and RightOfRay are one side, Left and LeftOfRay the other.
''' OnCollinear and OnRay both mean on the extension beyond the segment ends.</remarks>
Public Enum PointLineChecks
    OnLine
    OnPt1
    OnPt2
    OnRay
    OnCollinear = OnRay
    RightOfRay
    Right = RightOfRay
    RightHand = RightOfRay
    LeftOfRay
    Left = LeftOfRay
End Enum
Public Enum ReportPageStyles
    ''' <summary>
    ''' ReportPage is 0, so an unassigned page style is a plain report page.
    ''' </summary>
    ReportPage
    DesignReport
    CalcReport
End Enum
''' <summary>
''' Section cut mark symbols
''' </summary>
''' <remarks></remarks>
Public Enum SectionMarkTypes
    None
    Simple
    Simple180
    CircTri
    CircTriLine
    NoMark
End Enum
''' <summary>
''' Directions a sizing handle moves or sizes its object in
''' </summary>
''' <remarks>X and AlongX are one direction, and so are Y and AlongY.</remarks>
Public Enum SizingDirectionTypes
    None
    All
    AlongX
    X = AlongX
    AlongY
    Y = AlongY
    XY
    Diagonal
    Rotate
    AlongArc
End Enum
Public Enum StatusLevelTypes
    None
    Warning
End Enum
Public Enum Symbol2DTypes
    None
    CutSecLine
    NorthSymbol
    CaptionText
    CircleTriangleTextMark
    LevelSymbol
End Enum
Public Enum UserResponseTypes
    None
    OK
    Cancel
End Enum
''' <summary>
''' Text box vertical alignment types, in step with HorAlignTypes (None is 0, FullAuto is 1)
''' </summary>
''' <remarks>Spellings of one alignment share a value: Auto and FullAuto; Top and VA_Top;
''' Mid, Middle, Center and VA_Center; Bot, Bottom and VA_Bottom; Base and Baseline.</remarks>
Public Enum VerAlignTypes
    None
    FullAuto
    Auto = FullAuto
    Top
    VA_Top = Top
    Mid
    Middle = Mid
    Center = Mid
    VA_Center = Mid
    Bot
    Bottom = Bot
    VA_Bottom = Bot
    Ascend
    Cap
    Body
    Base
    Baseline = Base
    Descend
    InBot
    OutBot
    OutTop
    Outside
    Over
    Under
End Enum
''' <summary>
''' Kinds of items drawn in a 2D view
''' </summary>
''' <remarks></remarks>
Public Enum ViewItemTypes
    None
    Ghost
End Enum
''' <summary>
''' The plane a 3D model is projected on for a 2D view
''' </summary>
''' <remarks></remarks>
Public Enum ViewPlanes
    ''' <summary>
    ''' ZVIEW is 0, so an unassigned view plane looks down Z.
    ''' </summary>
    ZVIEW
    XY
    YX
    XZ
    ZX
    YZ
End Enum
''' <summary>
''' Arrow head shapes at the ends of lines and dimension lines
''' </summary>
''' <remarks></remarks>
Public Enum eArrowHeadTypes
    None
    Simple
    Tick
    Triangle
End Enum
''' <summary>
''' Kinds of axis symbols
''' </summary>
''' <remarks></remarks>
Public Enum eAxisTypes
    Cords
End Enum
''' <summary>
''' Basic unit of an item group in the detailing preferences
''' </summary>
''' <remarks></remarks>
Public Enum eBasicUnitTypes
    None
End Enum
''' <summary>
''' Data types of values: how a value is validated, edited and formatted with its units
''' </summary>
''' <remarks>Every member has its own value. GenNumber is formatted without units.</remarks>
Public Enum eDataTypes
    None
    [String]
    [Integer]
    [Boolean]
    YesNo
    GenString
    GenNumber
    IntNumber
    CheckBoxTF
    CheckBoxYN
    NonDimensional
    Length
    Distance
    Ordinate
    Point
    Section
    RebarSpacing
    Area
    AreaInchLoad
    AreaPerLength
    AreaPerLengthLoad
    AreaPerLenPerLen
    SectionModulus
    MomentOfInertia
    Force
    ForceInchLoad
    ForcePerLength
    ForcePerLengthLoad
    ForceSubgradeRxn
    ForceSubgradeRxnPerArea
    InitStressInchLoad
    Moment
    MomentPerWidth
    Acceleration
    Seismic
    LinearElasticMass
    MassPerLength
    UnitWeight
    ComponentUPR
    Time
    TimeSmall
    TimeScale
    Rotation
    AcceptableRatio
End Enum
''' <summary>
''' Force units. The values are the database force unit codes: lb 1, kip 2, N 3, kN 4, kgf 5, tonf 6.
''' </summary>
''' <remarks>kg is kgf and t is tonf.</remarks>
Public Enum eForceUnitType
    None
    lb
    kip
    N
    kN
    kgf
    kg = kgf
    tonf
    t = tonf
End Enum
''' <summary>
''' Translation categories of the texts passed to xApp.GT
''' </summary>
''' <remarks></remarks>
Public Enum eGTCats
    None
End Enum
''' <summary>
''' Length units. The values are the database length unit codes: Inch 1, Foot 2, Millimeter 4,
''' Centimeter 5, Meter 6.
''' </summary>
''' <remarks>Each unit has its short and long spellings with one value.</remarks>
Public Enum eLengthUnitType
    None
    Inch
    [in] = Inch
    Foot
    ft = Foot
    Millimeter = 4
    mm = Millimeter
    Centimeter
    Centimeters = Centimeter
    cm = Centimeter
    Meter
    Meters = Meter
    m = Meter
End Enum
End Namespace

Namespace Enums
  ''' <summary>Entity type codes returned as text by EntityType</summary>
  Public Enum eWMFEntityTypes
    GridSystems2D
  End Enum
End Namespace
