' Keeps a growable, 1-based list of 3D geometry entities and applies moves, rotations, scales,
' transforms, colors and display tags by looping over the stored items. Items has spare slots
' beyond myCount, and myCount is the only record of how many slots are in use; Add never writes
' slot 0. Each element is held as an iGeomEntity3D, so a mutating call on Items(i) changes the
' stored entity itself, and the loops need no write-back. GetPathFromLines collects the Line
' entities and chains those that share endpoints into sGMPath polylines. It uses
' FindContLineOnRight and FindContLineOnLeft to grow each chain forward and backward.
Namespace Gr3D
Public Structure sGMEntities
    Implements iGeomEntities3D

    Public IDName As String
    Public Items() As iGeomEntity3D
    ''' <summary>
    ''' Number of slots in use, counted from index 1. Items(myCount) is the last entity, and
    ''' everything above it is spare capacity.
    ''' </summary>
    Private myCount As Integer
    Public Params As Common.sParameterInTextSet
#Region " Constructors "
    ''' <summary>
    ''' Reserves slots up to inCount + 20 and counts the first inCount as already in use. Those
    ''' slots stay Nothing until they are filled through Item or SetItem, and Add appends after
    ''' them. New sGMEntities(0) gives an empty set.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount + 20)
        myCount = inCount
    End Sub


#End Region
    ''' <summary>
    ''' The copy is created with myCount slots already counted. Each slot is then filled with that
    ''' entity's own Clone through the default Item property, because Add would append past them.
    ''' </summary>
    Public Function Clone() As iGeomEntities3D Implements iGeomEntities3D.Clone
        Dim tmp As New sGMEntities(myCount)
        For i = 1 To myCount
            tmp(i) = Items(i).Clone
        Next i
        Return tmp
    End Function

