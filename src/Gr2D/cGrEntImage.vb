' Provides three drawing entities: an image placed in a rectangle, a list of such images, and a
' text box that can be dragged and rotated. The image entity keeps its rectangle in the inherited
' myX0, myY0, myW and myH fields and reads the bitmap from FileName only when it is first needed.
' Draw2D converts that rectangle to device units through the viewer, shifts it by Align and draws
' the bitmap. The collection writes each living image inside its own node and builds new images
' from matching child tags, so both classes must agree on the tag names. The text entity hands
' text, position, angle and styles to a cTextBox and turns the position of one grip handle into a
' snapped angle.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design

Namespace Gr2D

    ''' <summary>cGrEntImage provides an in-memory graphic entity of type Image derived from cGrEntRectangle.</summary>
    <ZENLELIXCommon.cClassIDAttribute("ee78af8d-eb13-401c-a537-96c712448724")> _
    <TypeConverter(GetType(cGrEntImage.PropertyNameSorter))> _
    Public Class cGrEntImage
        Inherits cGrEntRectangle

#Region "PropertySorter"
        ''' <summary>
        ''' Empty subclass named in the class's TypeConverter attribute, so property ordering comes
        ''' entirely from cPropertyNameSorterBase.
        ''' </summary>
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase

        End Class
#End Region

#Region " Attribute Property Classes "

        ''' <summary>
        ''' Each of the four attribute classes passes its text to its base and overrides MyType to
        ''' return cGrEntImage, so the base can tie the attribute to this entity class.
        ''' </summary>
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase

            Public Sub New(Description As String)
                MyBase.New(Description)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImage)
                End Get
            End Property

        End Class

        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase

            Public Sub New(CategoryData As String)
                MyBase.New(CategoryData)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImage)
                End Get
            End Property

        End Class


        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase

            Public Sub New(DisplayText As String)
                MyBase.New(DisplayText)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImage)
                End Get
            End Property

        End Class

        Public Class cUserTableAttribute
            Inherits cUserTableAttributeBase
            Public Sub New(DefaultUserFieldName As String,
                           ShowField As Boolean,
                           Optional RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImage)
                End Get
            End Property

        End Class

#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Path of the bitmap to load, either as given or joined to a folder by
        ''' GetFromFile(inPath); it is also written to XML when not empty.
        ''' </summary>
        Private myFileName As String
        ''' <summary>
        ''' Cached bitmap; once loaded or set, the lazy loaders in Image, Draw2D and GetFromFile()
        ''' no longer touch FileName except on an explicit GetFromFile call.
        ''' </summary>
        Private myImage As System.Drawing.Image
        ''' <summary>
        ''' Placement of the bitmap around the projected (myX0, myY0) point; Initialize sets MidMid,
        ''' which centres it there.
        ''' </summary>
        Private myAlign As ZENLELIX.LorvoLix.Common.BoxAlignTypes
        ''' <summary>
        ''' Pixel size used only by DrawOnControl; it is filled from a Size XML line (24 when an
        ''' attribute is missing) or from the first image set while Width is still 0.
        ''' </summary>
        Private mySize As SizeF
        ''' <summary>
        ''' Pixel position used only by DrawOnControl and read from a Location XML line; WriteToXML
        ''' stores only the Rectangle, so these return only from files that carry these lines.
        ''' </summary>
        Private myLocation As PointF
#End Region

#Region "Public Constants"
        Private Const CategoryParameters As String = "Parameters\4"
#End Region

#Region "New() Overloads"
        ''' <summary>Creates a cGrEntImage object.</summary>
        Public Sub New()
            ' Initialize runs after the base constructor so that this class's XMLTag replaces
            ' whatever the base set.
            MyBase.New()
            Initialize()
        End Sub

        ''' <summary>Creates a cGrEntImage object of FileName inFileName.</summary>
        ''' <param name="inFileName">A [String] expression containing the path\name of the image file you want to display.</param>
        Public Sub New(inFileName As String)
            MyBase.New()
            myFileName = inFileName
            Initialize()
        End Sub

        ''' <summary>
        ''' Sets IDName and Caption through the inherited properties before Initialize; Initialize
        ''' touches only Align and XMLTag, so it keeps them.
        ''' </summary>
        Public Sub New(inFileName As String, inID As String, inCaption As String)
            MyBase.New()
            myFileName = inFileName
            IDName = inID
            Caption = inCaption
            Initialize()
        End Sub

        ''' <summary>
        ''' The rectangle is given in the base's projected units, not pixels; Draw2D converts it
        ''' through the viewer on every paint.
        ''' </summary>
        Public Sub New(inImg As Image, inCaption As String, inX0 As Double, inY0 As Double, inW As Double, inH As Double)
            MyBase.New()
            myImage = inImg
            Caption = inCaption
            Initialize()
            myX0 = inX0
            myY0 = inY0
            myW = inW
            myH = inH

        End Sub
        Public Sub New(inImg As Image, inCaption As String)
            MyBase.New()
            myImage = inImg
            Caption = inCaption
            Initialize()
            ' The rectangle is taken from the bitmap's pixel size at the origin, so inImg must not
            ' be Nothing or reading Width fails.
            myX0 = 0
            myY0 = 0
            myW = inImg.Width
            myH = inImg.Height
        End Sub
