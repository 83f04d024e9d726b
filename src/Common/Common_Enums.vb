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
End Enum
Public Enum ClipReturnTypes
    None
    Inside
    Outside
    OnBoudary
    All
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
''' <remarks></remarks>
Public Enum FlipAxisTypes
    None
    GlobalX
    GlobalY
    LocalX
    LocalY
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
End Enum
Public Enum HorAlignTypes
    None
    FullAuto
    Left
    Mid
    Right
    OutLeft
    OutRight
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
End Enum
Public Enum LineOffsetChecks
    ''' <summary>
    ''' Intersect is 0 here as well, so an unassigned offset check also reads as an intersection.
    ''' </summary>
    Intersect
    OnLevel
    FullyAbove
    FullyBelow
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
End Namespace
