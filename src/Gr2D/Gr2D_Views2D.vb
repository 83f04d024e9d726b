' Wraps one drawing view together with extra graphic entities placed over it, so that they move,
' scale, draw and save as a single object. Move and Scale apply each transform to the view and to
' every added entity, and keep a running total in myTransGlobal that X0 and Y0 report. Combined
' bounds come from the view's bounds widened by each entity. That result also rewrites the view's
' Outline, which selection hit-testing and ScaleFactor rely on. The cell and clip subclasses only
' store extra placement data. cGrViews2D is a typed, index-based collection of views.
Option Explicit On
Option Strict On

Imports ZENLELIX.LorvoLix.Common
Imports System.Windows.Forms
Imports ZENLELIX.LorvoLix.Gr2D.GrDrawing

Imports SharpDX
Imports Matrix = SharpDX.Matrix
Imports System.Drawing.Drawing2D
Imports ZENLELIX.LorvoLix.Gr2D.Draw2D
Imports ZENLELIX.ZENLELIXCommon



Namespace Gr2D


    <cClassID("a233f241-066a-4af9-9ab9-4152c6d7b2f0")> Public Class cGrView2D
        Inherits cGraphicObject

        ''' <summary>
        ''' Most properties below read and write straight through to this view. The transforms keep
        ''' it in step with myGrEnts.
        ''' </summary>
        Private myView As sView2D

        Private myViewClips As cGrViews2D
        Private myIconID As Integer
        Private myIconSelID As Integer
        Private myIsCurrent As Boolean
        Private myIsClipped As Boolean

        Private myUseZOrder As Boolean
        Private myDrawViewFirst As Boolean
        Private myTempBaseViewID As String
        Private myShowOutline As Boolean

        ''' <summary>
        ''' Entities drawn with the view. Each one follows the same Move and Scale calls as the
        ''' view, and each widens the combined bounds. Only Alive entities are drawn or written to
        ''' XML.
        ''' </summary>
        Private myGrEnts As New cGraphicEntities

        ''' <summary>
        ''' The shift is also added to myTransGlobal, so X0 and Y0 hold the total translation since
        ''' load. The z offset is ignored and entities always receive 0 for z.
        ''' </summary>
        Public Overrides Sub Move(Dx As Double, Dy As Double, inDz As Double)

            myView.Move(Dx, Dy)

            myTransGlobal.Dx = myTransGlobal.Dx + Dx
            myTransGlobal.Dy = myTransGlobal.Dy + Dy

            For i As Integer = 0 To myGrEnts.Count - 1
                myGrEnts(i).Move(Dx, Dy, 0.0#)
            Next


        End Sub 'Move

        ''' <summary>
        ''' A zero factor on either axis skips the whole call, so neither the view nor the entities
        ''' are collapsed. Scaling is about the origin, which is why callers first move the view's
        ''' corner there. The scale parts of myTransGlobal multiply up, so scaling by 2 and then 0.5
        ''' brings Sx back to 1.
        ''' </summary>
        Public Overrides Sub Scale(Sx As Double, Sy As Double, Sz As Double)

            If Not Sx = 0.0# And Not Sy = 0.0# Then
                myView.Scale(Sx, Sy) 'scale the view
                myTransGlobal.Sx = myTransGlobal.Sx * Sx
                myTransGlobal.Sy = ((myTransGlobal.Sy * Sy))

                For i As Integer = 0 To myGrEnts.Count - 1
                    myGrEnts(i).Scale(Sx, Sy, Sz)
                Next

            End If

        End Sub 'Scale

        ''' <summary>
        ''' Precondition: the view bounds need a non-zero width and height, since both are divisors.
        ''' The view is moved to the origin, scaled there, then moved into place. Example with
        ''' aspect kept: a 200x100 view into a 100x100 rectangle gives ScX 0.5 and ScY 1. The
        ''' smaller value, 0.5, is used, which leaves a 100x50 drawing. DX is 0 and DY is 25,
        ''' centring it vertically before the rectangle's X1,Y1 are added.
        ''' </summary>
        Public Overrides Sub ScaleToFitRectangle(inRect As cRectangle2D, Optional KeepAspectRatio As Boolean = True)

            Dim DX As Double, DY As Double
            Dim Sx As Double, Sy As Double

            Dim ScX As Double, ScY As Double


            'compute the current view bounds
            myView.ComputeBounds()

            'move the view to the 0,0 origin
            Move(-myView.Bounds.MinX, -myView.Bounds.MinY, 0.0#)
            ' Recomputed so that the bounds read next reflect the shift just made.
            myView.ComputeBounds()

            Dim H As Double = myView.Bounds.Height
            Dim W As Double = myView.Bounds.Width

            If KeepAspectRatio Then
                ScX = inRect.Width / W
                ScY = inRect.Height / H

                If ScX < ScY Then
                    Sx = ScX
                    Sy = ScX

                Else
                    Sx = ScY
                    Sy = ScY
                End If

                DX = 0.5 * (inRect.Width - W * Sx)
                DY = 0.5 * (inRect.Height - H * Sy)

            Else
                Sx = inRect.Width / W
                Sy = inRect.Height / H

                ' These are the negated minimums taken after the move to the origin above, so
                ' without aspect lock the view lands at the rectangle's corner rather than being
                ' centred.
                DX = -myView.Bounds.MinX
                DY = -myView.Bounds.MinY

            End If
            DX = DX + inRect.X1
            DY = DY + inRect.Y1

            ' Scale runs while the view still sits at the origin, so the offset applied next is
            ' not itself scaled.
            Scale(Sx, Sy, 1.0#)

            Move(DX, DY, 0.0#)

            myView.ComputeBounds()

        End Sub

        ''' <summary>
        ''' Starts from the view's own bounds and lets every added entity widen them. The result is
        ''' stored as the view Outline and handed to the base ProjectedBounds. Callers that hit-test
        ''' or rescale need to run this after geometry changes, so that Outline is current.
        ''' </summary>
        Public Function ComputeBounds() As sBounds2D

            myView.ComputeBounds()

            For i As Integer = 0 To myGrEnts.Count - 1
                myGrEnts(i).UpdateBounds(myView.Bounds, True)
            Next

            myView.Outline = myView.Bounds.ToRectangle

            ProjectedBounds = myView.Bounds

            Return myView.Bounds

        End Function

        ''' <summary>
        ''' Only the view moves. The added entities and myTransGlobal stay where they are, so X0 and
        ''' Y0 do not change, unlike Move.
        ''' </summary>
        Public Sub MoveView(Dx As Double, Dy As Double)
            myView.Move(Dx, Dy)
        End Sub

        ''' <summary>
        ''' Only the stored scale values change. No geometry is rescaled, unlike the ScaleFactor
        ''' setter. The bounds and Outline are refreshed afterwards.
        ''' </summary>
        Public Sub SetViewScales(inSx As Double, inSy As Double)

            myView.ScaleX = inSx
            myView.ScaleY = inSy
            ComputeBounds()

        End Sub

        ''' <summary>
        ''' Takes a snapshot of the bounds into BoundsPrev only on the first call. Later calls do
        ''' nothing until Edited is set back to False.
        ''' </summary>
        Public Function PrepareForEditing() As FunctionResponse
            If myView.Edited = False Then
                myView.ComputeBounds()
                myView.BoundsPrev = myView.Bounds

                myView.Edited = True

            End If

        End Function

        Public Function UpdateCaption(inCap As String) As FunctionResponse

            myView.Caption.MainText = inCap

        End Function

        Public Overrides Sub FitInRectangle(inRect As cRectangle2D, Optional LockAspect As Boolean = True)

        End Sub

        ''' <summary>
        ''' Draws the view (its entities, tables and caption) and the entities added to it. With
        ''' DrawViewFirst the view goes under the added entities, otherwise over them.
        ''' </summary>
        Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)

            If myDrawViewFirst Then myView.Draw2D(inPaper, inViewer)

            For i As Integer = 0 To myGrEnts.Count - 1
                ' Entities that are not Alive are skipped. The view itself is drawn whatever the
                ' order.
                If myGrEnts(i).Alive Then myGrEnts(i).Draw2D(inPaper, inViewer)
            Next

            If Not myDrawViewFirst Then myView.Draw2D(inPaper, inViewer)

        End Sub

        Public Overrides Function GetSnapLines() As cLines2D

            Return myView.GetSnapLines

        End Function

        Public Overrides Function GetSnapPoints() As cPoints2D

            Return myView.GetSnapPoints

        End Function

        ''' <summary>
        ''' Nodes are written in this order: DrawViewFirst, the view, then a GREntities block. The
        ''' block is written whenever the list is non-empty, so if every entity is dead an empty
        ''' block still appears.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer)

            inFile.WriteNodeStart(XMLTag, inTabs)

            inFile.WriteValueLine("DrawViewFirst", myDrawViewFirst.ToString, inTabs + 1)

            myView.WriteToXML(inFile, inTabs + 1)

            If myGrEnts.Count > 0 Then
                inFile.WriteNodeStart("GREntities", inTabs + 1)

                For i As Integer = 0 To myGrEnts.Count - 1
                    If myGrEnts(i).Alive Then
                        myGrEnts(i).WriteToXML(inFile, inTabs + 2)
                    End If
                Next

                inFile.WriteNodeEnd("GREntities", inTabs + 1)
            End If

            inFile.WriteNodeEnd(XMLTag, inTabs)

        End Sub

        ''' <summary>
        ''' Reads tag by tag until EOF, the caller's end tag or this object's closing tag.
        ''' Unrecognised tags are passed over. Afterwards the name and caption are copied up from
        ''' the loaded view, the view is marked current, and the translation origin is set from the
        ''' saved outline corner.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String)

            Dim S1 As String

            Do Until inFile.EOF
                inFile.ReadNextLine()

                S1 = inFile.TagText
                ' Nested readers receive TagTextEnd as their end tag, so each one consumes its own
                ' block before the loop continues.
                If S1 = "DrawViewFirst" Then
                    myDrawViewFirst = inFile.ValBool
                ElseIf S1 = "View2D" Then
                    myView.ReadFromXML(inFile, inFile.TagTextEnd)
                ElseIf S1 = "GREntities" Then
                    myGrEnts.ReadFromXML(inFile, inFile.TagTextEnd)

                ElseIf S1 = inEndTag OrElse S1 = "/" & XMLTag Then
                    Exit Do
                End If

            Loop

            IDName = myView.IDName

            Caption = myView.Caption.MainText

            myIsCurrent = True

            ' Only Dx and Dy are reset here. The scale parts of myTransGlobal keep whatever value
            ' they had before loading.
            myTransGlobal.Dx = myView.Outline.X1
            myTransGlobal.Dy = myView.Outline.Y1

        End Sub

        ''' <summary>
        ''' The view is written first, then every entity. This includes entities that are not Alive,
        ''' which WriteToXML and Draw2D skip.
        ''' </summary>
        Public Overrides Function WriteToGraphicFile(inGRFile As cGraphicFileWriter) As FunctionResponse

            myView.WriteToGraphicFile(inGRFile)

            For i As Integer = 0 To myGrEnts.Count - 1
                myGrEnts(i).WriteToGraphicFile(inGRFile)
            Next

        End Function

        Public Function SavetoDXF(inFile As String) As FunctionResponse


        End Function

        Public Property SubCaption As String
            Get
                Return myView.Caption.SubText
            End Get
            Set(value As String)
                myView.Caption.SubText = value
            End Set
        End Property

        ''' <summary>
        ''' Setting True applies the view's ghost look. Setting False rebuilds the draw and text
        ''' properties from the view options. The flag itself is kept in the base class.
        ''' </summary>
        Public Overrides Property Ghost As Boolean
            Set(value As Boolean)
                If value = True Then
                    AssignGhostProperties()
                Else
                    AssignViewPropsFromViewOpts()
                End If

                MyBase.Ghost = value
            End Set

            Get
                Return MyBase.Ghost
            End Get
        End Property

        ''' <summary>
        ''' The getter ignores the stored base value and recomputes the combined bounds on each
        ''' read. As a side effect it overwrites the view Outline. The setter only reaches the base.
        ''' </summary>
        Public Overrides Property ProjectedBounds As sBounds2D
            Set(value As sBounds2D)

                MyBase.ProjectedBounds = value
            End Set
            Get


                Dim B As New sBounds2D(0.0#)

                B = myView.Bounds
                For i As Integer = 0 To myGrEnts.Count - 1
                    myGrEnts(i).UpdateBounds(B, True)
                Next

                myView.Outline = B.ToRectangle

                Return B

            End Get

        End Property

        Public Property View2D As sView2D
            Get
                Return myView
            End Get
            Set(value As sView2D)
                myView = value
                Caption = myView.Caption.MainText
            End Set
        End Property

        Public Property DrawViewFirst As Boolean
            Get
                Return myDrawViewFirst
            End Get
            Set(value As Boolean)
                myDrawViewFirst = value
            End Set
        End Property

        Public Property DrawnEntities As cGraphicEntities
            Get
                Return myGrEnts
            End Get
            Set(value As cGraphicEntities)
                myGrEnts = value
            End Set
        End Property

        Public Property IconID As Integer
            Get
                Return myIconID
            End Get
            Set(value As Integer)
                myIconID = value
            End Set
        End Property

        Public Overridable Property IsCurrent As Boolean
            Get
                Return myIsCurrent
            End Get
            Set(value As Boolean)
                myIsCurrent = value
            End Set
        End Property


        Public Overridable Property ShowOutline As Boolean
            Get
                Return myShowOutline
            End Get
            Set(value As Boolean)
                myShowOutline = value
            End Set
        End Property


        Public Property SelectedIconID As Integer
            Get
                Return myIconSelID
            End Get
            Set(value As Integer)
                myIconSelID = value
            End Set
        End Property


        ''' <summary>
        ''' The view keeps the type as a string. A string that Enum.Parse cannot match, including an
        ''' empty one, makes the getter return General. The setter stores the enum name.
        ''' </summary>
        Public Property ViewType As MemberDetViewTypes
            Get
                Dim MDVT As MemberDetViewTypes
                Try
                    MDVT = CType([Enum].Parse(GetType(MemberDetViewTypes), myView.ViewType), MemberDetViewTypes)

                Catch ex As Exception
                    MDVT = MemberDetViewTypes.General
                End Try

                Return MDVT
            End Get
            Set(value As MemberDetViewTypes)
                myView.ViewType = value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Same string-backed pattern as ViewType, with User as the fallback when parsing fails.
        ''' </summary>
        Public Property MemberType As MemberTypes
            Get

                Dim MT As MemberTypes
                Try
                    MT = CType([Enum].Parse(GetType(MemberTypes), myView.ObjType), MemberTypes)

                Catch ex As Exception
                    MT = MemberTypes.User
                End Try

                Return MT

            End Get
            Set(value As MemberTypes)
                myView.ObjType = value.ToString
            End Set
        End Property

        Public Property BaseViewID As String
            Get
                Return myView.BaseViewID
            End Get
            Set(value As String)
                myView.BaseViewID = value
            End Set
        End Property

        Public ReadOnly Property IsClipped As Boolean
            Get
                Return myIsClipped
            End Get
        End Property

        Public ReadOnly Property ViewClips As cGrViews2D
            Get
                Return myViewClips
            End Get
        End Property


        Public ReadOnly Property Outline As cRectangle2D
            Get
                Return myView.Outline
            End Get
        End Property

        Public Property PreviousBounds As sBounds2D
            Get
                Return myView.BoundsPrev
            End Get
            Set(value As sBounds2D)
                myView.BoundsPrev = value
            End Set
        End Property

        Public Property Edited As Boolean
            Get
                Return myView.Edited
            End Get
            Set(value As Boolean)
                myView.Edited = value
            End Set
        End Property

        Public Property BasicTextH As Double
            Get
                Return myView.BasicTextH
            End Get
            Set(value As Double)
                myView.BasicTextH = value
            End Set
        End Property

        Public Property BasicSymbH As Double
            Get
                Return myView.BasicSymbH
            End Get
            Set(value As Double)
                myView.BasicSymbH = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the value rescales the geometry about the outline's X1,Y1 corner, so that
        ''' corner stays fixed. Example: going from 50 to 100 gives SF = 50/100 = 0.5, which halves
        ''' the drawing. A zero value, or one that xApp.IsEqual treats as unchanged, does nothing.
        ''' </summary>
        Public Property ScaleFactor As Double
            Get
                Return myView.ScaleX
            End Get
            Set(value As Double)

                If Not xApp.IsEqual(value, myView.ScaleX) Then

                    If Not value = 0 Then
                        'reset the bounds of the object
                        ComputeBounds()

                        ' When the width or height is not below Single.MaxValue, the geometry is
                        ' left untouched, but the new scale value below is still stored.
                        If myView.Bounds.Width < Single.MaxValue And myView.Bounds.Height < Single.MaxValue Then
                            Dim SF As Double = myView.ScaleX / value
                            Dim X As Double = myView.Outline.X1
                            Dim Y As Double = myView.Outline.Y1

                            Move(-X, -Y, 0.0#)
                            ' Passing 0 for z does not trip the zero guard in Scale, because that
                            ' guard only checks the x and y factors.
                            Scale(SF, SF, 0.0#)
                            Move(X, Y, 0.0#)

                            ComputeBounds()
                        End If

                        myView.ScaleX = value
                        myView.ScaleY = value

                    End If
                End If
            End Set
        End Property

        Public Property BasicLineTh As Double
            Get
                Return myView.BasicLineTh
            End Get
            Set(value As Double)
                myView.BasicLineTh = value
            End Set
        End Property

        ''' <summary>
        ''' Tables are indexed from 1. The getter returns the first non-empty text found across all
        ''' tables, or an empty string. The setter writes the same cell ID in every table.
        ''' </summary>
        Default Public Property TableCellText(inCellIDName As String) As String
            Get

                For i As Integer = 1 To myView.Tables.Count()
                    Dim s As String
                    s = myView.Tables.Tables(i).CellText(inCellIDName)
                    If Not s = "" Then Return s
                Next

                Return ""

            End Get
            Set(value As String)
                For i As Integer = 1 To myView.Tables.Count()
                    myView.Tables.Tables(i).CellText(inCellIDName) = value
                Next

            End Set
        End Property

        ''' <summary>
        ''' The Return inside the loop means only the first table is ever asked. With no tables the
        ''' getter returns Nothing.
        ''' </summary>
        Public Property TableCellFormat(inCellIDName As String) As sTextProperties
            Get
                For i As Integer = 1 To myView.Tables.Count()

                    Return myView.Tables.Tables(i).CellFormat(inCellIDName)

                Next

                Return Nothing

            End Get
            Set(value As sTextProperties)
                For i As Integer = 1 To myView.Tables.Count()

                    myView.Tables.Tables(i).CellFormat(inCellIDName) = value

                Next

            End Set
        End Property

        ''' <summary>
        ''' Only tables whose IDName matches are used. Only the upper limits of row and column are
        ''' checked. If no match gives non-empty text, the getter falls through and returns Nothing.
        ''' The setter writes every matching table.
        ''' </summary>
        Default Public Property TableCellText(inTabID As String, inRow As Integer, inCol As Integer) As String
            Get

                For i As Integer = 1 To myView.Tables.Count()

                    If myView.Tables.Tables(i).IDName = inTabID Then
                        If inRow <= myView.Tables.Tables(i).NRows And _
                            inCol <= myView.Tables.Tables(i).NCols Then

                            Dim s As String = myView.Tables.Tables(i).CellText(inRow, inCol)

                            If Not s = "" Then
                                Return s
                            End If

                        End If
                    End If
                Next

            End Get
            Set(value As String)
                For i As Integer = 1 To myView.Tables.Count()

                    If myView.Tables.Tables(i).IDName = inTabID Then
                        If inRow <= myView.Tables.Tables(i).NRows And _
                            inCol <= myView.Tables.Tables(i).NCols Then
                            myView.Tables.Tables(i).CellText(inRow, inCol) = value
                        End If
                    End If
                Next

            End Set
        End Property

        Public Property UnitsType As String
            Get
                Return myView.UnitsType
            End Get
            Set(value As String)
                myView.UnitsType = value
            End Set
        End Property
        Public Overrides Property Caption As String
            Get
                Return myView.Caption.MainText
            End Get
            Set(value As String)
                myView.Caption.MainText = value
            End Set
        End Property

        Public ReadOnly Property X0 As Double
            Get
                Return myTransGlobal.Dx
            End Get
        End Property

        Public ReadOnly Property Y0 As Double
            Get
                Return myTransGlobal.Dy
            End Get
        End Property

        ''' <summary>
        ''' Drags the whole view, including its added entities, by the mouse delta, but only while
        ''' it is both selected and moveable.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, inDrawMode As GrViewerModes)

            If Selected And Moveable Then
                Move(inArgs.DeltaX, inArgs.DeltaY, 0.0#)
            End If

        End Sub

        ''' <summary>
        ''' The hit-test uses the stored Outline, so it is only as current as the last ComputeBounds
        ''' or ProjectedBounds read. A miss returns False without clearing Selected.
        ''' </summary>
        Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean

            If Selectable Then
                Dim RC As cRectangle2D
                RC = myView.Outline
                Dim P As New sPoint2D(inX, inY)

                If RC.CheckPointInside(P) Then

                    Selected = True

                    Return True

                Else

                End If

            Else

            End If

        End Function

        ''' <summary>
        ''' Unlike SelectAtPoint, this path does not check Selectable. It selects the view when its
        ''' outline lies inside the given rectangle.
        ''' </summary>
        Public Overrides Function SelectInRectangle(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As Boolean

            If myView.Outline.CheckInsideRectangle(inX1, inY1, inX2, inY2) Then
                Selected = True
                Return True
            Else
            End If

        End Function

        Public Function GetScaleCaption() As String
            Return xApp.FormatDrawingScale(myView.ScaleX)
        End Function

        ''' <summary>
        ''' With a display tag, the draw, text and arrow properties come from the view options for
        ''' the current output device. Both arrow ends use GetArrow1PropsFromViewOpts. With no tag,
        ''' the properties are copied from inSGrEnt and the tag is cleared.
        ''' </summary>
        Private Function AssignViewPropsToEntity(inEnt As cGraphicEntity, inTag As String, inSGrEnt As iGraphicEntity2D) As FunctionResponse

            Try
                Dim ODevice As ZENLELIX.LorvoLix.Common.OutputDevices = xApp.App.OutputDevice

                If Not inTag = "" Then
                    inEnt.DrawProperties = xApp.GetDrawPropertiesFromViewOpts(inTag, ODevice)
                    inEnt.TextProperties = xApp.GetTextPropertiesFromViewOpts(inTag, ODevice)

                    inEnt.SetArrowStart(xApp.GetArrow1PropsFromViewOpts(inTag))
                    inEnt.SetArrowEnd(xApp.GetArrow1PropsFromViewOpts(inTag))

                    inEnt.DisplayTag = inTag
                Else
                    inEnt.DrawProperties = inSGrEnt.DrawProperties
                    inEnt.TextProperties = inSGrEnt.TextProperties
                    inEnt.SetArrowStart(inSGrEnt.ArrowStart)
                    inEnt.SetArrowEnd(inSGrEnt.ArrowEnd)
                    inEnt.DisplayTag = ""
                End If


            Catch ex As Exception

            End Try


        End Function


        ''' <summary>
        ''' Refreshes the view's entity list before reapplying its view options. Among the added
        ''' entities, only those carrying a DisplayTag are updated, and only their draw and text
        ''' properties. Arrows and untagged entities are left as they were.
        ''' </summary>
        Public Sub AssignViewPropsFromViewOpts()

            myView.UpdateEntitiesList()

            myView.AssignDrawPropertiesFromViewOpts()
            myView.AssignTextPropertiesFromViewOpts()

            Dim N As Integer
            Dim ODevice As ZENLELIX.LorvoLix.Common.OutputDevices
            Dim Tag As String

            ODevice = xApp.App.OutputDevice

            N = myGrEnts.Count - 1

            For i As Integer = 0 To N

                Tag = myGrEnts(i).DisplayTag
                If Not Tag = "" Then
                    myGrEnts(i).DrawProperties = xApp.GetDrawPropertiesFromViewOpts(Tag, ODevice)
                    myGrEnts(i).TextProperties = xApp.GetTextPropertiesFromViewOpts(Tag, ODevice)
                End If

            Next

        End Sub

        ''' <summary>
        ''' A new empty view is created, and the copying of state is left to xApp.CloneObject.
        ''' </summary>
        Public Overrides Function Clone() As ZENLELIXCommon.cModelBase

            Dim RetObj As cBaseObject = New cGrView2D

            xApp.CloneObject(Me, RetObj)

            Return RetObj

        End Function

        Private Function AssignGhostProperties() As FunctionResponse

            myView.AssignGhostProperties()

        End Function

    End Class

    ''' <summary>
    ''' Adds a row range, a column range and margins to an ordinary view. This class only stores
    ''' them.
    ''' </summary>
    <cClassID("7a197380-a43c-4756-91fb-f54176224e9a")> Public Class cGrView2DCell
        Inherits cGrView2D

        Private myRow1 As Integer
        Private myRow2 As Integer
        Private myCol1 As Integer
        Private myCol2 As Integer

        Private myMargins As sMargins2D

        Public Sub New()

        End Sub

        Public Sub New(inRow1 As Integer, inRow2 As Integer, inCol1 As Integer, inCol2 As Integer)

            myRow1 = inRow1
            myRow2 = inRow2
            myCol1 = inCol1
            myCol2 = inCol2

        End Sub

        Public Property RowStart As Integer
            Get
                Return myRow1
            End Get
            Set(value As Integer)
                myRow1 = value
            End Set
        End Property

        Public Property RowEnd As Integer
            Get
                Return myRow2
            End Get
            Set(value As Integer)
                myRow2 = value
            End Set
        End Property

        Public Property ColStart As Integer
            Get
                Return myCol1
            End Get
            Set(value As Integer)
                myCol1 = value
            End Set
        End Property

        Public Property ColEnd As Integer
            Get
                Return myCol2
            End Get
            Set(value As Integer)
                myCol2 = value
            End Set
        End Property

        Public Property Margins As sMargins2D
            Get
                Return myMargins
            End Get
            Set(value As sMargins2D)
                myMargins = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Adds a parent view and clip bounds to an ordinary view. The constructor sets the view
    ''' through the View2D property, so the caption follows the supplied view.
    ''' </summary>
    <cClassID("63ff11f8-df03-4242-9ca0-8a4575d3d2ec")> Public Class cGrViewClip2D
        Inherits cGrView2D

        Private myParent As cGrView2D
        Private myClipBounds As sBounds2D

        Public Sub New(inView As sView2D, inBound As sBounds2D, inParent As cGrView2D)
            View2D = inView
            myParent = inParent
            myClipBounds = inBound
        End Sub

        Public Property ClipBounds As sBounds2D
            Get
                Return myClipBounds
            End Get
            Set(value As sBounds2D)
                myClipBounds = value
            End Set
        End Property

        Public Property Parent As cGrView2D
            Get
                Return myParent
            End Get
            Set(value As cGrView2D)
                myParent = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Zero-based collection of views, with typed access, automatic naming on Add and range-checked
    ''' removal.
    ''' </summary>
    <cClassID("13e45460-8833-493c-b902-6cee6531e3e5")> Public Class cGrViews2D
        Inherits cBaseObjectCollection

        Default Public Shadows ReadOnly Property Item(Index As Integer) As cGrView2D
            Get

                ' DirectCast throws if the stored item is not a cGrView2D.
                Return DirectCast(MyBase.Item(Index), cGrView2D)

            End Get
        End Property

        Public Overloads Sub Add(inObj As cGrView2D)

            MyBase.Add(inObj)

            ' An unnamed view takes the collection count after insertion, so the first one becomes
            ' "1". Names based on the count can repeat after removals. For example, add two views,
            ' remove one, and add an unnamed view: it gets "2" again.
            If inObj.IDName = "" Then inObj.IDName = CType(Count, String)

        End Sub

        ''' <summary>
        ''' An empty key falls back to the new object's own IDName. The view type string becomes the
        ''' caption. This goes straight to the base Add, so Add's numbering does not apply.
        ''' </summary>
        Public Function AddNew(inViewType As String, inKey As String) As cGrView2D

            Dim NewObj As New cGrView2D
            If inKey = "" Then inKey = NewObj.IDName
            NewObj.IDName = inKey

            NewObj.Caption = inViewType

            MyBase.Add(NewObj)

            Return NewObj

        End Function

        Public Overloads Sub Remove(Index As Integer)

            ' An index outside 0 to Count-1 is silently ignored rather than raising an error.
            If Index > Count() - 1 Or Index < 0 Then Exit Sub

            RemoveAt(Index)

        End Sub


    End Class

End Namespace