#End Region

#Region "Initialize()"
        ''' <summary>
        ''' Shared by all constructors; it sets only the default alignment and the tag used by
        ''' WriteToXML and ReadFromXML.
        ''' </summary>
        Private Sub Initialize()
            myAlign = ZENLELIX.LorvoLix.Common.BoxAlignTypes.MidMid
            XMLTag = "GrEntImage"
        End Sub
#End Region

#Region " Public Properties "

        ''' <summary>A [String] expression containing the path\name of the image file you want to display.</summary>
        Public Property FileName As String
            Get
                Return myFileName
            End Get
            Set(value As String)
                myFileName = value
            End Set
        End Property


        ''' <summary>
        ''' An [Image] expression containing the image of the graphic entity you want to display.
        ''' If no [Image] is set, it is loaded from the file named by FileName.
        ''' </summary>
        Public Property Image As System.Drawing.Image
            Get
                ' Loads the file on the first read and caches it; if loading throws, the error is
                ' swallowed and Nothing is returned, and the next read tries again.
                If (myImage Is Nothing) Then
                    If myFileName <> "" Then
                        Try 'catches if the file does not exist in the specificied path
                            myImage = System.Drawing.Image.FromFile(myFileName)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                Return myImage
            End Get
            Set(value As System.Drawing.Image)
                myImage = value
                ' Reading Image here goes through the getter, so assigning Nothing while FileName
                ' is set reloads the file and takes that bitmap's size. The size is taken only
                ' while Width is still 0, so a later image keeps the first size.
                If mySize.Width = 0 AndAlso Image IsNot Nothing Then mySize = Image.Size
            End Set
        End Property

        ''' <summary>Specifies position of the image relative to the rectangle of the associated cGrEntRectangle object.</summary>
        ''' <value>([BoxAlignTypes]) BoxAlignTypes expression specifying position of the image relative to the rectangle of the associated cGrEntRectangle object. </value>
        Public Property Align As ZENLELIX.LorvoLix.Common.BoxAlignTypes
            Get
                Return myAlign
            End Get
            Set(value As ZENLELIX.LorvoLix.Common.BoxAlignTypes)
                myAlign = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>Draws the associated image of the entity object on a control. </summary>
        ''' <param name="inCtrl">A reference to the control that the image gets drawn on.</param>
        ''' <returns>The default [FunctionResponse].</returns>
        Public Function DrawOnControl(inCtrl As Windows.Forms.Control) As ZENLELIX.LorvoLix.Common.FunctionResponse
            ' Only the DrawImage call uses the control; the image is drawn at myLocation with
            ' mySize in pixels, and the viewer's projection is not applied.
            Dim FR As ZENLELIX.LorvoLix.Common.FunctionResponse
            If (myImage IsNot Nothing) Then
                ' The Graphics from CreateGraphics is disposed by Using, so the drawing is not
                ' kept when the control repaints.
                Using gr As Graphics = inCtrl.CreateGraphics
                Dim h As Integer = CInt(myLocation.Y)
                Dim w As Integer = CInt(myLocation.X)
                Dim ImgWidth As Integer
                Dim ImgHeight As Integer
                ImgWidth = CInt(mySize.Width)
                ImgHeight = CInt(mySize.Height)
                gr.DrawImage(myImage, w, h, ImgWidth, ImgHeight)
                End Using
            End If
            Return FR
        End Function

        Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)

            Dim x1 As Single, y1 As Single
            Dim w As Single, H As Single

            ' Same lazy load as the Image getter, reading myFileName directly; a missing or empty
            ' path leaves myImage Nothing and nothing is drawn.
            If (myImage Is Nothing) Then
                Try 'catches if the file does not exist in the specificied path
                    myImage = System.Drawing.Image.FromFile(myFileName)
                Catch ex As Exception
                End Try
            End If

            If (myImage IsNot Nothing) Then
                Try ' Avoids crashing while deleting the XML file from the disk
                    ' Converts the stored rectangle from projected to device coordinates; width
                    ' and height go through their own conversions, separate from the corner.
                    x1 = CSng(inViewer.ProjectedToDeviceX(myX0))
                    y1 = CSng(inViewer.ProjectedToDeviceY(myY0))
                    w = CSng(inViewer.ProjectedToDeviceW(myW))
                    H = CSng(inViewer.ProjectedToDeviceH(myH))

                    ' Example: device point (100, 200) with w 40 and H 20. MidMid draws at (80,
                    ' 190), centred on the point; TopLeft draws at (100, 180); any other value
                    ' draws at (100, 200).
                    Select Case myAlign
                        Case BoxAlignTypes.MidMid
                            x1 -= w / 2
                            y1 -= H / 2
                        Case BoxAlignTypes.TopLeft
                            y1 -= H
                        Case Else
                    End Select
                    inPaper.DrawImage(myImage, x1, y1, w, H)

                    ' The base rectangle is drawn over the image only while it is selected, which
                    ' gives the selection outline.
                    If Selected Then MyBase.Draw2D(inPaper, inViewer)

                Catch ex As Exception

                End Try
            End If

        End Sub

        ''' <summary>
        ''' Writes IDName, Caption and FileName only when they are not empty. Then it writes one
        ''' Rectangle line whose X1, Y1, W and H attribute names match those ReadFromXML parses.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inTabs As Integer)
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
                If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
                If myFileName <> "" Then .WriteValueLine("FileName", myFileName, inTabs + 1)
                .WriteAttributeLine("Rectangle", inTabs + 1,
                                       "X1", ZENLELIX.LorvoLix.Common.xApp.DblToStr(myX0),
                                       "Y1", ZENLELIX.LorvoLix.Common.xApp.DblToStr(myY0),
                                       "W", ZENLELIX.LorvoLix.Common.xApp.DblToStr(myW),
                                       "H", ZENLELIX.LorvoLix.Common.xApp.DblToStr(myH)
                                       )
                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub

        ''' <summary>
        ''' Reads lines until EOF, the given end tag or this entity's closing tag, whichever comes
        ''' first. Tags it does not know are skipped, so child lines can come in any order.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inEndTag As String)
            Dim attrsPair() As String
            Dim attrs() As String
            Dim attrsPairRects() As String
            While Not (inFile.EOF)
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "IDName"
                        IDName = inFile.ValString
                    Case "Caption"
                        Caption = inFile.ValString
                    ' "DataSource" is read as a second name for the file path; only "FileName" is
                    ' ever written.
                    Case "FileName", "DataSource"
                        myFileName = inFile.ValString
                    Case "Size"
                        attrsPair = inFile.AttributesPairString
                        ' CInt rounds the value to a whole number before it is stored in the
                        ' Single field, so a W of 31.6 becomes 32.
                        mySize.Width = CInt(ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPair, "W", 24))
                        mySize.Height = CInt(ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPair, "H", 24))
                    Case "Location"
                        attrsPair = inFile.AttributesPairString()
                        myLocation.X = CInt(ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPair, "X", 0))
                        myLocation.Y = CInt(ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPair, "Y", 0))
                    Case "Rectangle"
                        attrsPairRects = inFile.AttributesPairString()
                        ' Missing rectangle attributes read as 0, which gives a zero-sized entity
                        ' that Draw2D projects to zero width or height.
                        myX0 = ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPairRects, "X1", 0)
                        myY0 = ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPairRects, "Y1", 0)
                        myW = ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPairRects, "W", 0)
                        myH = ZENLELIX.LorvoLix.Common.cXMLFile.FindDblAttrFromPairList(attrsPairRects, "H", 0)
                        ' Rebuilds the base rectangle's mesh from the four values just read, so
                        ' selection and outline match the loaded rectangle.
                        MyBase.GenerateMesh()

                    Case inEndTag, "/" & XMLTag
                        Exit While
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Loads the image of the entity object from the file named by FileName, if any.
        ''' </summary>
        ''' <returns>Function returns an [Image] expression containing the associated image of the entity object.</returns>
        Public Function GetFromFile() As System.Drawing.Image
            ' Unlike the Image getter, this reloads every time FileName is not empty; when loading
            ' fails, the earlier bitmap is kept and returned.
            If myFileName <> "" Then
                Try 'catches if the file does not exist in the specificied path
                    myImage = System.Drawing.Image.FromFile(myFileName)
                Catch ex As Exception
                End Try
            End If
            Return myImage
        End Function


        ''' <summary>
        ''' Loads the image of the entity object from the file named by FileName in the folder inPath, if any.
        ''' </summary>
        ''' <param name="inPath">A [String] expression containing the path to the image file.</param>
        ''' <returns>An [Image] expression containing the image of the entity object.</returns>
        Public Function GetFromFile(inPath As String) As System.Drawing.Image
            If myFileName <> "" Then
                Try 'catches if the file does not exist in the specificied path
                    ' Joins folder and name with a backslash, so folder "pics" and FileName
                    ' "a.png" load "pics\a.png"; a FileName that is already absolute is still
                    ' prefixed.
                    myImage = System.Drawing.Image.FromFile(inPath & "\" & myFileName)
                Catch ex As Exception
                End Try
            End If
            Return myImage
        End Function

#End Region

    End Class

    ''' <summary>Provides a collection of GraphicImage objects.</summary>
    <TypeConverter(GetType(cGrEntImages.PropertyNameSorter))>
    <ZENLELIXCommon.cClassID("079a0f1b-94fe-4b91-8e9a-a96c521094cf")>
    Public Class cGrEntImages
        Inherits cGraphicEntities

#Region "Property Name Sorter Class"
        ''' <summary>
        ''' Empty sorter named by the collection's TypeConverter attribute; ordering comes from the
        ''' base.
        ''' </summary>
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase
        End Class
#End Region

#Region " Attribute Property Classes "

        ''' <summary>
        ''' The attribute classes for the collection mirror those of cGrEntImage, but MyType returns
        ''' cGrEntImages.
        ''' </summary>
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase

            Public Sub New(Description As String)
                MyBase.New(Description)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImages)
                End Get
            End Property

        End Class

        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase

            Public Sub New(CategoryData As String)
                MyBase.New(CategoryData)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImages)
                End Get
            End Property

        End Class


        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase

            Public Sub New(DisplayText As String)
                MyBase.New(DisplayText)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImages)
                End Get
            End Property

        End Class

        Public Class cUserTableAttribute
            Inherits cUserTableAttributeBase
            Public Sub New(DefaultUserFieldName As String,
                           ShowField As Boolean,
                           Optional RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntImages)
                End Get
            End Property

        End Class

#End Region

#Region "Public Constants"
        Private Const CategoryParameters As String = "Parameters\4"
#End Region

        ''' <summary>Creates a cGrEntImages()</summary>
        Public Sub New()
            MyBase.New()
            ' Tag written around the collection; ReadFromXML also stops at its closing form.
            XMLTag = "GraphicImages"
        End Sub

#Region "Overloaded Properties"
        Default Public Overloads ReadOnly Property Item(Index As Integer) As cGrEntImage
            Get
                ' Casts the stored entity, so an element that is not a cGrEntImage makes CType
                ' throw.
                Return CType(MyBase.Item(Index), cGrEntImage)
            End Get
        End Property
#End Region

#Region "Overloaded Methods"
        Public Overloads Sub Add(inObj As cGrEntImage, Optional inKey As String = "")
            ' The inKey argument is ignored; every image is added with an empty key.
            MyBase.Add(inObj, "")
        End Sub
        ''' <summary>Deletes the cGrEntImage object from the cGrEntImages collection.</summary>
        ''' <param name="Index">[Integer] index of the cGrEntImage object that you want to delete. </param>
        Public Overloads Sub Remove(Index As Integer)
            ' An index outside 0..Count-1 is ignored with no error, so Remove(-1) or Remove(Count)
            ' changes nothing.
            If Index > (Me.Count - 1) Or Index < 0 Then
                ' don't delete anything
            Else
                MyBase.RemoveAt(Index)
            End If
        End Sub

        Public Overrides Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inTabs As Integer)
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                ' IDName and Caption are always written, even when empty, unlike in
                ' cGrEntImage.WriteToXML.
                .WriteValueLine("IDName", IDName, inTabs + 1)
                .WriteValueLine("Caption", Caption, inTabs + 1)
                For I As Integer = 0 To Me.Count - 1
                    ' Only images whose Alive flag is set are saved, so entities marked dead are
                    ' dropped from the file while they stay in the list.
                    If Item(I).Alive Then Item(I).WriteToXML(inFile, inTabs + 1)
                Next
                .WriteNodeEnd(XMLTag, inTabs)
            End With

        End Sub

        Public Overrides Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inEndTag As String)
            Dim newG As cGrEntImage

            While Not (inFile.EOF)
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "IDName"
                        IDName = inFile.ValString
                    Case "Caption"
                        Caption = inFile.ValString
                    ' Both tag names create an image; the closing tag passed to the child is built
                    ' from the tag just read. A "GraphicImage" node therefore ends at
                    ' "/GraphicImage", even though the child's own XMLTag is "GrEntImage".
                    Case "GraphicImage", "GrEntImage"
                        newG = New cGrEntImage
                        newG.ReadFromXML(inFile, "/" & inFile.TagText)
                        Add(newG, "")
                    Case inEndTag, "/" & XMLTag
                        Exit While
                End Select
            End While

        End Sub

