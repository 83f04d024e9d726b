' Defines value-type geometry records: a cross-section of line dimensions, a 3D path, a 3D
' polyline and a 3D point. The path and polyline keep their points in arrays that run from 1 to
' the upper bound, with slot 0 unused. Their loops visit the points in that range and hand each
' one to the point's own move, rotate, scale or bounds method. Naming, parent and display data for
' the path and the point sit in a private base-entity field, and the interface properties read and
' write that field. The polyline also works out lengths and can spread a joggle rise in Z along
' its points.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D

#Region "Section Element"

''' <summary>
''' An iSection is a general interface to shape sections
''' needed for designing steel members.
''' </summary>
''' <remarks></remarks>
Public Structure sGMLineSection : Implements IComparable

#Region " Geometric data for line sections "

    'A properties could have a A_1, A_2, ... Sections
    'So the IDName is the main identifier.
    Public IDName As String

    ''' <summary>
    ''' Set by ReadFromXML from the ShapeID tag, which falls back to Rectangular when the text
    ''' cannot be parsed.
    ''' </summary>
    Public SectionType As eZENLELIXLineSectionTypes

    Public BotB As Double            'Width at bottom.
    Public BotT As Double            'Thickness at bottom.
    Public Depth As Double         'Total Depth of the section.
    Public Depth2 As Double
    Public TopB As Double            'Width at top.
    Public WebT As Double
    Public TopT As Double

#End Region

#Region " Additional data required by the Engineer "

    'Alternative dimension attribues.
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet    'Easy way of Parsing parameters.

#End Region

    ''' <summary>
    ''' Copies the seven dimensions, IDName and SectionType field by field. Params is not set, so
    ''' the clone's Params is left at its default value.
    ''' </summary>
    Public Function Clone() As sGMLineSection

        Clone = New sGMLineSection
        With Clone
            .IDName = Me.IDName
            .SectionType = Me.SectionType
            .BotB = Me.BotB
            .BotT = Me.BotT
            .Depth = Me.Depth
            .Depth2 = Me.Depth2
            .TopB = Me.TopB
            .WebT = Me.WebT
            .TopT = Me.TopT
        End With

    End Function

    ''' <summary>
    ''' Starts at Single.MaxValue and keeps the smallest positive value among Depth, Depth2, TopB,
    ''' BotB, TopT and WebT. Zero or negative values are skipped, and BotT does not take part. For
    ''' example, Depth 500, TopB 200, TopT 12, WebT 8 and the rest zero gives 8. If every one of
    ''' these six is zero or less, the result stays at Single.MaxValue.
    ''' </summary>
    Public Function MinDimension() As Double

        MinDimension = Single.MaxValue
        If Depth > 0 Then MinDimension = Math.Min(MinDimension, Depth)
        If Depth2 > 0 Then MinDimension = Math.Min(MinDimension, Depth2)
        If TopB > 0 Then MinDimension = Math.Min(MinDimension, TopB)
        If BotB > 0 Then MinDimension = Math.Min(MinDimension, BotB)
        If TopT > 0 Then MinDimension = Math.Min(MinDimension, TopT)
        If WebT > 0 Then MinDimension = Math.Min(MinDimension, WebT)

    End Function

    ''' <summary>
    ''' Reads lines one at a time and sets the field that matches each tag, ignoring unknown tags.
    ''' It stops at inEndTag or at end of file, whichever comes first. The BotB default below is
    ''' applied only when the end tag is reached, not when the file runs out.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)

        Do Until inFile.EOF()

            'Read each line, until the EndTag is found.
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "ShapeID"
                    Try
                        ' [Enum].Parse accepts either a member name or a numeric string. The
                        ' result goes through CInt and back into the enum field.
                        Me.SectionType = CInt([Enum].Parse(GetType(eZENLELIXLineSectionTypes), inFile.ValString))
                    Catch ex As Exception
                        ' Any parse failure, such as unknown text or an empty value, leaves the
                        ' section as Rectangular instead of raising an error.
                        Me.SectionType = eZENLELIXLineSectionTypes.Rectangular
                    End Try
                Case "BotB"
                    Me.BotB = inFile.ValDouble
                Case "BotT"
                    Me.BotT = inFile.ValDouble
                Case "Depth"
                    Me.Depth = inFile.ValDouble
                Case "Depth2"
                    Me.Depth2 = inFile.ValDouble
                Case "TopB"
                    Me.TopB = inFile.ValDouble
                Case "WebT"
                    Me.WebT = inFile.ValDouble
                Case "TopT"
                    Me.TopT = inFile.ValDouble
                ' On the end tag, a BotB still at 0 takes TopB. A section given only TopB
                ' therefore ends up with equal top and bottom widths.
                Case inEndTag
                    'When found the end tag, one exit.
                    'The other option is that we would close TAG.
                    If BotB = 0 Then Me.BotB = Me.TopB
                    Exit Sub
            End Select

        Loop

    End Sub

    ''' <summary>
    ''' Scale values for the Canvas does not work with Figure caps.
    ''' </summary>
    ''' <param name="inSx"></param>
    ''' <remarks></remarks>
    Public Sub Scale(ByVal inSx As Double)

        ' Multiplies every dimension by the same factor. A factor of 2 turns Depth 300 and TopB
        ' 150 into 600 and 300. Params and the type are not touched.
        BotB *= inSx
        BotT *= inSx
        Depth *= inSx
        Depth2 *= inSx
        TopB *= inSx
        WebT *= inSx
        TopT *= inSx

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure
#End Region

