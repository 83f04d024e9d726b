' Graphic entities for schematic symbols: a grid line that delegates drawing and resizing to a
' wrapped cGridLine2D, two symbol entities that only construct their base, and a section-cut line.
' The section line keeps its geometry in the inherited line myLin. It copies caption, line and
' draw properties into its sSectionCut2D symbol on every Draw2D call. Its SizingDirection decides
' how many sizing handles exist and how Draw2D, OnMouseMove and SelectAtPoint treat them. AlongX
' gets one midpoint handle that slides the whole line sideways. Option Compare Text makes this
' file's string comparisons case-insensitive.
Option Compare Text
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

    <cClassID("831c0ccb-40a3-4c12-bd00-b32947f922f9")>
    Public Class cGRGridLine
        Inherits cGrEntLine
        ''' <summary>
        ''' Supplied only by the second constructor; with the parameterless one it stays Nothing,
        ''' and both overrides below dereference it.
        ''' </summary>
        Private myGL As cGridLine2D

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal inGL As cGridLine2D)
            MyBase.New()
            myGL = inGL
        End Sub
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)

            myGL.Draw2D(inPaper, inViewer)

        End Sub
        Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
            ' Replaces the wrapped grid line's CLine with a new line through the two points; this
            ' entity's inherited line is not touched.
            myGL.CLine = New cLine2D(inX1, inY1, inX2, inY2)
        End Sub

    End Class

    <cClassID("146777b2-27b3-4173-87c9-faa4c6136465")>
    Public Class cGRSymbol2D
        Inherits cGraphicEntity
        Protected mySymb As sSymbol2D

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
    <cClassID("6120bcd1-6e4e-4c0d-b80c-e0affd303fa9")>
    Public Class cGRSymNorth
        Inherits cGraphicEntity

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <cClassID("df503c92-c78b-4677-9cb9-cc5bdc635b6f")>
    Public Class cGRSymSectionLine
        Inherits cGrEntLine
        Private mySymb As sSectionCut2D
        Private mySizing As SizingDirectionTypes

        Public Sub New()
            MyBase.New()
            Initialize()
        End Sub
        Public Sub New(ByVal inText As String, ByVal inMembTag As String, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D)
            MyBase.New(inPt1, inPt2)
            mySymb = New sSectionCut2D
            mySymb.CLine = New cLine2D(inPt1, inPt2)
            mySymb.MembTag = inMembTag
            mySymb.Caption = inText
            mySymb.TextProperties = New sTextProperties(System.Drawing.Color.Black, "Arial", 10)
            ' The cast reads DrawProperties as cGraphicObject declares it, the same member Draw2D
            ' and WriteToXML use.
            mySymb.DrawProperties = DirectCast(Me, cGraphicObject).DrawProperties
            Me.Caption = inText
            Initialize()
        End Sub
        Public Sub New(ByVal inSymb As sSectionCut2D)
            MyBase.New(inSymb.CLine)
            ' The given symbol is stored directly, and the base line is built from its CLine.
            mySymb = inSymb
            Caption = inSymb.Caption
            Initialize()
        End Sub
        Public Property SizingDirection() As SizingDirectionTypes
            Get
                Return mySizing
            End Get
            Set(ByVal value As SizingDirectionTypes)
                mySizing = value
                ' AlongX and AlongY get one rectangular handle; any other direction gets two
                ' circular handles for the endpoints. Handles start at (0, 0) with size 0.1 and
                ' are placed by Draw2D.
                Select Case mySizing
                    Case SizingDirectionTypes.AlongX, SizingDirectionTypes.AlongY
                        SizingHandles.Clear()
                        SizingHandles.AddNew(0.0, 0.0, 0.1, BasicShapeTypes.Rectangle, mySizing)
                    Case Else
                        SizingHandles.Clear()
                        SizingHandles.AddNew(0.0, 0.0, 0.1, BasicShapeTypes.Circle, mySizing)
                        SizingHandles.AddNew(0.0, 0.0, 0.1, BasicShapeTypes.Circle, mySizing)
                End Select
            End Set
        End Property
        Private Sub Initialize()
            Me.ClassCode = "SectionLine"
            Me.ClassName = "GrEntSymbXSLine"
            Me.IDName = xApp.GenerateUniqueObjectID(Me)
            Me.XMLTag = "SymbXSLine"
            ' Assigned to the field, bypassing the SizingDirection setter, so no handles are
            ' rebuilt here. Draw2D's other branches rely on handles at indexes 0 and 1 already
            ' being present.
            mySizing = SizingDirectionTypes.All
        End Sub
        Public Property Symbol2D() As sSectionCut2D
            Get
                Return mySymb
            End Get
            Set(ByVal value As sSectionCut2D)
                mySymb = value
            End Set
        End Property
        Public Overrides Property TextProperties() As sTextProperties
            Get
                Return mySymb.TextProps
            End Get
            Set(ByVal value As sTextProperties)
                mySymb.TextProps = value
                mySymb.DispTag = ""
            End Set
        End Property
        Public Overrides Function Clone() As cModelBase
            Dim NewItem As cBaseObject = New cGRSymSectionLine
            Dim LocalMe As cBaseObject = Me
            xApp.CloneObject(LocalMe, NewItem)
            Return NewItem
        End Function
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
            ' The symbol is refreshed from the entity on every draw, so direct edits to its
            ' caption, line or draw properties are overwritten here.
            With mySymb
                .Caption = Caption
                .CLine = myLin
                .DrawProps = DirectCast(Me, cGraphicObject).DrawProperties
                .Alive = True
                .Draw2D(inPaper, inViewer)
            End With
            If Selected Then
                Dim textProps As New sTextProperties(Color.Blue, "Arial", 0)
                Dim blackBorderDs As New sDrawProperties(Color.Black, 1, Color.WhiteSmoke, False, True)
                Select Case mySizing
                    Case SizingDirectionTypes.AlongX
                        ' AlongX keeps its single handle at the line's midpoint and labels it with
                        ' X only.
                        SizingHandles(0).SetPosition(myLin.GetMidPoint.X, myLin.GetMidPoint.Y)
                        textProps.VAlign = VerAlignTypes.Top
                        For i = 0 To SizingHandles.Count - 1
                            Dim midP As sPoint2D = SizingHandles(i).GetPoint
                            ' Labels sit one handle size off the handle along Y. The printed value
                            ' is scaled by myScaleFact and formatted as a length, so a handle at X
                            ' = 2.5 with myScaleFact 100 shows X= followed by 250 in the length
                            ' format.
                            midP.Y += xApp.SizingHandleSize
                            Dim [cStr] As String = "X=" & xApp.FormatValue(midP.X * myScaleFact, eDataTypes.Length)
                            inViewer.DrawTextAtPoint(inPaper, [cStr], textProps, midP, True, blackBorderDs)
                        Next

                    Case SizingDirectionTypes.All
                        With myLin
                            SizingHandles(0).SetPosition(.Pt1.X, .Pt1.Y)
                            SizingHandles(1).SetPosition(.Pt2.X, .Pt2.Y)
                        End With
                        textProps.VAlign = VerAlignTypes.Top

                        For i = 0 To SizingHandles.Count - 1
                            Dim midP As sPoint2D = SizingHandles(i).GetPoint
                            midP.Y += xApp.SizingHandleSize
                            Dim [cStr] As String = "X=" & xApp.FormatValue(midP.X * myScaleFact, eDataTypes.Length)
                            ' The Y value comes from the handle's own point, not from the shifted
                            ' label position.
                            [cStr] &= ", Y=" & xApp.FormatValue(SizingHandles(i).GetPoint.Y * myScaleFact, eDataTypes.Length)
                            inViewer.DrawTextAtPoint(inPaper, [cStr], textProps, midP, True, blackBorderDs)
                        Next

                    ' Other directions place the endpoint handles but draw no coordinate labels.
                    Case Else
                        With myLin
                            SizingHandles(0).SetPosition(.Pt1.X, .Pt1.Y)
                            SizingHandles(1).SetPosition(.Pt2.X, .Pt2.Y)
                        End With
                End Select

                ' Handles are shown only while the entity is selected and hidden otherwise.
                ' SelectAtPoint's visibility test in AlongX mode therefore depends on an earlier
                ' draw.
                SizingHandles.SetVisible(True)
                SizingHandles.Draw2D(inPaper, inViewer)
            Else
                SizingHandles.SetVisible(False)

            End If

        End Sub
        Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                .WriteValueLine("Caption", Caption, inTabs + 1)
                ' Endpoints go out as X and Y attributes via ToString, which uses the current
                ' culture's number format. The symbol's member tag and text properties are not
                ' written.
                .WriteAttributeLine("Pt1", inTabs + 1, {"X", myLin.Pt1.X.ToString, "Y", myLin.Pt1.Y.ToString})
                .WriteAttributeLine("Pt2", inTabs + 1, {"X", myLin.Pt2.X.ToString, "Y", myLin.Pt2.Y.ToString})
                ' LevelID and ZOrder are written only when nonempty or nonzero.
                If LevelID <> "" Then .WriteValueLine("LevelID", LevelID, inTabs + 1)
                If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
                Dim oDS As sDrawProperties = DirectCast(Me, cGraphicObject).DrawProperties
                oDS.WriteToXML(inFile, inTabs + 1)
                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
            Select Case mySizing
                Case SizingDirectionTypes.AlongX

                    Dim TempLin As cLine2D = myLin
                    Dim bChanged As Boolean = False
                    ' Dragging the AlongX handle gives both endpoints the mouse X and keeps their
                    ' Y: a line from (1, 0) to (3, 5) dragged to X = 4 becomes (4, 0) to (4, 5).
                    If SizingHandles(0).Selected Then
                        SizingHandles(0).SetPosition(inArgs.X, myLin.GetMidPoint.Y)
                        TempLin.Pt1.X = inArgs.X
                        TempLin.Pt2.X = inArgs.X
                        bChanged = True
                        myLin = TempLin
                    End If

                ' Every other direction, AlongY included, uses the base line's mouse handling.
                Case Else
                    MyBase.OnMouseMove(inArgs, inDrawMode)
            End Select
        End Sub
        Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
            Select Case mySizing
                Case SizingDirectionTypes.AlongX
                    ' The handle is hit-tested only while visible, that is, after Draw2D ran with
                    ' the entity selected.
                    If SizingHandles(0).Visible Then SizingHandles.SelectAtPoint(inX, inY)
                    If SizingHandles(0).Selected Then
                        Selected = True
                        Return True
                    End If

                    If myLin.SelectAtPoint(inX, inY) Then
                        Selected = True
                        Return True
                    Else
                    End If
                ' Any branch that finds no hit ends without Return, so Visual Basic returns the
                ' default False; Selected is never cleared here.
                Case Else
                    If MyBase.SelectAtPoint(inX, inY) Then
                        Selected = True
                        Return True
                    Else
                    End If
            End Select
        End Function
    End Class

End Namespace