#End Region


    End Class

    ''' <summary>Provides a graphic text entity enclosed by a rectangle that includes mesh, zorder and other 
    ''' properites defined by cGraphicEntity superclass.</summary>
    <TypeConverter(GetType(cGrEntTextInRect.PropertyNameSorter))> _
    <ZENLELIXCommon.cClassIDAttribute("983fd54b-d478-44fd-86bb-26a45414203f")> _
    Public Class cGrEntTextInRect
        Inherits cGraphicEntity

#Region "Private variables"
        ''' <summary>
        ''' Copied by the copy constructor together with myShowTB and myRotatble.
        ''' </summary>
        Private myShowRect As Boolean
        ''' <summary>
        ''' Holds the text, reference point, angle, rectangle and styles; most properties and
        ''' transforms of this entity pass straight through to it.
        ''' </summary>
        Private myTxt As cTextBox
        ''' <summary>
        ''' When False, Draw2D skips the text, while the selection grip is still drawn.
        ''' </summary>
        Private myShowTB As Boolean = True
        Private myRotatble As Boolean = True

        Private myView As cGraphicViewerGDI
#End Region

#Region "PropertySorter"
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase
        End Class
#End Region

#Region " Attribute Property Classes "

        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase

            Public Sub New(Description As String)
                MyBase.New(Description)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntTextInRect)
                End Get
            End Property

        End Class

        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase

            Public Sub New(CategoryData As String)
                MyBase.New(CategoryData)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntTextInRect)
                End Get
            End Property

        End Class


        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase

            Public Sub New(DisplayText As String)
                MyBase.New(DisplayText)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntTextInRect)
                End Get
            End Property

        End Class

        Public Class cUserTableAttribute
            Inherits cUserTableAttributeBase
            Public Sub New(DefaultUserFieldName As String,
                           ShowField As Boolean,
                           Optional RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub

            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntTextInRect)
                End Get
            End Property

        End Class

