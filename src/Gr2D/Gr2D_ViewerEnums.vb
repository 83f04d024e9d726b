Namespace Gr2D
''' <summary>
''' What the 2D viewer does with the mouse: select and edit, pan, zoom, or draw by clicks
''' </summary>
Public Enum GrViewerModes
    Normal
    ObjectEdit
    SelectObjects
    SelectGen
    Selecting
    MoveObjects
    CopyObjects
    MVCopy
    Pan
    MovePan
    ZoomIn
    ZoomOut
    ZoomAll
    ZoomA
    ZoomWindow
    ZoomDiagonalBox
    Snapshot
    Split
    Text
    Rectangle
    DrawObject
    DrawText
    DrawTextBox
    DrawPoint
    DrawLine
    DrawLineList
    DrawLineStrip
    DrawFlex2Line
    DrawPolyLine
    DrawArbPolyline
    CreePolyline
    DrawPoly
    DrawPoly_NoCont
    DrawArbPoly
    DrawPolygon
    DrawFixedPolygon
    DrawRegularPolygon
    DrawRectangle
    DrawAngledRectangle
    DrawDiagonalRectangle
    DrawBox
    DrawCurve
    DrawCircle
    DrawCircle2Point
    DrawCircle3Point
    DrawCircleCenRad
    Circle2Tangent
    Circle3Tangent
    Circle3Pie
    DrawPie
    Draw3PointArc
    DrawDimLine3Point
End Enum
''' <summary>
''' How a draw by mouse is ended
''' </summary>
Public Enum GrDrawEndModes
    Free
    FullAuto
    OneClick
    TwoClick
    ThreeClick
    NPointsByEnter
    TwoEndedByPoints
    SingleClick_PreviewEnd
    NPoints_PreviewEnd
End Enum
''' <summary>
''' Cursors shown by the 2D viewer. The values index the viewer's cursor array.
''' </summary>
Public Enum GrCursorTypes
    Normal
    DefaultType
    Previous
    Wait
    DragObject
    DrawObject
    DrawLine
    DrawRectangle
    DrawPlus
    GetObject
    GetPoint
    GetPointContinuous
    Pan
    PicEdge
    Zoom
    ZoomAll
    MoveXY
    NotMoveable
    SizeRotate
    SizeX
    SizeY
    SizeXY
    DImagShow
    DPickLine
    DPickSection
End Enum
''' <summary>
''' Constraints put on the next point of a draw by mouse
''' </summary>
Public Enum GrDrawContraintTypes
    None
    Horizontal
    Vertical
    VH
    X
    Y
    DxDy
    Length
    Angle
    AbsAngle45
    AngleAndLength
    LengthAndAngle
    LengthAndAbsAngle
    LengthDifferenceAndAngle
    DeltaConstraints
End Enum
''' <summary>
''' Symbols drawn at a snapped point
''' </summary>
Public Enum eSnapSymbols
    _Point
    Point = _Point
    CrossHair
    _Square
    _Span
    Against
    Barrier
End Enum
''' <summary>
''' How selected objects are lined up
''' </summary>
Public Enum ObjectAlignTypes
    Top
    Bottom
    Center
    Middle
    Left
    Right
End Enum
''' <summary>
''' Projection of a view
''' </summary>
Public Enum ProjectionTypes
    Perspective
End Enum
''' <summary>
''' Categories of view items
''' </summary>
Public Enum ObjViewCategories
    General
End Enum
''' <summary>
''' Kinds of members shown in a view cell
''' </summary>
Public Enum MemberTypes
    User
End Enum
End Namespace