#Region "Circular 3D PATH"
''' <summary>
''' A circular path could be used for a rebar line or a tendon.
''' </summary>
''' <remarks></remarks>
Partial Public Structure sGMPath : Implements iGeomEntity3D

    ''' <summary>
    ''' Holds IDName, Caption, ObjType, DisplayTag, ParentID, ParentType, Tag, Location and IsAlive.
    ''' The matching properties below read and write only this field.
    ''' </summary>
    Private myEnt As sBaseEnt3D

    ''' <summary>
    ''' Scale multiplies this by the mean of its three axis factors, and Clone copies it.
    ''' </summary>
    Public Thickness As Double

    'Points in the way that defines the Rebar path.
    Public Points() As sPoint3D
    ''' <summary>
    ''' Allocates slots 0 to inCount, so points 1 to inCount are usable. A count of 4 gives an array
    ''' of 5 with slot 0 spare. It also marks the path alive.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        'Size will just the last element
        ReDim Me.Points(0 To inCount)
        Me.IsAlive = True
    End Sub
    ''' <summary>
    ''' Builds the points from the 2D polyline through FromGraphicEntity2D. The two-argument form
    ''' then also sets Thickness.
    ''' </summary>
    Public Sub New(ByVal inPg As ZENLELIX.LorvoLix.Gr2D.cPolyLine2D)
        Me.FromGraphicEntity2D(inPg)
    End Sub

    Public Sub New(ByVal inPg As ZENLELIX.LorvoLix.Gr2D.cPolyLine2D, ByVal inThicknbess As Double)
        Me.FromGraphicEntity2D(inPg)
        Me.Thickness = inThicknbess
    End Sub

    'Additional data required by the Engineer    - - - - - - - - - - - - - - - - - - - - - - - -

    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet    'Easy way of Parsing parameters.

    ''' <summary>
    ''' Points.Clone makes a new array holding the same elements, so Points must be allocated first.
    ''' Params, ParentID, ParentType and IsAlive are not carried into the clone.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone

        'Something to clone some CLASS members.
        Clone = New sGMPath With {.IDName = Me.IDName, .Caption = Me.Caption, .Points = CType(Me.Points.Clone(), sPoint3D()), .Thickness = Me.Thickness, .Location = Me.Location, .ObjType = Me.ObjType, .DisplayTag = Me.DisplayTag, .Tag = Me.Tag}

    End Function

    ''' <summary>
    ''' Colours points 1 to the upper bound. A path with no array is left unchanged.
    ''' </summary>
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor

        Dim I As Integer
        If Not (Me.Points Is Nothing) Then
            For I = 1 To Me.Points.GetUpperBound(0)
                Me.Points(I).Color = inClr
            Next
        End If

    End Sub
    ''' <summary>A geometry entity dealing with Object location (fields, rebars, tendons...)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Location As String
        Get
            Location = myEnt.Location
        End Get
        Set(ByVal value As String)
            myEnt.Location = value
        End Set
    End Property

    ''' <summary>
    ''' Splits the path into one sGMLine for each pair of neighbouring points, stored from index 1.
    ''' With no point array it returns sGMEntities(0).
    ''' </summary>
    Public Function GetLines() As sGMEntities

        Dim nseg As Integer
        Dim ents As sGMEntities
        Dim I As Integer

        If Not (Me.Points Is Nothing) Then
            nseg = Me.Points.GetUpperBound(0) - 1
            ents = New sGMEntities(nseg)
            For I = 1 To nseg
                ents.Items(I) = New sGMLine(Me.Points(I), Me.Points(I + 1), "")
            Next
            Return ents
        Else
            Return New sGMEntities(0)
        End If

    End Function

    Public Sub AlignFromLineToOrigin(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

    End Sub

    Public Sub AlignFromOriginToLine(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

    End Sub

    ''' <summary>
    ''' A short descriptive text that may be displayed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Caption As String Implements iGeomEntity3D.Caption
        Get
            Caption = myEnt.Caption
        End Get
        Set(ByVal value As String)
            myEnt.Caption = value
        End Set
    End Property

    Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get
            ObjType = myEnt.ObjType
        End Get
        Set(ByVal value As eZENLELIXObjectTypes)
            myEnt.ObjType = value
        End Set
    End Property
    ''' <summary>
    ''' A short user modifiable name, that may be displayed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get
            DisplayTag = myEnt.DisplayTag
        End Get
        Set(ByVal value As String)
            myEnt.DisplayTag = value
        End Set
    End Property


    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
        Return eGeomEntityTypes.Path
    End Function

    ''' <summary>
    ''' Builds a bounds value with sBounds3D(0.0) and widens it by each point from 1 to the upper
    ''' bound. A path with no array returns that starting value unchanged.
    ''' </summary>
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
        Dim I As Integer

        Dim Bounds As New sBounds3D(0.0#)
        If Not (Me.Points Is Nothing) Then
            For I = 1 To Me.Points.GetUpperBound(0)
                Me.Points(I).UpdateBounds(Bounds)
            Next
        End If
        Return Bounds

    End Function

    ''' <summary>
    ''' A method to setup a unique name for an entity
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IDName As String
        Get
            IDName = myEnt.IDName
        End Get
        Set(ByVal value As String)
            myEnt.IDName = value
        End Set
    End Property

    ''' <summary>
    ''' Get and set the entity's Live status.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get
            IsAlive = myEnt.IsAlive
        End Get
        Set(ByVal value As Boolean)
            myEnt.IsAlive = value
        End Set
    End Property

    ''' <summary>
    ''' Only PlaneX, PlaneY and PlaneZ are passed on to the points. The _Neg variants, which
    ''' sGMPoint does handle, leave the path unchanged here.
    ''' </summary>
    Public Sub MirrorAboutAxis(inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis

        Dim I, N As Integer
        Select Case inAxis
            Case eMirrorPlaneTypes.PlaneX, eMirrorPlaneTypes.PlaneY, eMirrorPlaneTypes.PlaneZ
                If Not (Me.Points Is Nothing) Then
                    N = Me.Points.GetUpperBound(0)
                    For I = 1 To N
                        Me.Points(I).MirrorAboutAxis(inAxis)
                    Next
                End If
        End Select

    End Sub

    Public Sub MirrorAboutPlane(inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

    End Sub

    ''' <summary>
    ''' Shifts each point from 1 to the upper bound by the same offset. Slot 0 and Thickness are
    ''' left as they are.
    ''' </summary>
    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntity3D.Move

        Dim I, N As Integer
        If Not (Me.Points Is Nothing) Then
            N = Me.Points.GetUpperBound(0)
            For I = 1 To N
                Me.Points(I).Move(inDx, inDy, inDz)
            Next
        End If

    End Sub

    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get
            ParentID = myEnt.ParentID
        End Get
        Set(ByVal value As String)
            myEnt.ParentID = value
        End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get
            ParentType = myEnt.ParentType
        End Get
        Set(ByVal value As String)
            myEnt.ParentType = value
        End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) Implements iGeomEntity3D.ReadFromXML

    End Sub
    ''' <summary>
    ''' Rotates the entity about a global axis by given angle (in DEGREES).
    ''' </summary>
    ''' <param name="inAxis"></param>
    ''' <param name="inAngle"></param>
    ''' <remarks></remarks>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate

        ' Passes the axis and angle to every point from 1 to the upper bound. The path turns as a
        ' whole about the global axis, not about its own centre.
        Dim I, N As Integer
        If Not (Me.Points Is Nothing) Then
            N = Me.Points.GetUpperBound(0)
            For I = 1 To N
                Me.Points(I).Rotate(inAxis, inAngle)
            Next
        End If

    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntity3D.Rotate

        Dim I, N As Integer
        If Not (Me.Points Is Nothing) Then
            N = Me.Points.GetUpperBound(0)
            For I = 1 To N
                Me.Points(I).Rotate(inAxis, inCX, inCY)
            Next
        End If

    End Sub

    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntity3D.Rotate

        Dim I, N As Integer
        If Not (Me.Points Is Nothing) Then
            N = Me.Points.GetUpperBound(0)
            For I = 1 To N
                Me.Points(I).Rotate(inAngle, inLine)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Scales each point per axis, then scales Thickness by the mean factor. For example, factors
    ''' 1, 1 and 4 give sf = 2, so a thickness of 10 becomes 20.
    ''' </summary>
    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntity3D.Scale

        Dim I As Integer
        Dim sf As Double
        If Not (Me.Points Is Nothing) Then
            For I = 1 To Me.Points.GetUpperBound(0)
                Me.Points(I).Scale(inSx, inSy, inSz)
            Next
        End If
        ' Computed even when there are no points, so Thickness is still scaled in that case.
        sf = (inSx + inSy + inSz) / 3
        Me.Thickness = Me.Thickness * sf

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

    End Function

    ''' <summary>
    ''' An internal format for keeping data related.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tag As String Implements iGeomEntity3D.Tag
        Get
            Tag = myEnt.Tag
        End Get
        Set(ByVal value As String)
            myEnt.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a 2D polygon only when the path has at least three usable points. X, Y and Z are
    ''' copied straight across whatever inPlane is, and the display tag goes to DispTag. Fewer
    ''' points, or no array at all, returns Nothing.
    ''' </summary>
    Public Function ToGraphicEnt2D(inPlane As ZENLELIX.LorvoLix.Common.ViewPlanes) As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D

        Dim poly As ZENLELIX.LorvoLix.Gr2D.cPolygon2D
        Dim I, N As Integer

        If Not (Points Is Nothing) Then

            N = Me.Points.GetUpperBound(0)
            ' N is the upper bound and so also the count of usable points. A two-point path (N =
            ' 2) fails this test and returns Nothing.
            If N > 2 Then

                poly = New ZENLELIX.LorvoLix.Gr2D.cPolygon2D(N)

                For I = 1 To N
                    poly.Points(I) = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.Points(I).X, Me.Points(I).Y, Me.Points(I).Z)
                Next

                poly.DispTag = Me.DisplayTag

                Return poly

            End If

        End If

        Return Nothing

    End Function

    Public Sub Transform(inMat As sMatrix) Implements iGeomEntity3D.Transform

        Dim I, N As Integer
        If Not (Me.Points Is Nothing) Then
            N = Me.Points.GetUpperBound(0)
            For I = 1 To N
                Me.Points(I).Transform(inMat)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Merges this path's own box from GetBounds into the caller's bounds, which is passed ByRef so
    ''' it is updated in place.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
        inBound.Update(GetBounds())
    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure
#End Region

#Region " 3D POLYLINE "
''' <summary>
''' A 3D polyline whose points sit in an sPoints3D wrapper, used from index 1 to Count. It carries
''' draw properties, a length and a factor, and its own Alive and Selected flags. Most of its
''' interface members have empty bodies, while the point-level methods below do the work.
''' </summary>
Public Structure sGMPLine : Implements iGeomEntity3D

    Private myEnt As sBaseEnt3D

    'Points of the pline to be modeled.
    Public Points As sPoints3D
    'Geometric system's DrawProperties.
    Public DrawProps As ZENLELIX.LorvoLix.Gr2D.sDrawProperties

    ''' <summary>
    ''' Neither field is set by ComputeLength. The caller stores the result if it is needed, and
    ''' Clone copies both fields.
    ''' </summary>
    Public Length, Factor As Double 'Total length of the PLine and Factor.
    Public MembTag As String         'User Defined name for a pline.
    Public DispTag As String         'AUTOMATIC PLINE NAME. FOR DISPLAY OPERATIONS.
    Public Alive, Selected As Boolean       'Displayed and Selection statuses.

    Public XMLTag As String 'This is what keep track of the orientation in xByV

    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet    'Easy way of Parsing parameters.


    ''' <summary>
    ''' Allocate space for Me .Points.Count+1 points, hence Me.Points.Points(1 .. N)
    ''' </summary>
    ''' <param name="inPts">The number of points to allocate size to.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inPts As Integer)

        'Reserve space for N+1 elements
        Me.Points.Points = New sPoint3D(0 To inPts) {}
        Me.Alive = True

    End Sub
    ''' <summary>
    ''' Makes a two-point polyline from the line's Pt1 and Pt2, placed in slots 1 and 2, and marks
    ''' it alive.
    ''' </summary>
    Public Sub New(ByVal inLin As sGMLine)

        'Sets one PLine from a GMLine
        Dim ndatapts As Integer
        ndatapts = 2
        ReDim Me.Points.Points(0 To ndatapts)
        Me.Points.Points(1) = inLin.Pt1
        Me.Points.Points(2) = inLin.Pt2
        Me.Alive = True

    End Sub

    ''' <summary>
    ''' Copies the zero-based tPts(0 .. inNPts-1) into the one-based Points(1 .. inNPts). tPts must
    ''' therefore hold at least inNPts points, and any extra points are ignored.
    ''' </summary>
    Public Sub New(ByVal inNPts As Integer, ByVal ParamArray tPts() As sPoint3D)

        Dim I As Integer
        ReDim Me.Points.Points(0 To inNPts)
        For I = 1 To inNPts
            Me.Points.Points(I) = tPts(I - 1)
        Next
        Me.Alive = True

    End Sub



    ''' <summary>
    ''' Builds a 2D polyline of the same count. Each point's Z is kept in the 2D point's W so the
    ''' height is not lost in the flattening.
    ''' </summary>
    Public Function ToPLine2D() As ZENLELIX.LorvoLix.Gr2D.cPolyLine2D

        Dim pl As New ZENLELIX.LorvoLix.Gr2D.cPolyLine2D(Points.Count)
        For I As Integer = 1 To Points.Count
            pl.Points(I) = Points(I).ToPoint2D
            ' W is written through pl.Points.Points after the whole point has been assigned on the
            ' line above.
            pl.Points.Points(I).W = Points(I).Z
        Next
        Return pl

    End Function
    ''' <summary>
    ''' Adds the 3D distance between each pair of neighbouring points. For (0,0,0), (3,4,0),
    ''' (3,4,12) this gives 5 + 12 = 17. With fewer than two points the loop does not run and the
    ''' result is 0.
    ''' </summary>
    Public Function ComputeLength() As Double

        Dim I As Integer
        For I = 1 To Points.Count - 1
            ComputeLength += Points(I).DistanceFromPoint(Points(I + 1))
        Next

    End Function
    ''' <summary>
    ''' Widens the caller's ByRef bounds in place by each point from 1 to Count, without resetting
    ''' it first.
    ''' </summary>
    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D)

        Dim I, N As Integer
        N = Me.Points.Count()
        For I = 1 To N
            Me.Points.Points(I).UpdateBounds(inBound)
        Next

    End Sub
    ''' <summary>
    ''' Sets Z for a joggle. The first inN1Flat points get Z = 0 and the last points get inTotDz.
    ''' The points in between rise in proportion to their running plan (XY) length. Worked case: six
    ''' points at x = 0..5 with N1 = 1, N2 = 1 and dz = 4 give Z = 0, 1, 2, 3, 4, 4.
    ''' </summary>
    Public Sub AddJoggleZOffset(ByVal inTotDz As Double, ByVal inN1Flat As Integer, ByVal inN2Flat As Integer)

        'Add a z-coordinate to a part of the pline. The z is between 0 and dz.
        'Z=0 for the first specified number of points. Z=dz for the last number of points specified in flats.
        Dim Np As Integer
        Dim tlen, srcx, srcy, dist As Double
        Dim sf As Double
        Dim i1, i2, i, ni As Integer
        Dim myptr As Integer

        Np = Me.Points.Count()
        ' Flattens the leading points. This step is done even when the sloped run later turns out
        ' to have zero length.
        For i = 1 To inN1Flat
            Me.Points.Points(i).Z = 0
        Next i

        tlen = 0
        myptr = inN1Flat + 1
        i1 = myptr
        ' Last start index of a sloped segment, found by holding back at least one point. In the
        ' six-point case, i2 = 6 - 1 = 5, so segments 2-3 through 5-6 are measured.
        i2 = Np - Math.Max(inN2Flat, 1)
        For i = i1 To i2
            srcx = Me.Points.Points(i + 1).X - Me.Points.Points(i).X
            srcy = Me.Points.Points(i + 1).Y - Me.Points.Points(i).Y
            dist = Math.Sqrt(srcx ^ 2 + srcy ^ 2)
            tlen = tlen + dist
        Next i

        ' A zero plan length, such as coincident points in XY or an empty range, skips the rise.
        ' In that case the trailing points keep the Z they had.
        If tlen > 0.0# Then
            'Compute total length. sf= .0000....tlen
            sf = inTotDz / tlen

            tlen = 0.0#
            i1 = inN1Flat + 1
            ni = i2

            ' Each point gets the running length up to and including its outgoing segment. In the
            ' six-point case, sf = 4 / 4 = 1, so points 2 to 5 get Z = 1, 2, 3 and 4.
            For i = i1 To ni
                srcx = Me.Points.Points(i + 1).X - Me.Points.Points(i).X
                srcy = Me.Points.Points(i + 1).Y - Me.Points.Points(i).Y
                dist = Math.Sqrt(srcx ^ 2 + srcy ^ 2)
                tlen = tlen + dist
                Me.Points.Points(i).Z = tlen * sf
            Next i

            'It adds the z-offset for the last portion of the line.
            ni = Me.Points.Count() - inN2Flat
            ' Starts at Count - inN2Flat, so inN2Flat = 1 sets the last two points to dz and 0
            ' sets only the last one. This overwrites the last sloped value, which in the worked
            ' case is already dz.
            For i = ni To Np
                Me.Points.Points(i).Z = inTotDz
            Next i

        End If

    End Sub

    ''' <summary>
    ''' Turns every point about Z, passing the two values on unchanged. The count is read once
    ''' before the loop. The function returns nothing useful.
    ''' </summary>
    Public Function RotateAboutZ(ByRef CX As Double, ByRef CY As Double)

        'Rotate whole PLine. Using sine and cosine values as parameters.
        Dim i As Integer
        Dim n As Integer

        n = Me.Points.Count()
        For i = 1 To n
            Me.Points.Points(i).RotateAboutZ(CX, CY)
        Next i

    End Function

    ''' <summary>
    ''' Passes the two values through sPoint3D.Rotate about the X axis for each point 1 to Count.
    ''' </summary>
    Public Function RotateAboutX(ByRef CY As Double, ByRef CZ As Double)

        'Rotate whole PLine. Using sine and cosine values as parameters.
        Dim i As Integer
        Dim n As Integer

        n = Me.Points.Count()
        For i = 1 To n
            Me.Points.Points(i).Rotate(eAxisDirections.X, CY, CZ)
        Next i

    End Function



    ''' <summary>
    ''' Negates Y of each point, reflecting the polyline across the X axis. X and Z are not changed.
    ''' </summary>
    Public Sub MirrorAboutX()

        Dim i As Integer
        Dim n As Integer

        n = Me.Points.Count()
        For i = 1 To n
            Me.Points.Points(i).Y = -Me.Points(i).Y
        Next

    End Sub
    ''' <summary>
    ''' Negates X of each point, reflecting the polyline across the Y axis. Y and Z are not changed.
    ''' </summary>
    Public Sub MirrorAboutY()

        Dim i As Integer
        Dim n As Integer

        n = Me.Points.Count()
        For i = 1 To n
            Me.Points.Points(i).X = -Me.Points(i).X
        Next

    End Sub

    Public Sub AlignFromLineToOrigin(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

    End Sub

    Public Sub AlignFromOriginToLine(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

    End Sub

    Public Sub AssignColor(inClr As Integer) Implements iGeomEntity3D.AssignColor

    End Sub

    Public Property Caption As String Implements iGeomEntity3D.Caption
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The points come from Points.Duplicate and the draw properties from DrawProps.Clone. The
    ''' base-entity data and Params are not carried into the copy.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        'Something to clone some CLASS members.
        Return New sGMPLine With {
            .Points = Me.Points.Duplicate,
            .DrawProps = Me.DrawProps.Clone(),
            .Length = Me.Length, .Factor = Me.Factor,
            .MembTag = Me.MembTag, .DispTag = Me.DispTag,
            .Alive = Me.Alive, .Selected = Me.Selected, .XMLTag = Me.XMLTag
        }

    End Function

    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType

    End Function

    Public Sub FromGraphicEntity2D(inEnt As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

    End Sub

    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds

    End Function

    Public Property IDName As String
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Sub MirrorAboutAxis(inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis

    End Sub

    Public Sub MirrorAboutPlane(inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

    End Sub

    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntity3D.Move

    End Sub

    Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get

        End Get
        Set(value As eZENLELIXObjectTypes)

        End Set
    End Property

    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inEndTag As String) Implements iGeomEntity3D.ReadFromXML

    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inAngle As Double) Implements iGeomEntity3D.Rotate

    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntity3D.Rotate

    End Sub

    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntity3D.Rotate

    End Sub

    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntity3D.Scale

    End Sub

    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

    End Function

    Public Property Tag As String Implements iGeomEntity3D.Tag
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Function ToGraphicEnt2D(inPlane As ZENLELIX.LorvoLix.Common.ViewPlanes) As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D

    End Function

    Public Sub Transform(inMat As sMatrix) Implements iGeomEntity3D.Transform

    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds

    End Sub

    Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure

#End Region

#Region " 3D POINT "
''' <summary>
''' A single 3D point that carries the base-entity data and an extra weight. Its rotate, mirror,
''' scale and move methods change X, Y and Z in place, and the path and polyline rely on the same
''' kind of per-point work.
''' </summary>
Public Structure sGMPoint : Implements iGeomEntity3D

    Private myEnt As sBaseEnt3D

    Public X, Y, Z As Double
    ''' <summary>
    ''' Not touched by any method here, so it keeps whatever value the caller sets.
    ''' </summary>
    Public W As Double  'Optional temporal weight.

    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet    'Easy way of Parsing parameters.

    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)

        Me.X = inX
        Me.Y = inY
        Me.Z = inZ
        Me.IsAlive = True

    End Sub

    ''' <summary>
    ''' Only X and Y are taken from the 2D point, so Z stays at 0.
    ''' </summary>
    Public Sub New(ByVal inPt As ZENLELIX.LorvoLix.Gr2D.sPoint2D)

        Me.X = inPt.X
        Me.Y = inPt.Y
        Me.IsAlive = True

    End Sub

    Public Sub New(ByVal inPt As sPoint3D)

        Me.X = inPt.X
        Me.Y = inPt.Y
        Me.Z = inPt.Z
        Me.IsAlive = True

    End Sub


    Public Function ToVector3() As sVector3

    End Function

    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone

        ' Returning Me copies every field of this value type, so the clone keeps the base entity
        ' data as well as the coordinates.

        Return Me

    End Function

    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
    End Sub

    ''' <summary>
    ''' The test is inclusive. (0,0,0) against (0.3,0.4,0) is 0.5 apart, so a tolerance of 0.5
    ''' returns True. Otherwise the function ends without a Return and gives False.
    ''' </summary>
    Public Function CheckOnPoint(inPt As sGMPoint, inTol As Double) As Boolean

        If Me.DistanceFromPoint(inPt) <= inTol Then Return True

    End Function

    ''' <summary>
    ''' Plain Euclidean distance in all three coordinates, unlike the plan-only distances used by
    ''' AddJoggleZOffset.
    ''' </summary>
    Public Function DistanceFromPoint(inPt As sGMPoint) As Double

        Return Math.Sqrt(Math.Pow(Me.X - inPt.X, 2) + Math.Pow(Me.Y - inPt.Y, 2) + Math.Pow(Me.Z - inPt.Z, 2))

    End Function

    Public Sub AlignFromLineToOrigin(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

    End Sub

    Public Sub AlignFromOriginToLine(inRefLine As ZENLELIX.LorvoLix.Gr3D.sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

    End Sub

    Public Property Caption As String Implements iGeomEntity3D.Caption
        Get
            Return myEnt.Caption
        End Get
        Set(ByVal value As String)
            myEnt.Caption = value
        End Set
    End Property

    Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get
            ObjType = myEnt.ObjType
        End Get
        Set(ByVal value As eZENLELIXObjectTypes)
            myEnt.ObjType = value
        End Set
    End Property
    ''' <summary>
    ''' A short user modifiable name, that may be displayed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get
            DisplayTag = myEnt.DisplayTag
        End Get
        Set(ByVal value As String)
            myEnt.DisplayTag = value
        End Set
    End Property


    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType

        Return eGeomEntityTypes.Point

    End Function

    Public Sub FromGraphicEntity2D(inEnt As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

    End Sub

    ''' <summary>
    ''' A box of zero size, with both corners set to the point itself.
    ''' </summary>
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds

        GetBounds = New sBounds3D(Me.X, Me.Y, Me.Z, Me.X, Me.Y, Me.Z)

    End Function

    Public Property IDName As String
        Get
            IDName = myEnt.IDName
        End Get
        Set(ByVal value As String)
            myEnt.IDName = value
        End Set
    End Property


    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get
            IsAlive = myEnt.IsAlive
        End Get
        Set(ByVal value As Boolean)
            myEnt.IsAlive = value
        End Set
    End Property

    ''' <summary>
    ''' Negates the two coordinates other than the named axis, so PlaneX maps (1,2,3) to (1,-2,-3).
    ''' Each _Neg variant acts the same as its positive plane, and any other value leaves the point
    ''' unchanged.
    ''' </summary>
    Public Sub MirrorAboutAxis(inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis

        Select Case inAxis
            Case eMirrorPlaneTypes.PlaneX, eMirrorPlaneTypes.PlaneX_Neg
                Me.Y = -Me.Y
                Me.Z = -Me.Z
            Case eMirrorPlaneTypes.PlaneY, eMirrorPlaneTypes.PlaneY_Neg
                Me.X = -Me.X
                Me.Z = -Me.Z
            Case eMirrorPlaneTypes.PlaneZ, eMirrorPlaneTypes.PlaneZ_Neg
                Me.Y = -Me.Y
                Me.X = -Me.X
        End Select

    End Sub

    Public Sub MirrorAboutPlane(inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

    End Sub

    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntity3D.Move

        Me.X += inDx
        Me.Y += inDy
        Me.Z += inDz

    End Sub

    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get
            ParentID = myEnt.ParentID
        End Get
        Set(ByVal value As String)
            myEnt.ParentID = value
        End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get
            ParentType = myEnt.ParentType
        End Get
        Set(ByVal value As String)
            myEnt.ParentType = value
        End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) Implements iGeomEntity3D.ReadFromXML

    End Sub
    ''' <summary>
    ''' Rotates the entity about a global axis by given angle (in DEGREES).
    ''' </summary>
    ''' <param name="inAxis"></param>
    ''' <param name="inAngle"></param>
    ''' <remarks></remarks>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate

        ' The axes that the cosine and sine overload turns about are passed on to it.
        Select Case inAxis

            ' X_Neg is passed on just like X. Any other axis value falls through and leaves the
            ' point unchanged.
            Case eAxisDirections.X, eAxisDirections.X_Neg, eAxisDirections.Y, eAxisDirections.Z

                Dim CX As Double = ZENLELIX.LorvoLix.Common.xApp.DegToRad(inAngle)
                Me.Rotate(inAxis, Math.Cos(CX), Math.Sin(CX))

        End Select

    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntity3D.Rotate

        'Rotate the point about one of the three global axes
        'CX and CY are cosine and sine of the angle.
        Dim p As New sGMPoint(Me.X, Me.Y, Me.Z)

        ' p holds the old coordinates so both new values use them. Without it, the second formula
        ' would read a coordinate that had already been overwritten. With cos 0 and sin 1, X maps
        ' (0,1,0) to (0,0,1) and Y maps (1,0,0) to (0,0,-1).
        Select Case inAxis

            Case eAxisDirections.X, eAxisDirections.X_Neg
                Me.Y = p.Y * inCX - p.Z * inCY
                Me.Z = p.Y * inCY + p.Z * inCX

            Case eAxisDirections.Y
                Me.Z = p.Z * inCX - p.X * inCY
                Me.X = p.Z * inCY + p.X * inCX

            ' This case adds the Y term to X, so with cos 0 and sin 1 the point (1,0,0) goes to
            ' (0,-1,0).
            Case eAxisDirections.Z
                Me.X = p.X * inCX + p.Y * inCY
                Me.Y = -p.X * inCY + p.Y * inCX

        End Select

    End Sub

    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntity3D.Rotate

    End Sub

    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntity3D.Scale

        Me.X *= inSx
        Me.Y *= inSy
        Me.Z *= inSz

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

    End Function

    ''' <summary>
    ''' An internal format for keeping data related.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tag As String Implements iGeomEntity3D.Tag
        Get
            Tag = myEnt.Tag
        End Get
        Set(ByVal value As String)
            myEnt.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses two in-plane coordinates for the given view and passes the third as the 2D point's
    ''' third value. For YX and ZX that third value has its sign flipped. ZVIEW and XY give the same
    ''' point, and any other plane returns the 2D origin.
    ''' </summary>
    Public Function ToGraphicEnt2D(inPlane As ZENLELIX.LorvoLix.Common.ViewPlanes) As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D

        Dim P As New ZENLELIX.LorvoLix.Gr2D.sPoint2D(0.0#, 0.0#)

        Select Case inPlane

            Case ViewPlanes.ZVIEW
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.X, Me.Y, Me.Z)
            Case ViewPlanes.XZ
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.X, Me.Z, Me.Y)
            Case ViewPlanes.YX
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.Y, Me.X, -Me.Z)
            Case ViewPlanes.YZ
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.Y, Me.Z, Me.X)
            Case ViewPlanes.ZX
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.Z, Me.X, -Me.Y)
            Case ViewPlanes.XY
                P = New ZENLELIX.LorvoLix.Gr2D.sPoint2D(Me.X, Me.Y, Me.Z)

        End Select

        Return P

    End Function

    Public Sub Transform(inMat As sMatrix) Implements iGeomEntity3D.Transform

    End Sub

    ''' <summary>
    ''' Widens each side of the caller's box in place. For a box already set from the point itself,
    ''' the values stay the same.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds

        'Update the sides of the 3D rectangular-box
        inBound.MinX = Math.Min(inBound.MinX, Me.X)
        inBound.MinY = Math.Min(inBound.MinY, Me.Y)
        inBound.MinZ = Math.Min(inBound.MinZ, Me.Z)

        inBound.MaxX = Math.Max(inBound.MaxX, Me.X)
        inBound.MaxY = Math.Max(inBound.MaxY, Me.Y)
        inBound.MaxZ = Math.Max(inBound.MaxZ, Me.Z)

    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure
#End Region


End Namespace