#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Rebuilt on every SelectAtPoint call as the rotated outline of the drawn text.
        ''' </summary>
        Private myPG As cPolygon2D
        Private Const CategoryParameters As String = "Parameters\4"
#End Region


#Region " Events and Event Delegates "
        ''' <summary>
        ''' Raised by the Caption setter with the new text.
        ''' </summary>
        Public Delegate Sub TextChangedEventHandler(Source As cGraphicEntity, outText As String)
        Public Event TextChanged As TextChangedEventHandler
#End Region

#Region "New() actions"
        Public Sub New()
            MyBase.New()

            Initialize()
        End Sub

        ''' <summary>
        ''' Does not call Initialize. The text box is duplicated so the clone can be edited apart
        ''' from the source, and the three flags are copied by value.
        ''' </summary>
        Public Sub New(value As cGrEntTextInRect)
            MyBase.New(value)
            myTxt = value.myTxt.Duplicate
            myShowRect = value.myShowRect : myShowTB = value.myShowTB : myRotatble = value.myRotatble
        End Sub

        ''' <summary>
        ''' Initialize first creates a blank text box, which is then replaced by inTxt; the base
        ''' text styles are then taken from inTxt.
        ''' </summary>
        Public Sub New(inTxt As cTextBox)
            MyBase.New()

            Initialize()

            myTxt = inTxt
            MyBase.TextProperties = myTxt.TextProperties
        End Sub

        ''' <summary>
        ''' The text box gets the rectangle and FitInRect, and its styles come from the base
        ''' TextProperties that Initialize set to Blue Arial 8.
        ''' </summary>
        Public Sub New(inX As Double, inY As Double, inW As Double, inH As Double, inText As String)
            MyBase.New()

            Initialize()
            myTxt = New cTextBox(inText, New sPoint2D(inX, inY), 0, False)
            myTxt.FitInRect = True
            myTxt.Rectangle = New cRectangle2D(inX, inY, inW, inH)

            myTxt.TextProps = MyBase.TextProperties
        End Sub

        ''' <summary>
        ''' Same as the rectangle overload without a rectangle or FitInRect, so the text is placed
        ''' only at its reference point.
        ''' </summary>
        Public Sub New(inX As Double, inY As Double, inText As String)
            MyBase.New()

            Initialize()
            myTxt = New cTextBox(inText, New sPoint2D(inX, inY), 0, False)

            myTxt.TextProps = MyBase.TextProperties
        End Sub

        ''' <summary>
        ''' Public, and it replaces myTxt with a new blank text box, so calling it on a live entity
        ''' drops the current text. It also sets a new unique IDName and rebuilds the grip handle.
        ''' </summary>
        Public Sub Initialize()
            ClassCode = "TextInRectangle"
            ClassName = "GrEntTextInRect"
            IDName = xApp.GenerateUniqueObjectID(Me)
            XMLTag = "TextInRectangle"
            myTxt = New cTextBox("", False)
            MyBase.DrawProperties = New sDrawProperties(System.Drawing.Color.DarkGray, 2)
            MyBase.TextProperties = New sTextProperties(System.Drawing.Color.Blue, "Arial", 8)
            InitializeSizingHandles()
        End Sub