#Region " iGeomEntities3D Support "
    ''' <summary>
    ''' The array grows only when the new count passes the upper bound, and it then leaves 20 spare
    ''' slots. For example, an empty set from New(0) has slots up to 20. The 21st Add raises myCount
    ''' to 21, above 20, so Items is widened to 41.
    ''' </summary>
    Public Sub Add(ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.Add
        myCount += 1
        If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
        Items(myCount) = inVal
    End Sub

    '#inVal is included in the set, its currect color is retained 
    Public Sub Add(ByVal inVal As iGeomEntities3D) Implements iGeomEntities3D.Add
        ' A Nothing set is ignored. Otherwise the array is grown once for the whole batch, and
        ' inVal's items 1 to Count are placed after the previous last slot st. Appending 3 items
        ' to a set of 5 fills slots 6 to 8. Entities are stored as inVal returns them, without
        ' Clone.
        If Not inVal Is Nothing Then

            Dim cnt As Integer = inVal.Count
            Dim st As Integer = myCount
            myCount += cnt
            If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
            For i As Integer = 1 To cnt
                Items(st + i) = inVal(i)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same append as above, but inVal.AssignColor(inClr) runs first, so the color is applied
    ''' through inVal before its items are copied in.
    ''' </summary>
    Public Sub Add(ByVal inVal As iGeomEntities3D, ByVal inClr As Integer)
        If Not inVal Is Nothing Then
            Dim cnt As Integer = inVal.Count
            Dim st As Integer = myCount
            inVal.AssignColor(inClr)

            myCount += cnt
            If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
            For i As Integer = 1 To cnt
                Items(st + i) = inVal(i)
            Next
        End If

    End Sub
    Public Sub AssignDispTag(inTag As String) Implements iGeomEntities3D.AssignDispTag
        For i As Integer = 1 To Count()
            Items(i).DisplayTag = inTag
        Next

    End Sub
    Public Sub AssignColor(inClr As Integer) Implements iGeomEntities3D.AssignColor
        For i As Integer = 1 To Count()
            Items(i).AssignColor(inClr)
        Next

    End Sub
    Public Function Count() As Integer Implements iGeomEntities3D.Count
        Return myCount
    End Function
    ''' <summary>
    ''' Changes only the count and not the array. The caller must keep inCount within Items' upper
    ''' bound and keep the slots up to it filled, because every loop here runs from 1 to Count.
    ''' </summary>
    Public Sub SetCount(ByVal inCount As Integer)
        myCount = inCount
    End Sub
    ''' <summary>
    ''' Trims Items to slots 0 to myCount, which drops the spare capacity, so the next Add widens
    ''' the array again.
    ''' </summary>
    Public Sub RedimToCount()
        ReDim Preserve Items(myCount)
    End Sub
    ''' <summary>
    ''' Builds a new set holding, in their original order, the same entity references whose
    ''' EntityType equals inType.
    ''' </summary>
    Public Function GetEntities(ByVal inType As eGeomEntityTypes) As sGMEntities Implements iGeomEntities3D.GetEntities
        Dim en As Integer = myCount
        Dim tent As New sGMEntities(0)
        For i As Integer = 1 To en
            If Items(i).EntityType = inType Then tent.Add(Items(i))
        Next i
        Return tent
    End Function
    ''' <summary>
    ''' inEndIndex is clamped to Count, and a range is returned only when it is still greater than
    ''' inStartIndex, so equal indexes give an empty set. With 5 items, (2, 10) yields items 2 to 5,
    ''' and (3, 3) yields nothing.
    ''' </summary>
    Public Function GetEntities(ByVal inStartIndex As Integer, ByVal inEndIndex As Integer) As sGMEntities Implements iGeomEntities3D.GetEntities
        If inEndIndex > myCount Then inEndIndex = myCount
        If inEndIndex > inStartIndex Then
            Dim tent As New sGMEntities(0)
            For i As Integer = inStartIndex To inEndIndex
                tent.Add(Items(i))
            Next i
            Return tent
        Else
            Return New sGMEntities(0)
        End If

    End Function
    ''' <summary>
    ''' Returns an empty set whatever inObjType is.
    ''' </summary>
    Public Function GetEntities(ByVal inObjType As String) As sGMEntities Implements iGeomEntities3D.GetEntities
        Return New sGMEntities(0)
    End Function
    ''' <summary>
    ''' There is no range check here, unlike SetItem. Slot 0 and the spare slots above Count read as
    ''' Nothing unless something was set into them through this property.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As iGeomEntity3D Implements iGeomEntities3D.Item
        Get
            Return Items(Index)
        End Get
        Set(ByVal value As iGeomEntity3D)
            Items(Index) = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' inFlipAsGroup is not read, and each entity mirrors itself about the axis on its own.
    ''' </summary>
    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutAxis
        For i As Integer = 1 To Count()
            Items(i).MirrorAboutAxis(inAxis)
        Next
    End Sub
    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutPlane
        'Not Implemented

    End Sub
    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntities3D.Move

        For i As Integer = 1 To Count()
            Items(i).Move(inDx, inDy, inDz)
        Next

    End Sub
    Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, inEndTag As String) Implements iGeomEntities3D.ReadFromXML

    End Sub
    Public Function RemoveDuplicates() As Common.FunctionResponse Implements iGeomEntities3D.RemoveDuplicates

    End Function
    Public Sub Rotate(inAxis As eAxisDirections, inAngle As Double) Implements iGeomEntities3D.Rotate
        For i As Integer = 1 To Count()
            Items(i).Rotate(inAxis, inAngle)
        Next
    End Sub
    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntities3D.Rotate
        For i As Integer = 1 To Count()
            Items(i).Rotate(inAxis, inCX, inCY)
        Next
    End Sub
    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntities3D.Rotate
        For i As Integer = 1 To Count()
            Items(i).Rotate(inAngle, inLine)
        Next
    End Sub
    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntities3D.Scale

        For i As Integer = 1 To Count()
            Items(i).Scale(inSx, inSy, inSz)
        Next

    End Sub

    ''' <summary>
    ''' Applies to every entity the matrix that sMatrix.GetMatrixForGlobalZToVector gives for the
    ''' unit direction from inPt1 to inPt2, then moves the entities by inPt1. Transforming before
    ''' moving keeps the transform about the origin, whereas moving first would carry the offset
    ''' through the matrix too.
    ''' </summary>
    Public Sub AlignWithLine(inPt1 As sPoint3D, inPt2 As sPoint3D)
        Dim tvector, vector_nrm As sVector3
        tvector = sVector3.Subtract(inPt2.ToVector3, inPt1.ToVector3)
        vector_nrm = tvector
        vector_nrm.Normalize()
        Transform(sMatrix.GetMatrixForGlobalZToVector(vector_nrm))
        Move(inPt1.X, inPt1.Y, inPt1.Z)
    End Sub
    '#sets the item at specfied index if in range. else nothing
    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.SetItem
        ' Writes outside 1 to Count are ignored, so SetItem cannot reach slot 0 or the spare
        ' capacity.
        If Index > 0 And Index <= Count() Then Items(Index) = inVal
    End Sub

    Public Property Tag As String Implements iGeomEntities3D.Tag
        Get
            Return Nothing
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property

    Public Sub Transform(inMat As sMatrix) Implements iGeomEntities3D.Transform
        For i As Integer = 1 To Count()
            Items(i).Transform(inMat)
        Next
    End Sub
    ''' <summary>
    ''' Each entity widens the same inBound in turn, since it is passed ByRef down the loop.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntities3D.UpdateBounds
        For i As Integer = 1 To Count()
            Items(i).UpdateBounds(inBound)
        Next
    End Sub
    Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, inTabs As Integer) Implements iGeomEntities3D.WriteToXML
    End Sub
    ''' <summary>
    ''' Returns one sGMPath per chain of lines joined end to end. Lines are taken from this set in
    ''' order, and each line not yet joined starts a chain. The two helpers extend that chain
    ''' forward and backward before the next unjoined line is tried, and a line already in a chain
    ''' is never reused.
    ''' </summary>
    Public Function GetPathFromLines() As sGMEntities
        'register all of the lines into an array of lines to 
        Dim tmp1 As sGMEntities = GetEntities(eGeomEntityTypes.Line)
        Dim tcnt As Integer = tmp1.Count
        Dim tlins(tcnt) As sGMLine
        Dim tEnt() As String

        'next fill list with logic counted lines 
        For i As Integer = 1 To tcnt
            ' tlins is 1-based like Items, with index 0 unused, so a line's index here matches its
            ' isJoined entry and the numbers written into the chain text.
            tlins(i) = tmp1(i)
        Next i
        '#first get list  of four way connection
        ReDim tEnt(0)
        tcnt = tmp1.Count

        Dim isJoined(tcnt) As Boolean

        Dim cnt As Integer = 0
        Dim cent As String
        'next get list of end node connections.
        For i As Integer = 1 To tcnt
            If Not isJoined(i) Then
                isJoined(i) = True
                cnt += 1
                ReDim Preserve tEnt(cnt)
                ' A chain is kept as comma-separated index text. Str puts a leading space before a
                ' positive number, for example Str(4) is " 4", and the later Split and the
                ' text-to-index conversion both accept that.
                cent = Str(i)
                ' The right search runs first and appends to cent. The left search then starts
                ' again from line i, not from the chain's new end, and prepends.
                FindContLineOnRight(tlins, cent, i, isJoined)
                FindContLineOnLeft(tlins, cent, i, isJoined)

                tEnt(cnt) = cent
            End If

        Next i
        Dim entsep() As String
        'assign points to the items
        Dim tPts As sGMPath
        Dim uD As Integer
        Dim tEnts As New sGMEntities(0)

        For i As Integer = 1 To cnt

            cent = tEnt(i)

            ' For example, the chain " 2, 5, 7" splits into three indexes, so uD is 2 and the path
            ' gets 4 points.
            entsep = cent.Split(",".ToCharArray)

            uD = UBound(entsep)
            If uD >= 0 Then
                tPts = New sGMPath
                ' Slots 1 to uD + 2 are used. Points(1) is the first line's Pt1, and each
                ' following slot is the Pt2 of the next line in the chain. The helpers have
                ' already reversed lines where needed so that each line starts where the previous
                ' one ends.
                ReDim tPts.Points(uD + 2)
                tPts.Points(1) = tlins(entsep(0)).Pt1
                For j As Integer = 0 To uD
                    tPts.Points(j + 2) = tlins(entsep(j)).Pt2
                Next j
                'add the points to the list here 
                tEnts.Add(tPts)
            End If
        Next i

        Return tEnts
    End Function


    ''' <summary>
    ''' Extends the chain past the Pt2 end of line curIndex. The first unjoined line by index with
    ''' an endpoint on that end is taken, so where several lines meet, the others are left to start
    ''' or join later chains. inLins refers to the caller's array, so Reverse on inLins(i) changes
    ''' the tlins element in place. The recursion goes on from each added line until no unjoined
    ''' line touches the end.
    ''' </summary>
    Private Sub FindContLineOnRight(ByVal inLins() As sGMLine, ByRef oldConList As String, ByRef curIndex As Integer,
                                    ByRef isJoined() As Boolean, Optional CheckTag As Boolean = True, Optional CheckHidden As Boolean = True,
                                    Optional CheckDispTag As Boolean = True)
        'Locates a continuous line from the intersects list
        Dim s1, s2 As sPoint3D

        Dim c1, c2 As sPoint3D
        s1 = inLins(curIndex).Pt1
        s2 = inLins(curIndex).Pt2
        Dim uB As Integer
        Dim i, j As Integer
        uB = UBound(isJoined)
        Dim possCnt As Integer
        For i = 1 To uB
            If Not isJoined(i) Then
                c1 = inLins(i).Pt1
                c2 = inLins(i).Pt2
                If s2.CheckOnPoint(c1) OrElse s2.CheckOnPoint(c2) Then
                    '#found one
                    'ensure only one pt is lying on the s2 how to ... count pts on right on s2
                    possCnt = 0
                    ' Counts the other lines, joined or not, that have an endpoint on s2.
                    For j = 1 To uB
                        If j <> curIndex Then
                            If s2.CheckOnPoint(inLins(j).Pt1) Or s2.CheckOnPoint(inLins(j).Pt2) Then possCnt += 1

                        End If
                    Next j
                    If possCnt >= 1 Then
                        ' A candidate that meets s2 with its Pt2 is flipped, so its Pt1 sits on s2
                        ' and its Pt2 becomes the new chain end.
                        If s2.CheckOnPoint(c2) Then
                            inLins(i).Reverse()
                        End If
                        oldConList += "," & Str(i)
                        isJoined(i) = True
                        FindContLineOnRight(inLins, oldConList, i, isJoined)
                        Return
                    End If


                End If
            End If
        Next i


    End Sub
    ''' <summary>
    ''' Mirrors FindContLineOnRight at the Pt1 end of line curIndex. Matching lines are prepended to
    ''' the chain text, and the search recurses from each added line's Pt1.
    ''' </summary>
    Private Sub FindContLineOnLeft(ByVal inLins() As sGMLine, ByRef oldConList As String, ByRef curIndex As Integer,
                                    ByRef isJoined() As Boolean, Optional CheckTag As Boolean = True, Optional CheckHidden As Boolean = True,
                                    Optional CheckDispTag As Boolean = True)
        Dim s1, s2 As sPoint3D
        Dim c1, c2 As sPoint3D
        s1 = inLins(curIndex).Pt1
        s2 = inLins(curIndex).Pt2
        Dim uB As Integer
        Dim i, j As Integer
        uB = UBound(isJoined)
        Dim possCnt As Integer

        For i = 1 To uB
            If Not isJoined(i) Then
                c1 = inLins(i).Pt1
                c2 = inLins(i).Pt2
                If s1.CheckOnPoint(c1) OrElse s1.CheckOnPoint(c2) Then
                    '#found one
                    possCnt = 0
                    For j = 1 To uB
                        If j <> curIndex Then
                            If s1.CheckOnPoint(inLins(j).Pt2) Or s1.CheckOnPoint(inLins(j).Pt1) Then possCnt += 1
                        End If
                    Next j
                    If possCnt >= 1 Then
                        ' A candidate that touches s1 with its Pt1 is flipped so that its Pt2
                        ' meets s1, which keeps the chain running from Pt1 to Pt2 in left-to-right
                        ' order.
                        If s1.CheckOnPoint(c1) Then
                            inLins(i).Reverse()
                        End If
                        oldConList = Str(i) & "," & oldConList
                        isJoined(i) = True
                        FindContLineOnLeft(inLins, oldConList, i, isJoined)
                        Return
                    End If

                End If
            End If
        Next i


    End Sub

End Structure
End Namespace
