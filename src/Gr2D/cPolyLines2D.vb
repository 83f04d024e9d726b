' Holds an ordered set of 2D polylines and passes drawing, transforms, XML and graphic-file output
' and bounds updates on to each member in turn. Members live in a 1-based array whose upper bound
' is the count, so slot 0 is not used and the loops run from 1 to Count. It can also chain
' polylines that share end points into longer ones. It then builds a thickness-based outline
' around each chained polyline and patches those outlines where a polyline ends on itself or on an
' interior vertex of another polyline. The outline path runs GetCleanedOutlineBasedOnLRThickness,
' then GetConnectedPlines, then CombineOutlines, whose four joint handlers get their crossing
' points from FindNearestIntersectionPointWithPline.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

<ZENLELIX.ZENLELIXCommon.cClassIDAttribute("ba6349eb-a0d3-434b-aa75-75e9d1ea68f9")>
Public Class cPolyLines2D
  Implements iGraphicEntities2D
  Public IDName As String 'Useful for debugging, Meanful Name
  ''' <summary>
  ''' Index 0 is a placeholder and GetUpperBound(0) is the member count, so ReDim PLines(0) means an
  ''' empty collection and ReDim PLines(n) means n slots.
  ''' </summary>
  Public PLines() As cPolyLine2D
  ''' <summary>
  ''' Element name used by WriteToXML, which sets it to Polylines2D when it is empty.
  ''' </summary>
  Public XMLTag As String
  ''' <summary>
  ''' Copied by Duplicate; ReadFromXML declares a local of the same name, which hides this field
  ''' inside that method.
  ''' </summary>
  Public Tag As String

  ''' <summary>
  ''' Starts empty: the upper bound is 0, so Count returns 0.
  ''' </summary>
  Public Sub New()
    ReDim PLines(0)
  End Sub

  ''' <summary>
  ''' Allocates inCount slots and fills slots 1 to inCount with new polylines, so indexing right
  ''' after construction does not hit Nothing.
  ''' </summary>
  Public Sub New(ByVal inCount As Integer)
    ReDim PLines(inCount)
    For I As Integer = 1 To inCount
      PLines(I) = New cPolyLine2D
    Next
  End Sub

  ''' <summary>
  ''' Only members flagged Alive are drawn, but every slot up to Count must hold an object, because
  ''' Alive is read on each one.
  ''' </summary>
  Public Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
    For I As Integer = 1 To Me.Count
      If PLines(I).Alive = True Then
        PLines(I).Draw2D(inPaper, inViewer)
      End If
    Next
  End Sub
  Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  Public Sub Clip(inPg As cPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
    Dim CurCR As sBounds2D, Lim As Integer
    Dim PgB As New sBounds2D(0.0)
    inPg.UpdateBounds(PgB)
    Lim = Me.Count
    For I As Integer = 1 To Lim
      CurCR = New sBounds2D(0.0)
      PLines(I).UpdateBounds(CurCR)
      If CurCR.CheckOverlap(PgB) = True Then ' overlap between Pline and Polygon
      End If
    Next
  End Sub
  Public Sub Clip(inRect As cRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub

  ''' <summary>
  ''' Each polyline is flipped about the same axis on its own, and the inFlipAsGroup argument is not
  ''' read here.
  ''' </summary>
  Public Sub FlipAboutAxis(inAxis As FlipAxisTypes, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).FlipAboutAxis(inAxis)
    Next
  End Sub
  Public Overloads Sub FlipAboutLine(inLine As cLine2D, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).FlipAboutLine(inLine)
    Next
  End Sub
  Public Sub ScaleToFitInRectangle(inRect As cRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
  End Sub

  Public Sub Rotate(inAngle As Double) Implements iGraphicEntities2D.Rotate
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).Rotate(inAngle)
    Next
  End Sub
  Public Sub Rotate(inCx As Double, inCy As Double) Implements iGraphicEntities2D.Rotate
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).Rotate(inCx, inCy)
    Next
  End Sub
  Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Move
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).Move(inDx, inDy)
    Next
  End Sub

  Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Scale
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).Scale(inDx, inDy)
    Next
  End Sub
  Public Sub MirrorAboutX()
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).MirrorAboutX()
    Next
  End Sub
  Public Sub MirrorAboutY()
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      PLines(I).MirrorAboutY()
    Next
  End Sub
  ''' <summary>
  ''' Maps the whole set into a trapezoid in three steps: translate its bounding box to the origin,
  ''' stretch that box to BotWidth by Height, then narrow each point by its height and shear it by
  ''' TopOffset. Example: BotWidth 10, TopWidth 6, Height 4. The point (10,4) gets W1 = 4*(10/10) =
  ''' 4 and X = 10 - 4/4*4 = 6, so the top edge shrinks to TopWidth while points at Y = 0 keep their
  ''' X.
  ''' </summary>
  Public Sub FitInTrapezoid(inTrep As cTrapezoid2D)
    Dim AR As New sBounds2D(0.0)
    Dim W1 As Double, W2 As Double, dW1 As Double
    Dim JLm As Integer, KLm As Integer
    Dim X As Double, Y As Double
    Dim Sx As Double, Sy As Double, S1 As Double
    ' Bounds come only from Alive members, but the move, scale and warp below apply to every
    ' member.
    Me.UpdateBounds(AR)

    Me.Move(-AR.MinX, -AR.MinY)
    ' A box with zero width or height makes Sx or Sy infinite or NaN under Double division.
    Sx = inTrep.BotWidth / AR.Width
    Sy = inTrep.Height / AR.Height
    Me.Scale(Sx, Sy)
    ' The warp assumes the box now starts at (0,0) and spans exactly BotWidth by Height, which the
    ' move and scale above guarantee.
    dW1 = (inTrep.BotWidth - inTrep.TopWidth)
    For J As Integer = 1 To Me.Count
      JLm = PLines(J).Points.Count
      For K As Integer = 1 To JLm
        X = PLines(J).Points(K).X
        Y = PLines(J).Points(K).Y
        W1 = dW1 * (X / inTrep.BotWidth)
        PLines(J).Points.Points(K).X = X - W1 / inTrep.Height * Y
      Next K
    Next J
    ' Shear that slides each point right by TopOffset times its fraction of the height, so the top
    ' edge starts TopOffset from the bottom-left corner.
    S1 = inTrep.TopOffset / inTrep.Height
    For J As Integer = 1 To Me.Count
      KLm = PLines(J).Points.Count
      For K As Integer = 1 To KLm
        X = PLines(J).Points(K).X
        Y = PLines(J).Points(K).Y
        PLines(J).Points.Points(K).X = X + S1 * Y
      Next K
    Next J
  End Sub

  Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile

  End Function

  ''' <summary>
  ''' Writes each Alive member to the graphic file in order and leaves the rest out.
  ''' </summary>
  Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      If PLines(I).Alive = True Then
        PLines(I).WriteToGraphicFile(inGRF)
      End If
    Next
  End Function

  ''' <summary>
  ''' The Count value written is the full array count, Alive or not, while only Alive members are
  ''' written. ReadFromXML trims its array to the number of polyline nodes it actually reads.
  ''' </summary>
  Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
    If XMLTag = "" Then XMLTag = "Polylines2D"
    Dim NP As Integer = Me.Count
    With inFile
      .WriteNodeStart(XMLTag, inTabs)
      .WriteValueLine("Count", CDbl(NP), inTabs + 1)
      For I As Integer = 1 To NP
        If PLines(I).Alive Then
          PLines(I).WriteToXML(inFile, inTabs + 1)
        End If
      Next
      .WriteNodeEnd(XMLTag, inTabs)
    End With
  End Sub

  ''' <summary>
  ''' Reads tag lines until EOF or the closing tag. A Count line reallocates the array, so a Count
  ''' met after some polyline nodes would drop those already read. When there are more polyline
  ''' nodes than Count announced, the array grows 10 slots at a time.
  ''' </summary>
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
    Dim Tag As String, CP As Integer
    Dim Lm As Integer
    Dim Done As Boolean
    Do Until inFile.EOF
      inFile.ReadNextLine()
      Tag = inFile.TagText
      Select Case Tag
        Case "Count"
          Lm = inFile.ValInteger
          ReDim PLines(Lm)
        Case "Polyline2D", "Pline2D"
          CP = CP + 1
          If CP > Lm Then
            Lm = Lm + 10
            ReDim Preserve PLines(Lm)
          End If
          ' Slots made by ReDim hold Nothing until a node fills them, so one is created here
          ' before the polyline reads its own content up to its matching closing tag.
          If PLines(CP) Is Nothing Then PLines(CP) = New cPolyLine2D
          PLines(CP).ReadFromXML(inFile, "/" + inFile.TagText)
        ' On the closing tag the array is cut back to the number of nodes read, so Count matches
        ' the content. If EOF comes first, no trim happens and surplus slots stay Nothing.
        Case inEndTag, "/Polylines2D"
          If CP < Lm Then
            ReDim Preserve PLines(CP)
          End If
          Exit Do
      End Select
    Loop
  End Sub

  ''' <summary>
  ''' Get returns Nothing for any index outside 1 to Count. Set on an index past Count grows the
  ''' array to that index, leaving the slots in between as Nothing. For example, with Count 3,
  ''' setting index 5 makes Count 5 and slot 4 Nothing. Indexes of 0 or less are ignored.
  ''' </summary>
  Default Public Property PolyLine(ByVal Index As Integer) As cPolyLine2D
    Get
      If Index > 0 And Index <= Me.Count Then
        Return PLines(Index)
      Else
        Return Nothing
      End If
    End Get
    Set(value As cPolyLine2D)
      If Index > 0 And Index <= Me.Count Then
        PLines(Index) = value
      ElseIf Index > 0 Then
        ReDim Preserve PLines(Index)
        PLines(Index) = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Interface entry for the count; it only forwards to Count.
  ''' </summary>
  Public Function Count1() As Integer Implements iGraphicEntities2D.Count
    Return Me.Count
  End Function
  ''' <summary>
  ''' Goes through the default property, so an out-of-range index gives Nothing instead of an
  ''' exception.
  ''' </summary>
  Public Function Item(Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
    Return PolyLine(Index)
  End Function
  Public Sub SetItemDrawProperties(Index As Integer, inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
    ' Indexes the array directly, so an index outside 0 to Count raises IndexOutOfRangeException.
    PLines(Index).DrawProps = inProps
  End Sub
  Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
    Return FunctionResponse.OK
  End Function
  Public Sub SetItemTextProperties(Index As Integer, inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
  End Sub
  Public Sub AssignDispTag(inTag As String) Implements iGraphicEntities2D.AssignDispTag
    Dim I As Integer, Lm As Integer
    Lm = Me.Count
    For I = 1 To Lm
      PLines(I).DisplayTag = inTag
    Next
  End Sub
  Public Sub SetItem(Index As Integer, inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
    ' CType needs inVal to be a cPolyLine2D (or Nothing); the setter's growth rules then apply.
    PolyLine(Index) = CType(inVal, cPolyLine2D)
  End Sub
  Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious

  End Sub
  Public Sub SetItemArrowProperties(Index As Integer, inAr1 As sArrowHead, inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
  End Sub
  Public Sub Clear() Implements iGraphicEntities2D.Clear
    ' Drops all members by going back to the single unused slot 0.
    ReDim PLines(0)
  End Sub

  ''' <summary>
  ''' Grows by one slot and stores the given reference itself, not a copy.
  ''' </summary>
  Public Sub Add(ByVal inPg As cPolyLine2D)
    Dim N As Integer
    N = Me.Count + 1
    ReDim Preserve PLines(N)
    PLines(N) = inPg
  End Sub
  ''' <summary>
  ''' Appends the other collection's members as shared references, so later edits to those polylines
  ''' show up in both collections.
  ''' </summary>
  Public Sub Add(ByVal inPLs As cPolyLines2D)
    Dim I As Integer, N As Integer, Ns As Integer
    Ns = inPLs.Count
    N = Me.Count
    ReDim Preserve PLines(N + Ns)
    For I = 1 To Ns
      PLines(N + I) = inPLs(I)
    Next
  End Sub
  Public Sub SetDrawProps(ByVal inVal As sDrawProperties)
    Dim L As Integer
    L = Me.Count
    For I As Integer = 1 To L
      PLines(I).DrawProps = inVal
    Next
  End Sub
  ''' <summary>
  ''' Builds one cLines2D by adding each member's own GetLines result in order, Alive or not.
  ''' </summary>
  Public Function GetLines() As cLines2D
    Dim Ln As cLines2D
    Dim L As New cLines2D
    Dim Lm As Integer
    Dim cL As Integer
    Lm = Me.Count
    For cL = 1 To Lm
      Ln = PLines(cL).GetLines
      L.Add(Ln)
    Next
    Return L
  End Function

  ''' <summary>
  ''' Groups polylines whose end points coincide into chains and returns one merged polyline per
  ''' chain. For each unused polyline I, the chain grows rightwards from its last point and then
  ''' leftwards from its first point, and the index list is stored as text. Example: A from (0,0) to
  ''' (1,0) and B from (2,0) to (1,0). B's end meets A's end, so B is reversed and the chain becomes
  ''' A then B, merged as (0,0), (1,0), (2,0). Reversals change the members of this collection in
  ''' place.
  ''' </summary>
  Public Function GetConnectedPlines() As cPolyLines2D
    Dim I As Integer, J As Integer, K As Integer, L As Integer
    Dim ConList As String, TempArray() As Integer
    Dim NP As Integer = Me.Count
    Dim ToBeCombined(0) As String
    Dim ToBeComb As Integer = 0
    Dim NTBC As Integer
    Dim NC As Integer
    ' Holds NP+1 flags; slot 0 is unused and the helpers read UBound as the last polyline index.
    Dim Connected(NP) As Boolean
    For I = 1 To NP
      If Connected(I) = False Then
        Connected(I) = True
        ToBeComb = ToBeComb + 1
        ReDim Preserve ToBeCombined(ToBeComb)
        ' Str puts a leading space before positive numbers; the list is later split back into
        ' integers.
        ConList = Str(I)
        FindContLineOnRight(ConList, I, Connected, True, True, True)
        FindContLineOnLeft(ConList, I, Connected, True, True, True)
        ToBeCombined(ToBeComb) = ConList
      End If
    Next I
    ' The constructor fills each output slot with a fresh polyline, so only its Points need
    ' assigning.
    Dim outPLs As New cPolyLines2D(ToBeComb)
    For I = 1 To ToBeComb
      ConList = ToBeCombined(I)
      ' The parsed array is read as 1-based, with its upper bound used as the number of indexes in
      ' the chain.
      TempArray = xApp.ParseListToArray(ConList)
      NTBC = UBound(TempArray)
      If NTBC > 0 Then
        NP = TempArray(1)
        ' The first polyline's points are taken from a duplicate, so appending later points does
        ' not change the source polyline.
        outPLs.PLines(I).Points = PLines(NP).Duplicate.Points 'copy the first PL
        For J = 2 To NTBC
          NP = TempArray(J)
          NC = PLines(NP).Points.Count
          ' Starts at point 2, because point 1 of each following polyline lies on the previous
          ' one's last point, and copying it would double the joint vertex.
          For K = 2 To NC
            outPLs.PLines(I).Points.Add(PLines(NP).Points(K))
          Next K
        Next J
      End If
    Next I
    Return outPLs
  End Function
  ''' <summary>
  ''' Searches from the first unused polyline whose first or last point lies on the current
  ''' polyline's last point. It reverses that polyline when needed so its first point meets the
  ''' chain end, appends its index, marks it used and recurses from it. The search stops at the
  ''' first match, so at a branch point only one continuation is followed.
  ''' </summary>
  Private Sub FindContLineOnRight(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, Optional CheckTag As Boolean = True, Optional CheckHidden As Boolean = True, Optional CheckDispTag As Boolean = True)
    Dim NP As Integer, NL As Integer
    NP = PLines(curIndex).Points.Count
    NL = UBound(isJoined)
    Dim curP1 As sPoint2D = PLines(curIndex).Points(1)
    Dim curP2 As sPoint2D = PLines(curIndex).Points(NP)
    Dim L1 As Integer, NPu As Integer
    Dim Pu1 As sPoint2D, Pu2 As sPoint2D

    For I As Integer = 1 To NL
      If Not isJoined(I) Then
        NPu = PLines(I).Points.Count
        Pu1 = PLines(I).Points(1)
        Pu2 = PLines(I).Points(NPu)
        If curP2.CheckOnPoint(Pu1) OrElse curP2.CheckOnPoint(Pu2) = True Then
          'need to rearange the order of Pline2D Points
          If curP2.CheckOnPoint(Pu2) Then
            PLines(I).Reverse()
          End If
          oldConList = oldConList + " " + Str(I)
          isJoined(I) = True
          FindContLineOnRight(oldConList, I, isJoined, True, True, True)
          Return
        End If
      End If
    Next I
  End Sub
  ''' <summary>
  ''' Mirror of the rightward search, working from the current polyline's first point. A match is
  ''' reversed when its first point touches, so its last point meets the chain start, and its index
  ''' is put at the front of the list.
  ''' </summary>
  Private Sub FindContLineOnLeft(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, Optional CheckTag As Boolean = True, Optional CheckHidden As Boolean = True, Optional CheckDispTag As Boolean = True)
    Dim NP As Integer, NL As Integer
    NP = PLines(curIndex).Points.Count
    NL = UBound(isJoined)
    Dim curP1 As sPoint2D = PLines(curIndex).Points(1)
    Dim curP2 As sPoint2D = PLines(curIndex).Points(NP)
    Dim L1 As Integer, NPu As Integer
    Dim Pu1 As sPoint2D, Pu2 As sPoint2D

    For I As Integer = 1 To NL
      If Not isJoined(I) Then
        NPu = PLines(I).Points.Count
        Pu1 = PLines(I).Points(1)
        Pu2 = PLines(I).Points(NPu)
        If curP1.CheckOnPoint(Pu1) OrElse curP1.CheckOnPoint(Pu2) = True Then
          'need to rearange the order of Pline2D Points
          If curP1.CheckOnPoint(Pu1) Then
            PLines(I).Reverse()
          End If
          oldConList = Str(I) + " " + oldConList
          isJoined(I) = True
          FindContLineOnLeft(oldConList, I, isJoined, True, True, True)
          Return
        End If
      End If
    Next I
  End Sub
  Public Function GetUniqueOrdinates(Optional ByVal inOrdinate As String = "X", Optional isSort As Boolean = True) As Double()
    Dim I As Integer, J As Integer
    Dim OutTemp() As Double = {0.0}
    Return OutTemp
  End Function


  ''' <summary>
  ''' Gathers the points of every member, Alive or not, into one list, then drops coincident points
  ''' through cPoints2D.RemoveDuplicates.
  ''' </summary>
  Public Function GetUniquePoints() As cPoints2D
    Dim I As Integer, J As Integer
    Dim NL As New cPoints2D
    Dim Lm As Integer
    Lm = Me.Count
    For cL As Integer = 1 To Lm
      NL.Add(PLines(cL).Points)
    Next
    NL.RemoveDuplicates()
    Return NL
  End Function
  ''' <summary>
  ''' Widens the caller's bounds by each Alive member in turn, so the caller must pass in an
  ''' initialised bound.
  ''' </summary>
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
    Dim Lim As Integer
    Lim = Me.Count
    For I As Integer = 1 To Lim
      If PLines(I).Alive Then PLines(I).UpdateBounds(inBound)
    Next
  End Sub
  ''' <summary>
  ''' The count is the array's upper bound because slot 0 is unused; an unallocated array counts as
  ''' 0.
  ''' </summary>
  Public Function Count() As Integer
    If PLines IsNot Nothing Then
      Return PLines.GetUpperBound(0)
    Else
      Return 0
    End If
  End Function
  ''' <summary>
  ''' Makes a deep copy: each member is replaced by its own Duplicate, and XMLTag and Tag are
  ''' carried over while IDName is not.
  ''' </summary>
  Public Function Duplicate() As cPolyLines2D
    Dim Lim As Integer = Me.Count
    Dim X As cPolyLines2D = New cPolyLines2D(Lim)
    For I As Integer = 1 To Lim
      X.PLines(I) = PLines(I).Duplicate
    Next
    X.XMLTag = XMLTag
    X.Tag = Tag
    Return X
  End Function
  ''' <summary>
  ''' Builds a thick outline per polyline from left and right thickness values stored in point tags.
  ''' With more than one member, this collection's array is first replaced by the chained polylines,
  ''' so the call changes the object it runs on.
  ''' </summary>
  Public Function GetCleanedOutlineBasedOnLRThickness() As cPolyLines2D
    Dim outPLs As cPolyLines2D
    Dim NPL As Integer = Me.Count
    If NPL > 1 Then
      PLines = GetConnectedPlines.PLines
    End If
    NPL = Me.Count
    outPLs = New cPolyLines2D(NPL)
    'NOW DO PROCESSING  TO GET THE ACTUAL OUTLINE DEPENDING ON SECTION L/R  THICKNESS
    Dim I As Integer, Npts As Integer, L1 As Integer, J As Integer
    Dim sPts As String
    Dim sArraySec() As String, Sec As sPoint2D, Tbl() As Double, Tbr() As Double

    For I = 1 To NPL
      ' The count of segments, since segment J runs from point J to J+1. Its thickness comes from
      ' the tag of its end point J+1.
      Npts = PLines(I).Points.Count - 1
      ReDim Tbl(Npts)
      ReDim Tbr(Npts)
      For J = 1 To Npts
        Sec = PLines(I).Points(J + 1) 'sec will have the thickness data in its tag
        sPts = Sec.Tag
        ' A tag like 5\3 gives left 5 and right 3, and a single value sets both sides. An empty
        ' tag repeats the previous segment's values, and for segment 1 that is the zero in slot 0.
        ' Val reads only a leading number, so text that is not numeric gives 0.
        If sPts <> "" Then
          sArraySec = sPts.Split("\".ToCharArray())
          If sArraySec.GetUpperBound(0) = 1 Then
            Tbl(J) = CDbl(Val(sArraySec(0)))
            Tbr(J) = CDbl(Val(sArraySec(1)))
          Else
            Tbl(J) = CDbl(Val(sPts))
            Tbr(J) = CDbl(Val(sPts))
          End If
        Else
          Tbl(J) = Tbl(J - 1)
          Tbr(J) = Tbr(J - 1)
        End If
        ' Records the values used on the polyline's Tag as left\right for segment 1, then |left
        ' for each later segment. Example: point tags 5\3, empty and 4 give Tbl 5,5,4, Tbr 3,3,4
        ' and the Tag 5\3|5|4.
        If J = 1 Then
          PLines(I).Tag = Tbl(J).ToString + "\" + Tbr(J).ToString
        Else
          PLines(I).Tag = PLines(I).Tag + "|" + Tbl(J).ToString
        End If
      Next J
      ' Goes through the default-property setter; the offset is built from the per-segment arrays,
      ' with slot 0 unused.
      outPLs(I) = PLines(I).GetDoubleOffsetPLine(Tbl, Tbr)
    Next
    outPLs = CombineOutlines(Me, outPLs)
    Return outPLs
  End Function
  ''' <summary>
  ''' Changes the outlines in place and returns the same inOLs object. First it patches polylines
  ''' whose first or last point touches one of their own interior vertices. Then it patches every
  ''' ordered pair where one polyline's end touches an interior vertex of another. Finally it flags
  ''' outline vertices that coincide with centreline vertices.
  ''' </summary>
  Private Function CombineOutlines(inPLs As cPolyLines2D, inOLs As cPolyLines2D) As cPolyLines2D
    Dim i1 As Integer
    'Try to find any self-joint at a point coinciding to the points of outline provided with the thickness info
    Dim Npls As Integer = inPLs.Count
    For i1 = 1 To Npls
      Dim Npts1 As Integer = inPLs(i1).Points.Count
      Dim p11 As sPoint2D = inPLs(i1).Points(1)
      Dim p12 As sPoint2D = inPLs(i1).Points(Npts1)
      ' Only interior vertices 2 to N-1 count as joints. A match with the first point takes
      ' precedence, so the last-point check runs only when the first point does not touch that
      ' vertex.
      For k1 As Integer = 2 To Npts1 - 1
        If p11.CheckOnPoint(inPLs(i1).Points(k1)) Then
          'self-joint at 'A' (1 to k1)
          ModifySelfOutlineFor1ToKJoint(i1, k1, inPLs, inOLs)
        ElseIf p12.CheckOnPoint(inPLs(i1).Points(k1)) Then
          'self-Joint At 'C (end to k1)
          ModifySelfOutlineForNToKJoint(i1, k1, inPLs, inOLs)
        End If
      Next

    Next i1
    'Now consider other PLines which share a point on the Border Outline of the PL under consideration
    For i1 = 1 To Npls
      Dim Npts1 As Integer = inPLs(i1).Points.Count
      Dim p11 As sPoint2D = inPLs(i1).Points(1)
      Dim p12 As sPoint2D = inPLs(i1).Points(Npts1)
      ' i2 is the polyline whose interior vertex is touched and i1 the one whose end touches it.
      ' The handlers take the touched polyline first.
      For i2 As Integer = 1 To Npls
        If i1 <> i2 Then
          Dim Npts2 As Integer = inPLs(i2).Points.Count
          For k2 As Integer = 2 To Npts2 - 1
            If p11.CheckOnPoint(inPLs(i2).Points(k2)) Then
              ModifyOutlineJForPLI1ToKJoint(i2, i1, k2, inPLs, inOLs)
            ElseIf p12.CheckOnPoint(inPLs(i2).Points(k2)) Then
              ModifyOutlineJForPLINToKJoint(i2, i1, k2, inPLs, inOLs)
            End If
          Next k2
        End If
      Next i2
    Next i1

    'Check the outline on each PLine for duplicate points (Caused in the earlier process)
    For i1 = 1 To Npls
      Dim NPts As Integer, NpOutline As Integer
      NPts = inPLs(i1).Points.Count
      NpOutline = inOLs(i1).Points.Count
      ' For each outline vertex i2 lying on a centreline vertex of the same polyline, the indexes
      ' of its two neighbouring outline edges, i2-1 and i2, are appended to DummyLineID. Example:
      ' a match at vertex 5 appends 4 and 5.
      For i2 As Integer = 1 To NpOutline
        Dim pt As sPoint2D = inOLs(i1).Points(i2)
        For i3 As Integer = 1 To NPts
          If pt.CheckOnPoint(inPLs(i1).Points(i3)) Then
            Dim N9 As Integer = inOLs(i1).DummyLineID.GetUpperBound(0)
            ReDim Preserve inOLs.PLines(i1).DummyLineID(N9 + 2)
            inOLs.PLines(i1).DummyLineID(N9 + 1) = i2 - 1
            inOLs.PLines(i1).DummyLineID(N9 + 2) = i2
          End If
        Next
      Next
    Next

    Return inOLs
  End Function
  ''' <summary>
  ''' Handles a polyline whose first point lies on its own vertex inK. It looks for where the
  ''' outline's first edge and its reversed second-last edge cross outline edges 3 to NOPts-4. Those
  ''' two crossings and the joint point are put into the outline near the hit edge, and the
  ''' outline's ends are reset to meet at them. If either search finds nothing, the outline is left
  ''' unchanged.
  ''' </summary>
  Private Function ModifySelfOutlineFor1ToKJoint(inI As Integer, inK As Integer, ByRef inPls As cPolyLines2D, inOLs As cPolyLines2D) As FunctionResponse
    Dim i1 As Integer, il1 As Integer, kl1 As Integer
    Dim L1 As cLine2D, L2 As cLine2D, L3 As cLine2D, L4 As cLine2D, L5 As cLine2D
    Dim NOPts As Integer
    Dim OL As cPolyLine2D = inPls(inI), Outline As cPolyLine2D = inOLs(inI)
    Dim iPt As sPoint2D

    NOPts = Outline.Points.Count
    'Find Intersection of Outline Edge with rest of Outline (leaving out first and last Edge)
    L1 = New cLine2D(Outline.Points(NOPts - 1), Outline.Points(NOPts))
    L2 = New cLine2D(Outline.Points(1), Outline.Points(2))
    L3 = New cLine2D(Outline.Points(NOPts - 1), Outline.Points(NOPts - 2))
    L4 = New cLine2D()
    Dim RP() As sPoint2D, iP1 As sPoint2D, iP2 As sPoint2D
    ReDim RP(0)
    'Check for intersection of L1 with rest of outline (except L2 & L3)
    For i1 = 3 To NOPts - 4
      L4.Pt1 = Outline.Points(i1)
      L4.Pt2 = Outline.Points(i1 + 1)
      If mVectors.SegmentIntersection2D(L1, L4, RP) = LineLineChecks.Intersect Then
        iPt = RP(1)
        iPt.Tag = "Valid"
      End If
    Next
    'L2 could only meet the outline after point 2nd point
    iP1 = FindNearestIntersectionPointWithPline(L2, Outline, 3, NOPts - 4)
    'L3 could only meet the outline before point second last point
    iP2 = FindNearestIntersectionPointWithPline(L3, Outline, 3, NOPts - 4)
    If iP1.Tag = "" Or iP2.Tag = "" Then Exit Function 'No valid intersection points were found
    'Now add these two points to outline Pline
    Dim i2 As Integer, OutlineA As cPolyLine2D
    Dim kk As sPoint2D = OL.Points(inK)
    ' Each Tag carries the index of the outline edge that was hit, written by
    ' FindNearestIntersectionPointWithPline.
    il1 = Integer.Parse(iP1.Tag)
    i2 = Integer.Parse(iP2.Tag)
    OutlineA = inOLs.PLines(inI)
    ' The gap between the two hit edges picks the edit. At 1 the shared vertex becomes iP1 and the
    ' joint and iP2 follow. At 2 the two vertices after il1 are overwritten with iP1 and the
    ' joint, and iP2 is inserted. Otherwise all three points are inserted without overwriting.
    Select Case System.Math.Abs(i2 - il1)
      Case 1
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points.InsertPoint(kk, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case 2
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points(il1 + 2) = kk
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case Else
        OutlineA.Points.InsertPoint(iP1, il1)
        OutlineA.Points.InsertPoint(kk, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
    End Select
    ' The count is read again after the insertions. Setting the first point to iP1 and the last
    ' two to iP2 and the joint trims the outline's tails back to the crossings.
    NOPts = OutlineA.Points.Count
    OutlineA.Points(1) = iP1
    OutlineA.Points(NOPts - 1) = iP2
    OutlineA.Points(NOPts) = kk
  End Function
  ''' <summary>
  ''' Handles a polyline whose last point lies on its own vertex inK. It finds the outline edge
  ''' containing that vertex and casts the edges before and after it as search lines. The crossings
  ''' are found away from that neighbourhood and spliced in together with the joint point.
  ''' </summary>
  Private Function ModifySelfOutlineForNToKJoint(inI As Integer, inK As Integer, ByRef inPls As cPolyLines2D, inOLs As cPolyLines2D) As FunctionResponse
    Dim i1 As Integer, il1 As Integer, kl1 As Integer
    Dim L1 As cLine2D, L2 As cLine2D, L3 As cLine2D, L4 As cLine2D, L5 As cLine2D
    Dim NOPts As Integer
    Dim OL As cPolyLine2D = inPls(inI), Outline As cPolyLine2D = inOLs(inI)
    Dim iPt As sPoint2D

    NOPts = Outline.Points.Count
    Dim Pt2 As sPoint2D = OL.Points(inK)
    Dim iEdge As Integer = Outline.GetLineIDContainingPoint(Pt2)
    ' The edge before and the edge after must exist, so edge indexes below 2 or above NOPts-2
    ' leave the outline unchanged.
    If iEdge < 2 Or iEdge > NOPts - 2 Then Exit Function 'Something wrong

    'Draw Search lines (Lines A & B, mentioned as L2 & L3 just above
    L1 = New cLine2D(Outline.Points(iEdge), Outline.Points(iEdge + 1))
    L2 = New cLine2D(Outline.Points(iEdge), Outline.Points(iEdge - 1))
    L3 = New cLine2D(Outline.Points(iEdge + 1), Outline.Points(iEdge + 2))
    L4 = New cLine2D()
    Dim RP() As sPoint2D, iP1 As sPoint2D, iP2 As sPoint2D
    ReDim RP(0)
    'Check for intersection of L1 with rest of outline (except L2 & L3)
    For i1 = 1 To NOPts - 1
      If i1 <> iEdge And i1 <> iEdge - 1 And i1 <> iEdge + 1 Then
        L4.Pt1 = Outline.Points(i1)
        L4.Pt2 = Outline.Points(i1 + 1)
        If mVectors.SegmentIntersection2D(L1, L4, RP) = LineLineChecks.Intersect Then
          iPt = RP(1)
          iPt.Tag = "Valid"
        End If
      End If
    Next
    'L2 could only meet the outline after point iEdge + 1
    iP1 = FindNearestIntersectionPointWithPline(L3, Outline, 1, NOPts - 1, iEdge - 2, iEdge + 2)
    'L3 could only meet the outline before point iEdge - 1
    iP2 = FindNearestIntersectionPointWithPline(L2, Outline, 1, NOPts - 1, iEdge - 2, iEdge + 2)
    If iP1.Tag = "" Or iP2.Tag = "" Then Exit Function  'No valid intersection points were found
    'Now add these two points to outline Pline
    Dim i2 As Integer, OutlineA As cPolyLine2D
    il1 = Integer.Parse(iP1.Tag)
    i2 = Integer.Parse(iP2.Tag)
    OutlineA = inOLs.PLines(inI)
    Select Case System.Math.Abs(i2 - il1)
      Case 1
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points.InsertPoint(Pt2, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case 2
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points(il1 + 2) = Pt2
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case Else
        OutlineA.Points.InsertPoint(iP1, il1)
        OutlineA.Points.InsertPoint(Pt2, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
    End Select
    ' The edge holding the joint is looked up again because the insertions above shifted the
    ' indexes. Its start becomes iP2, the joint is inserted there, and the vertex two further on
    ' becomes iP1.
    iEdge = inOLs(inI).GetLineIDContainingPoint(Pt2)
    OutlineA.Points(iEdge) = iP2
    OutlineA.Points.InsertPoint(Pt2, iEdge)
    OutlineA.Points(iEdge + 2) = iP1

  End Function
  ''' <summary>
  ''' Handles polyline inI whose first point lies on interior vertex inK of polyline inJ. Search
  ''' lines come from the end edges of outline I, and every edge of outline J is searched. The
  ''' crossings and the joint point are spliced into outline J, and then outline I's first point and
  ''' last two points are set so it ends on those points.
  ''' </summary>
  Private Function ModifyOutlineJForPLI1ToKJoint(inJ As Integer, inI As Integer, inK As Integer, ByRef inPls As cPolyLines2D, inOLs As cPolyLines2D) As FunctionResponse
    Dim i1 As Integer, il1 As Integer, kl1 As Integer
    Dim L1 As cLine2D, L2 As cLine2D, L3 As cLine2D, L4 As cLine2D, L5 As cLine2D
    Dim NOPts As Integer, NOPtsI As Integer
    Dim J As cPolyLine2D = inPls(inI), OutJ As cPolyLine2D = inOLs(inJ), OutI As cPolyLine2D = inOLs(inI)
    Dim iPt As sPoint2D

    NOPts = OutJ.Points.Count
    NOPtsI = OutI.Points.Count
    'Find Intersection of Outline Edge with rest of Outline (leaving out first and last Edge)
    L1 = New cLine2D(OutI.Points(NOPtsI - 1), OutI.Points(NOPtsI))
    L2 = New cLine2D(OutI.Points(1), OutI.Points(2))
    L3 = New cLine2D(OutI.Points(NOPtsI - 1), OutI.Points(NOPtsI - 2))
    L4 = New cLine2D()
    Dim RP() As sPoint2D, iP1 As sPoint2D, iP2 As sPoint2D
    ReDim RP(0)
    'Check for intersection of L1 with rest of outline (except L2 & L3)
    For i1 = 1 To NOPts - 1
      L4.Pt1 = OutJ.Points(i1)
      L4.Pt2 = OutJ.Points(i1 + 1)
      If mVectors.SegmentIntersection2D(L1, L4, RP) = LineLineChecks.Intersect Then
        iPt = RP(1)
        iPt.Tag = "Valid"
      End If
    Next
    'L2 could only meet the outline after point 2nd point
    iP1 = FindNearestIntersectionPointWithPline(L2, OutJ, 1, NOPts - 1)
    'L3 could only meet the outline before point second last point
    iP2 = FindNearestIntersectionPointWithPline(L3, OutJ, 1, NOPts - 1)
    If iP1.Tag = "" Or iP2.Tag = "" Then Exit Function  'No valid intersection points was found
    'Now add these two points to outline Pline
    Dim i2 As Integer, OutlineA As cPolyLine2D
    ' The joint is the vertex of polyline J's centreline that polyline I's first point lies on.
    Dim kk As sPoint2D = inPls(inJ).Points(inK)
    il1 = Integer.Parse(iP1.Tag)
    i2 = Integer.Parse(iP2.Tag)
    OutlineA = inOLs.PLines(inJ)
    Select Case System.Math.Abs(i2 - il1)
      Case 1
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points.InsertPoint(kk, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case 2
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points(il1 + 2) = kk
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case Else
        OutlineA.Points.InsertPoint(iP1, il1)
        OutlineA.Points.InsertPoint(kk, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
    End Select
    'Now Find intersection point with other side
    OutlineA = inOLs.PLines(inI)
    NOPtsI = OutlineA.Points.Count
    OutlineA.Points(1) = iP1
    OutlineA.Points(NOPtsI - 1) = iP2
    OutlineA.Points(NOPtsI) = kk
  End Function
  Private Function ModifyOutlineJForPLINToKJoint(inJ As Integer, inI As Integer, inK As Integer, ByRef inPls As cPolyLines2D, inOLs As cPolyLines2D) As FunctionResponse
    Dim i1 As Integer, il1 As Integer, kl1 As Integer
    Dim L1 As cLine2D, L2 As cLine2D, L3 As cLine2D, L4 As cLine2D, L5 As cLine2D
    Dim NOPts As Integer, NOPtsI As Integer, NOP1 As Integer
    Dim J As cPolyLine2D = inPls(inI), OutJ As cPolyLine2D = inOLs(inJ), OutI As cPolyLine2D = inOLs(inI)
    Dim iPt As sPoint2D

    NOPts = OutJ.Points.Count
    NOPtsI = OutI.Points.Count
    Dim Pt2 As sPoint2D = inPls(inJ).Points(inK)
    NOP1 = OutI.GetLineIDContainingPoint(Pt2)
    If NOP1 < 2 Or NOP1 > NOPtsI - 2 Then Exit Function 'Something is wrong

    L1 = New cLine2D(OutI.Points(NOP1), OutI.Points(NOP1 + 1))
    L2 = New cLine2D(OutI.Points(NOP1), OutI.Points(NOP1 - 1))
    L3 = New cLine2D(OutI.Points(NOP1 + 1), OutI.Points(NOP1 + 2))
    L4 = New cLine2D()
    Dim RP() As sPoint2D, iP1 As sPoint2D, iP2 As sPoint2D
    ReDim RP(0)
    'Check for Intersection of L1 with rest of outline (except L2 & L3)
    For i1 = 1 To NOPts - 1
      L4.Pt1 = OutJ.Points(i1)
      L4.Pt2 = OutJ.Points(i1 + 1)
      If mVectors.SegmentIntersection2D(L1, L4, RP) = LineLineChecks.Intersect Then
        iPt = RP(1)
        iPt.Tag = "Valid"
      End If
    Next
    'L2 could only meet the outline after point 2nd point
    iP1 = FindNearestIntersectionPointWithPline(L3, OutJ, 1, NOPts - 1)
    'L3 could only meet the outline before point second last point
    iP2 = FindNearestIntersectionPointWithPline(L2, OutJ, 1, NOPts - 1)
    If iP1.Tag = "" Or iP2.Tag = "" Then Exit Function  'No valid intersection points was found
    'Now add these two points to outline Pline
    Dim i2 As Integer, OutlineA As cPolyLine2D
    il1 = Integer.Parse(iP1.Tag)
    i2 = Integer.Parse(iP2.Tag)
    OutlineA = inOLs.PLines(inJ)
    Select Case System.Math.Abs(i2 - il1)
      Case 1
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points.InsertPoint(Pt2, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case 2
        OutlineA.Points(il1 + 1) = iP1
        OutlineA.Points(il1 + 2) = Pt2
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
      Case Else
        OutlineA.Points.InsertPoint(iP1, il1)
        OutlineA.Points.InsertPoint(Pt2, il1 + 1)
        OutlineA.Points.InsertPoint(iP2, il1 + 2)
    End Select
    'Now Find intersection point with other side
    OutlineA = inOLs.PLines(inI)
    ' Looked up again on outline I, then the same vertex, insert, vertex+2 rewrite as in the self
    ' N-to-K case.
    NOP1 = inOLs(inI).GetLineIDContainingPoint(Pt2)
    OutlineA.Points(NOP1) = iP2
    OutlineA.Points.InsertPoint(Pt2, NOP1)
    OutlineA.Points(NOP1 + 2) = iP1

  End Function

  Private Function FindNearestIntersectionPointWithPline(inLine As cLine2D, inOL As cPolyLine2D, inK1 As Integer, ByVal inK2 As Integer) As sPoint2D
    Dim K As Integer = 0, NOP2 As Integer = inOL.Points.Count
    ' Sized to the point count, which is more than the number of edges that can be hit, so K never
    ' runs past the end.
    Dim L1 As cLine2D, RP(NOP2) As sPoint2D, RP2() As sPoint2D
    Dim Found As Boolean
    L1 = New cLine2D()
    Found = False
    For I As Integer = inK1 To inK2
      ReDim RP2(0)
      L1.Pt1 = inOL.Points(I)
      L1.Pt2 = inOL.Points(I + 1)
      If mVectors.SegmentIntersection2D(inLine, L1, RP2) = LineLineChecks.Intersect Then
        K = K + 1
        RP(K) = RP2(1)
        RP(K).Tag = I.ToString
        RP(K).W = RP2(1).DistanceFromPoint(inLine.Pt2)
        Found = True
      End If
    Next
    If Found = True Then
      ReDim Preserve RP(K)
      Return FindLeastDistancePoint(RP)
    Else
      K = 0
      For I As Integer = inK1 To inK2
        Dim TPt As New sPoint2D()
        L1.Pt1 = inOL.Points(I)
        L1.Pt2 = inOL.Points(I + 1)
        If mVectors.RayIntersection2D(inLine, L1, TPt) = LineLineChecks.Intersect Then
          K = K + 1
          RP(K) = TPt
          RP(K).W = TPt.DistanceFromPoint(inLine.Pt2)
          RP(K).Tag = I.ToString
        End If
      Next
      ' With no hits at all, only slot 0 is left, and FindLeastDistancePoint returns that default
      ' point. Its Tag is unset, which the callers' Tag = "" test treats as no result.
      ReDim Preserve RP(K)
      Return FindLeastDistancePoint(RP)
    End If


  End Function
  ''' <summary>
  ''' Same search as the overload above, but edges whose index lies in inSkip1 to inSkip2 inclusive
  ''' are ignored in both the segment and the fallback pass.
  ''' </summary>
  Private Function FindNearestIntersectionPointWithPline(inLine As cLine2D, inOL As cPolyLine2D, inK1 As Integer, ByVal inK2 As Integer, inSkip1 As Integer, inSkip2 As Integer) As sPoint2D
    Dim K As Integer = 0, NOP2 As Integer = inOL.Points.Count
    Dim L1 As cLine2D, RP(NOP2) As sPoint2D, RP2() As sPoint2D
    Dim Found As Boolean
    L1 = New cLine2D()
    Found = False
    For I As Integer = inK1 To inK2
      If I < inSkip1 Or I > inSkip2 Then
        ReDim RP2(0)
        L1.Pt1 = inOL.Points(I)
        L1.Pt2 = inOL.Points(I + 1)
        If mVectors.SegmentIntersection2D(inLine, L1, RP2) = LineLineChecks.Intersect Then
          K = K + 1
          RP(K) = RP2(1)
          RP(K).Tag = I.ToString
          RP(K).W = RP2(1).DistanceFromPoint(inLine.Pt2)
          Found = True
        End If
      End If
    Next
    If Found = True Then
      ReDim Preserve RP(K)
      Return FindLeastDistancePoint(RP)
    Else
      For I As Integer = inK1 To inK2
        If I < inSkip1 Or I > inSkip2 Then
          Dim TPt As New sPoint2D()
          L1.Pt1 = inOL.Points(I)
          L1.Pt2 = inOL.Points(I + 1)
          If mVectors.RayIntersection2D(inLine, L1, TPt) = LineLineChecks.Intersect Then
            K = K + 1
            RP(K) = TPt
            RP(K).W = TPt.DistanceFromPoint(inLine.Pt2)
            RP(K).Tag = I.ToString
          End If
        End If
      Next
      ReDim Preserve RP(K)
      Return FindLeastDistancePoint(RP)
    End If

  End Function
  ''' <summary>
  ''' Scans slots 1 to N for the smallest W. Ties keep the earliest slot, because the comparison is
  ''' strict. When N is 0, minIndex stays 0 and slot 0 is returned.
  ''' </summary>
  Private Function FindLeastDistancePoint(inPt() As sPoint2D) As sPoint2D
    Dim minIndex As Integer, N As Integer = inPt.GetUpperBound(0)
    Dim minW As Double = Single.MaxValue
    For k As Integer = 1 To N
      If inPt(k).W < minW Then
        minW = inPt(k).W
        minIndex = k
      End If
    Next
    Return inPt(minIndex)
  End Function


End Class 'cPolyLines2D
End Namespace