#End Region

#Region " Clone() "

        ''' <summary>
        ''' Returns a copy made by the copy constructor, which duplicates the text box.
        ''' </summary>
        Public Overrides Function Clone() As ZENLELIXCommon.cModelBase
            Return New cGrEntTextInRect(Me)
        End Function

#End Region

#Region " Public Properties and property methods "

        Public Property Rotatable As Boolean
            Get
                Return myRotatble
            End Get
            Set(value As Boolean)
                myRotatble = value
            End Set
        End Property

        ''' <summary>
        ''' Location and Angle read and write the text box's reference point and angle directly;
        ''' this class keeps no copy of either.
        ''' </summary>
        Public Property Location As sPoint2D
            Get
                Return myTxt.RefPoint
            End Get
            Set(value As sPoint2D)
                myTxt.RefPoint = value
            End Set
        End Property

        Public Property TextBox As cTextBox
            Get
                Return myTxt
            End Get
            Set(value As cTextBox)
                myTxt = value
            End Set
        End Property

        Public Property ShowTextBox As Boolean
            Get
                Return myShowTB
            End Get
            Set(value As Boolean)
                myShowTB = value
            End Set
        End Property

        Public Property Angle As Double
            Get
                Return myTxt.Angle
            End Get
            Set(value As Double)
                myTxt.Angle = value
            End Set
        End Property

        ''' <summary>
        ''' Caption is the text box's text. Every set raises TextChanged, even when the text is
        ''' unchanged.
        ''' </summary>
        Public Overrides Property Caption As String
            Get
                Return myTxt.Text
            End Get
            Set(value As String)
                myTxt.Text = value
                RaiseEvent TextChanged(Me, value)
            End Set
        End Property

        ''' <summary>
        ''' DisplayTag reads and writes the text box's DisplayTag; it is not stored by this class.
        ''' </summary>
        Public Overrides Property DisplayTag As String
            Get
                Return myTxt.DisplayTag
            End Get
            Set(value As String)
                myTxt.DisplayTag = value
            End Set
        End Property

        ''' <summary>
        ''' The bounds start from sBounds2D(0) and are widened only by the reference point, so they
        ''' do not cover the text's width. The result is also stored in the base.
        ''' </summary>
        Public Overrides Property ProjectedBounds() As sBounds2D
            Get
                ProjectedBounds = New sBounds2D(0)
                myTxt.RefPoint.UpdateBounds(ProjectedBounds)
                MyBase.ProjectedBounds = ProjectedBounds
            End Get
            Set(value As sBounds2D)
                MyBase.ProjectedBounds = value
            End Set
        End Property


        ''' <summary>
        ''' Styles live in the text box; setting them also clears the text box's DispTag.
        ''' </summary>
        Public Overrides Property TextProperties As sTextProperties
            Get
                Return myTxt.TextProps
            End Get
            Set(value As sTextProperties)
                myTxt.TextProps = value
                myTxt.DispTag = ""
            End Set
        End Property

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Creates one circular grip, numbered 0, that moves along an arc; it starts hidden, and
        ''' Draw2D shows it only while the entity is selected.
        ''' </summary>
        Protected Overrides Sub InitializeSizingHandles()
            SizingHandles.Clear()
            SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, LorvoLix.Common.BasicShapeTypes.Circle)
            SizingHandles(0).DrawProperties = New sDrawProperties(
                Color.DarkRed,
                0,
                Color.LightSalmon,
                True,
                True
                )

            SizingHandles(0).SizingDirection = LorvoLix.Common.SizingDirectionTypes.AlongArc

            SizingHandles.SetVisible(False)
        End Sub

        ''' <summary>
        ''' The text box draws the text, in its rectangle when it has one; it is hidden while the
        ''' viewer's TextBox edits it in place (ShowTextBox False).
        ''' </summary>
        Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
            If myShowTB Then myTxt.Draw2D(inPaper, inViewer)
            ' While selected the rotation grip shows straight above the reference point at angle 0,
            ' turned with the text, where OnMouseMove reads the angle back.
            Dim aGrip As New sPoint2D(0, 3 * xApp.SizingHandleSize)
            aGrip.Rotate(-myTxt.Angle) : aGrip.Move(myTxt.RefPoint.X, myTxt.RefPoint.Y)
            SizingHandles(0).SetPosition(aGrip.X, aGrip.Y)
            SizingHandles.SetVisible(Selected)
            If Selected Then SizingHandles.Draw2D(inPaper, inViewer)
        End Sub

        ''' <summary>
        ''' Moves the text box and then the base entity by the same delta; Z matters only to the
        ''' base.
        ''' </summary>
        Public Overrides Sub Move(Dx As Double, Dy As Double, Dz As Double)
            myTxt.Move(Dx, Dy)
            MyBase.Move(Dx, Dy, Dz)
        End Sub

        Public Overrides Sub SizeByRefLine(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double, Optional LockAspect As Boolean = True)
        End Sub

        ''' <summary>
        ''' Handles are tested first, so a click on a visible grip selects the entity before the
        ''' text area is checked.
        ''' </summary>
        Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean
            ' mesh point to check for selection
            Dim W As Double
            Dim H As Double
            Dim cnP As Double
            Dim cnQ As Double
            If SizingHandles.IsAnyVisible Then
                SizingHandles.SelectAtPoint(inX, inY)
            End If
            If SizingHandles.IsAnySelected Then
                Selected = True
                Return True
            End If
            ' The drawn rectangle's size and (X1, Y1) define the hit area: a W by H box centred on
            ' the origin, turned by the text angle and moved onto (X1, Y1).
            With myTxt.DrawnRect
                W = .Width
                H = .Height
                cnP = .X1
                cnQ = .Y1
            End With

            myPG = New cPolygon2D(New cRectangle2D(-W / 2, -H / 2, W, H))
            myPG.Rotate(-myTxt.Angle)
            myPG.Move(cnP, cnQ)

            ' When the point misses, the function ends with its default value False and leaves
            ' Selected unchanged.
            If (myPG.SelectAtPoint(inX, inY) = True) Then
                Selected = True
                Return True
            Else

            End If

        End Function


        Public Overrides Function SelectInRectangle(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As Boolean

            ' The two corners become a rectangle from (inX1, inY1) of width inX2 - inX1 and height
            ' inY2 - inY1, so corners (10, 20) and (30, 50) give a 20 by 30 box.
            If (myTxt.SelectInRectangle(New cRectangle2D(inX1, inY1, inX2 - inX1, inY2 - inY1)) = True) Then
                Selected = True
                Return True
            Else

            End If
        End Function


        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, inDrawMode As GrViewerModes)
            Dim idx As Integer
            Dim useDefaultBehavior As Boolean = False
            Dim newPosition As sPoint2D

            ' idx keeps its default 0, so the grip that is moved is the same first grip that was
            ' tested.
            If SizingHandles(0).Selected Then
                SizingHandles(idx).SetPosition(inArgs.X, inArgs.Y)
                newPosition = New sPoint2D(SizingHandles(0).X0, SizingHandles(0).Y0)
                useDefaultBehavior = True
            End If
            If useDefaultBehavior Then
                ' The angle of the line from the reference point to the grip is rounded by CInt
                ' and lowered by 90, so a grip straight along the angle-0 direction reads 0.
                With New cLine2D(myTxt.RefPoint, newPosition)
                    Dim AngleDgr As Integer = CInt(.AngleDeg)
                    AngleDgr -= 90
                    ' Snaps near values to round angles, and the first matching Case wins. For
                    ' example 93 gives 3, which snaps to 0, and 118 gives 28, which snaps to 30.
                    ' Values outside every range, such as -18, are kept unchanged.
                    Select Case AngleDgr
                        Case -100 To -80
                            AngleDgr = -90
                        Case -47 To -43
                            AngleDgr = -45
                        Case -10 To 0
                            AngleDgr = 0
                        Case 0 To 10
                            AngleDgr = 0
                        Case 25 To 35
                            AngleDgr = 30
                        Case 40 To 50
                            AngleDgr = 45
                        Case 55 To 65
                            AngleDgr = 60
                        Case 80 To 100
                            AngleDgr = 90
                        Case 115 To 125
                            AngleDgr = 120
                        Case 170 To 190
                            AngleDgr = 180
                        Case 260 To 280
                            AngleDgr = 270
                        Case Else
                    End Select

                    myTxt.Angle = CDbl(AngleDgr)
                End With
            Else
                ' Without an active grip, dragging a selected entity moves it by the mouse delta.
                If Selected Then
                    Dim xO As Double = myTxt.RefPoint.X
                    Dim yO As Double = myTxt.RefPoint.Y
                    ' Only the text box (its reference point and rectangle) follows the mouse
                    ' delta here, whereas Move also moves the base entity.
                    myTxt.Move(inArgs.DeltaX, inArgs.DeltaY)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The text box angle is lowered by the turn while the base is turned by it, because the
        ''' text angle runs the other way; Draw2D and SelectAtPoint also use -Angle.
        ''' </summary>
        Public Overrides Sub RotateZ(Angle As Double)
            myTxt.Angle -= Angle
            MyBase.RotateZ(Angle)
        End Sub

        ''' <summary>
        ''' Does the same as RotateZ, including the call to the base RotateZ.
        ''' </summary>
        Public Overrides Sub RotateZLocal(Angle As Double)
            myTxt.Angle -= Angle
            MyBase.RotateZ(Angle)
        End Sub

        ''' <summary>
        ''' Passes the factors to the text box's reference point and then to the base entity; the
        ''' text angle is not changed.
        ''' </summary>
        Public Overrides Sub Scale(Sx As Double, Sy As Double, Sz As Double)
            myTxt.RefPoint.Scale(Sx, Sy)
            MyBase.Scale(Sx, Sy, Sz)
        End Sub

        Public Overrides Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, inTabs As Integer)
            ' The nested text box is renamed before writing so that its node always uses the
            ' "TextBox" tag.
            myTxt.XMLTag = "TextBox"
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                myTxt.WriteToXML(inFile, inTabs + 1)
                ' ZOrder is written only when it is not 0, so a missing ZOrder line means 0.
                If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub

#End Region
    End Class

End Namespace
