' Holds value-type records for 2D drawing: per-view settings, a viewing window, view captions,
' per-object display options, a growable list of views, and single- and double-precision 2D
' vectors. Captions and display options write themselves to a line-based XML file through cXMLFile
' as a start node, value lines and an end node. They read back by taking one line at a time and
' switching on its tag until the caller's end tag or the end of the file. Tags the reader does not
' recognise are skipped, so the reader must be called after the opening node has been consumed.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
'****************************************************************************************************
Public Structure sViewSettings
	'Settings that depend on the 3D scale of a plan view. Drawing is always carried out in 3D coordinates so no need to use
	'input size in inch units
	Public IDName As String
	Public ProjType As ProjectionTypes
	Public ViewPlane As ViewPlanes
	Public ViewBounds As sBounds2D
	'All inputs are in inches (1:96). Size to this value in current 2D coordinate system
	Public TextSizeInInch As Double
	Public ArrowSizeInInch As Double
	Public LineThicknessInInch As Double
	Public Tag As String
	Public Params As sParameterInTextSet

	#Region " CTORS"

	''' <summary>
	''' Sets only the ID and a perspective projection; the view plane, bounds, sizes, tag and
	''' parameters keep their default values.
	''' </summary>
	Public Sub New(inID As String)
		IDName = inID
		ProjType = ProjectionTypes.Perspective
	End Sub

	Public Sub New(inID As String, inProjType As ProjectionTypes)
		IDName = inID
		ProjType = inProjType
	End Sub

	Public Sub New(inID As String, inProjType As ProjectionTypes, inViewPlane As ViewPlanes)
		IDName = inID
		ProjType = inProjType
		ViewPlane = inViewPlane
	End Sub

	#End Region

	''' <summary>
	''' Sets all three sizes in one call; the values are taken as inches, per the field comment
	''' above.
	''' </summary>
	Public Sub SetBasicSizes(inTextSize As Double, inArrowSize As Double, inLineWidth As Double)
		TextSizeInInch = inTextSize
		ArrowSizeInInch = inArrowSize
		LineThicknessInInch = inLineWidth
	End Sub

End Structure
'*****************************************************************************************************
Public Structure sViewWindow
	'Window is viewing region
	Public ScaleX As Double
	Public ScaleY As Double
	Public OffsetX As Double
	Public OffsetY As Double
	Public MarLeft As Double
	Public MarRight As Double
	Public MarTop As Double
	Public MarBot As Double
	Public Width As Double
	Public Height As Double
	Public ZoomFact As Double
	Public X1 As Double
	Public Y1 As Double
	Public X2 As Double
	Public Y2 As Double
	Public Params As sParameterInTextSet

	''' <summary>
	''' Mean of the two window dimensions, for example a width of 800 and a height of 600 give 700.
	''' </summary>
	Public Function AverageSize() As Double
		Return (Width + Height) / 2
	End Function

End Structure
'****************************************************************************************************
Public Structure sViewCaption
	Public MainText As String
	Public MainDispTag As String
	Public SubText As String
	Public SubDispTag As String
	Public RefPoint As sPoint2D
	Public Bounds As sBounds2D
	Public MainBoundsUpdated As Boolean
	Public Visible As Boolean
	Public Params As sParameterInTextSet

	''' <summary>
	''' Visible is written only when it is False, and only the two caption texts and that flag are
	''' saved; the reference point, bounds and display tags are not stored.
	''' </summary>
	Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer)
		With inFile
			.WriteNodeStart("ViewCaption", inTabs)
			.WriteValueLine("MainCap", MainText, inTabs + 1)
			.WriteValueLine("SubCap", SubText, inTabs + 1)
			If Not Visible Then .WriteValueLine("Visible", Visible.ToString, inTabs + 1)
			.WriteNodeEnd("ViewCaption", inTabs)
		End With
	End Sub

	''' <summary>
	''' Stops at the caller's end tag or at end of file; a file with no Visible line leaves Visible
	''' as it was before the call.
	''' </summary>
	Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String)
		Do Until inFile.EOF
			inFile.ReadNextLine()
			Select Case inFile.TagText
				Case "MainCap"
					MainText = inFile.ValString
				Case "SubCap"
					SubText = inFile.ValString
				Case "Visible"
					Visible = inFile.ValBool
				Case inEndTag
					Exit Do
			End Select
		Loop
	End Sub
End Structure
'****************************************************************************************************
Public Structure sViewOption
	Public Alive As Boolean
	Public DispTag As String
	Public Caption As String
	Public Category As ObjViewCategories
	Public SubType As String
	Public HasText As Boolean
	Public HasLine As Boolean
	Public HasFill As Boolean
	Public HasArrows As Boolean
	Public Visible As Boolean
	Public DrawProps As sDrawProperties
	Public PrintProps As sDrawProperties
	Public TextDraw As sTextProperties
	Public TextPrint As sTextProperties
	Public Arrow1 As sArrowHead
	Public Arrow2 As sArrowHead
	Public LayerName As String
	Public Desc As String
	Public Edited As Boolean
	Public Tag As String
	Public Params As sParameterInTextSet

	#Region " CTORS"

	''' <summary>
	''' Sets identity and the content flags, and sets Visible to True with arrows off; Alive and the
	''' draw, print, text and arrow settings keep their defaults.
	''' </summary>
	Public Sub New(inDispTag As String, inCap As String, inCat As ObjViewCategories, inType As String, Optional inHasLine As Boolean = True, _
	               Optional inHasFill As Boolean = False, Optional inHasText As Boolean = False)
		DispTag = inDispTag
		Caption = inCap
		Category = inCat
		HasText = inHasText
		HasLine = inHasLine
		HasFill = inHasFill
		HasArrows = False
		Visible = True
		Edited = False
	End Sub

	''' <summary>
	''' Fills the screen and print draw sets from the same arguments and marks the option alive; the
	''' line colour goes only into the screen set.
	''' </summary>
	Public Sub New(ByRef Caption As String, ViewCode As ObjViewCategories, Visible As Boolean, tColor As Color, Layer As String, LineType As DashStyle, _
	               LineWidth As Double, FillColor As Color, Optional Filled As Boolean = False, Optional Outlined As Boolean = True)
		Me.Category = ViewCode
		Me.Caption = Caption
		LayerName = Layer
		Me.Visible = Visible
		DrawProps.LineColor = tColor
		DrawProps.LineStyle = LineType
		DrawProps.LineWidth = LineWidth
		DrawProps.Filled = Filled
		DrawProps.FillColor1 = FillColor
		DrawProps.Outlined = Outlined
		DrawProps.Visible = True
		PrintProps.LineStyle = LineType
		PrintProps.LineWidth = LineWidth
		PrintProps.Filled = Filled
		PrintProps.FillColor1 = FillColor
		PrintProps.Outlined = Outlined
		PrintProps.Visible = True
		Alive = True
	End Sub

	#End Region

	''' <summary>
	''' Screen and print text get the same font, size, style and alignment, but print colour is
	''' always black whatever TextColor is; both alignments default to FullAuto.
	''' </summary>
	Public Sub AssignObjTextProps(FontName As String, TextSize As Double, IsBold As Boolean, IsItalic As Boolean, TextColor As Color, _
	                              IsCaps As Boolean, IsOnlyText As Boolean, Optional inHAlign As HorAlignTypes = HorAlignTypes.FullAuto, _
	                              Optional inVAlign As VerAlignTypes = VerAlignTypes.FullAuto)
		HasText = True
		TextDraw.Size = TextSize
		TextDraw.FontName = FontName
		TextDraw.Bold = IsBold
		TextDraw.Italic = IsItalic
		TextDraw.AllCaps = IsCaps
		TextDraw.Color = TextColor
		TextDraw.Visible = True
		TextDraw.VAlign = inVAlign
		TextDraw.HAlign = inHAlign
		'Assign same to print
		TextPrint.Size = TextSize
		TextPrint.FontName = FontName
		TextPrint.Bold = IsBold
		TextPrint.Italic = IsItalic
		TextPrint.AllCaps = IsCaps
		TextPrint.Color = Color.Black
		TextPrint.VAlign = inVAlign
		TextPrint.HAlign = inHAlign
		TextPrint.Visible = True
	End Sub

	''' <summary>
	''' Both arrow ends receive the same head type, fill and leader, and inSize is used for both the
	''' X and Y scale, so heads are never stretched.
	''' </summary>
	Public Sub AssignObjArrowProps(inArHead As eArrowHeadTypes, inFilled As Boolean, inSize As Double, inLeader As Boolean)
		HasArrows = True
		Arrow1.HeadType = inArHead
		Arrow1.ScaleX = inSize
		Arrow1.ScaleY = inSize
		Arrow1.Filled = inFilled
		Arrow1.ShowLeader = inLeader
		Arrow1.Alive = True
		Arrow2.HeadType = inArHead
		Arrow2.ScaleX = inSize
		Arrow2.ScaleY = inSize
		Arrow2.Filled = inFilled
		Arrow2.ShowLeader = inLeader
		Arrow2.Alive = True
	End Sub

	''' <summary>
	''' Changes the option passed by reference, not this instance; the caller's variable carries the
	''' texture file and the textured flag.
	''' </summary>
	Public Sub AssignObjTexture(ByRef inOpt As sViewOption, inTxtFile As String)
		inOpt.DrawProps.TextureFile = inTxtFile
		inOpt.DrawProps.Textured = True
	End Sub

	''' <summary>
	''' Like the texture helper, this sets alignment on the passed option rather than on Me, keeping
	''' screen and print alignment equal.
	''' </summary>
	Public Sub AssignObjTextAlignment(ByRef inOpt As sViewOption, inHAlign As HorAlignTypes, inVAlign As VerAlignTypes)
		'Screen
		inOpt.TextDraw.VAlign = inVAlign
		inOpt.TextDraw.HAlign = inHAlign

		'Print
		inOpt.TextPrint.VAlign = inVAlign
		inOpt.TextPrint.HAlign = inHAlign
	End Sub

	''' <summary>
	''' Nested property sets are parsed from comma-separated attribute pairs on their single line;
	''' flags absent from the file keep whatever value the instance already held.
	''' </summary>
	Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String)
		Do Until inFile.EOF
			inFile.ReadNextLine()
			Select Case inFile.TagText
				Case "Caption"
					Caption = inFile.ValString
				Case "Category"
					Try
						' An unknown or malformed category name makes the parse throw, and the
						' option falls back to the General category instead.
						Category = [Enum].Parse(GetType(ObjViewCategories), inFile.ValString)
					Catch ex As Exception
						Category = ObjViewCategories.General
					End Try
				Case "DispTag"
					DispTag = inFile.ValString
				Case "ItemType"
					'obsolete property
				Case "HasText"
					HasText = inFile.ValBool
				Case "HasFill"
					HasFill = inFile.ValBool
				Case "HasLine"
					HasLine = inFile.ValBool
				Case "Edited"
					Edited = inFile.ValBool
				Case "HasArrows"
					HasArrows = inFile.ValBool
				Case "ScreenDrawProps"
					DrawProps.FromAttrPairList(inFile.AttributesPairString(","))
				Case "ScreenTextProps"
					TextDraw.FromAttrPairList(inFile.AttributesPairString(","))
				Case "PrintDrawProps"
					PrintProps.FromAttrPairList(inFile.AttributesPairString(","))
				Case "PrintTextProps"
					TextPrint.FromAttrPairList(inFile.AttributesPairString(","))
				Case "Arrow1"
					Arrow1.FromAttrPairList(inFile.AttributesPairString(","))
				Case "Arrow2"
					Arrow2.FromAttrPairList(inFile.AttributesPairString(","))
				' Accepts either the caller's end tag or the literal closing node; Visible is
				' never written by WriteToXML, so it is restored here, and only when an end tag is
				' actually reached, not at end of file.
				Case inEndTag, "/ViewOption"
					Visible = True '!Must assign here.
					Exit Do
			End Select
		Loop
	End Sub

	''' <summary>
	''' The XMLTag values are set first so that each property set writes under the tag that
	''' ReadFromXML switches on.
	''' </summary>
	Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer)
		DrawProps.XMLTag = "ScreenDrawProps"
		PrintProps.XMLTag = "PrintDrawProps"
		TextDraw.XMLTag = "ScreenTextProps"
		TextPrint.XMLTag = "PrintTextProps"

		inFile.WriteNodeStart("ViewOption", inTabs)
		inFile.WriteValueLine("Caption", Caption, inTabs + 1)
		inFile.WriteValueLine("DispTag", DispTag, inTabs + 1)
		inFile.WriteValueLine("Category", Category.ToString, inTabs + 1)
		' Boolean flags are written only when True, which relies on the reader keeping False for
		' missing lines on a freshly created option.
		If HasText Then
			inFile.WriteValueLine("HasText", "True", inTabs + 1)
		End If
		If HasFill Then
			inFile.WriteValueLine("HasFill", "True", inTabs + 1)
		End If
		If HasLine Then
			inFile.WriteValueLine("HasLine", "True", inTabs + 1)
		End If
		If Edited Then
			inFile.WriteValueLine("Edited", "True", inTabs + 1)
		End If
		' Arrow settings are written only together with HasArrows, so an option without arrows
		' reloads with default arrow heads.
		If HasArrows Then
			inFile.WriteValueLine("HasArrows", "True", inTabs + 1)
			Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
			Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
		End If
		DrawProps.WriteToXML(inFile, inTabs + 1) 'in all cases, keep these settings defined
		PrintProps.WriteToXML(inFile, inTabs + 1)
		TextDraw.WriteToXML(inFile, inTabs + 1)
		TextPrint.WriteToXML(inFile, inTabs + 1)
		inFile.WriteNodeEnd("ViewOption", inTabs)
	End Sub
End Structure
'*****************************************************************************************************
Public Structure sViews2D
	''' <summary>
	''' Slot 0 is never filled by Add; views live at indices 1 through the upper bound.
	''' </summary>
	Public Items() As sView2D
	Public Params As sParameterInTextSet

	''' <summary>
	''' Returns the upper bound, which equals the number of stored views because slot 0 is unused;
	''' on a Nothing array it first allocates that single empty slot and returns 0.
	''' </summary>
	Public Function Count() As Integer
		If Items Is Nothing Then
			ReDim Items(0)
		End If
		Return Items.GetUpperBound(0)
	End Function

	''' <summary>
	''' The first Add makes a two-slot array and stores the view at index 1; later adds grow by one
	''' and append, so three adds give upper bound 3 and Count 3. This also holds if Count has
	''' already allocated slot 0.
	''' </summary>
	Public Sub Add(inView As sView2D)
		If Items Is Nothing Then
			ReDim Items(1)
			Items(1) = inView
		Else
			Dim num As Integer = Items.GetUpperBound(0) + 1
			ReDim Preserve Items(num)
			Items(num) = inView
		End If
	End Sub
End Structure
'*****************************************************************************************************
Public Structure Vector2 'with floats now...could use double but more memory...still budget
	''' <summary>
	''' Coordinates are Single, so the Double constructor arguments are narrowed and lose precision
	''' beyond about seven significant digits.
	''' </summary>
	Public X As Single
	Public Y As Single

	Public Sub New(inX As Double, inY As Double)
		X = inX
		Y = inY
	End Sub

	''' <summary>
	''' Euclidean length, for example (3, 4) gives 5.
	''' </summary>
	Public Function Length() As Double
		Return System.Math.Sqrt(System.Math.Pow(X, 2) + System.Math.Pow(Y, 2))
	End Function

	''' <summary>
	''' Squared length avoids the square root, which is enough when lengths are only compared.
	''' </summary>
	Public Shared Function LengthSq(ByVal inV As Vector2) As Double
		Return inV.X * inV.X + inV.Y * inV.Y
	End Function

	''' <summary>
	''' A dot product of zero means the vectors are perpendicular, for example (1, 0) and (0, 2).
	''' </summary>
	Public Shared Function Dot(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Double
		Return inV1.X * inV2.X + inV1.Y * inV2.Y
	End Function

	Public Shared Function Subtract(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Vector2
		Dim outV As New Vector2
		outV.X = inV1.X - inV2.X
		outV.Y = inV1.Y - inV2.Y

		Return outV
	End Function

	Public Shared Function Add(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Vector2
		Dim outV As New Vector2
		outV.X = inV1.X + inV2.X
		outV.Y = inV1.Y + inV2.Y

		Return outV
	End Function

	''' <summary>
	''' Multiplies both components by the factor, giving a new vector; a negative factor reverses
	''' direction.
	''' </summary>
	Public Shared Function Scale(ByVal inV As Vector2, ByVal inFact As Double) As Vector2
		Dim outV As New Vector2
		outV.X = inV.X * inFact
		outV.Y = inV.Y * inFact

		Return outV
	End Function

	''' <summary>
	''' Scales the vector in place to length 1; a zero-length vector is left unchanged rather than
	''' divided by zero.
	''' </summary>
	Public Sub Normalize()
		Dim len As Double = Length()
		If len > 0 Then
			X = X / len
			Y = Y / len
		End If
	End Sub
End Structure
'****************************************************************************************************
Public Structure Vector2Double
	'Created to handle special cases like CAD import where floats are not precise enough
	Public X As Double
	Public Y As Double

	''' <summary>
	''' Same operations as Vector2, but the fields are Double, so constructor arguments are stored
	''' without narrowing.
	''' </summary>
	Public Sub New(inX As Double, inY As Double)
		X = inX
		Y = inY
	End Sub

	Public Function Length() As Double
		Return System.Math.Sqrt(System.Math.Pow(X, 2) + System.Math.Pow(Y, 2))
	End Function

	Public Shared Function LengthSq(ByVal inV As Vector2Double) As Double
		Return inV.X * inV.X + inV.Y * inV.Y
	End Function

	Public Shared Function Dot(ByVal inV1 As Vector2Double, ByVal inV2 As Vector2Double) As Double
		Return inV1.X * inV2.X + inV1.Y * inV2.Y
	End Function

	Public Shared Function Subtract(ByVal inV1 As Vector2Double, ByVal inV2 As Vector2Double) As Vector2Double
		Dim outV As New Vector2Double
		outV.X = inV1.X - inV2.X
		outV.Y = inV1.Y - inV2.Y

		Return outV
	End Function

	Public Shared Function Add(ByVal inV1 As Vector2Double, ByVal inV2 As Vector2Double) As Vector2Double
		Dim outV As New Vector2Double
		outV.X = inV1.X + inV2.X
		outV.Y = inV1.Y + inV2.Y

		Return outV
	End Function

	Public Shared Function Scale(ByVal inV As Vector2Double, ByVal inFact As Double) As Vector2Double
		Dim outV As New Vector2Double
		outV.X = inV.X * inFact
		outV.Y = inV.Y * inFact

		Return outV
	End Function

	''' <summary>
	''' Unit-length result in place, for example (3, 4) becomes (0.6, 0.8); a zero vector stays
	''' zero.
	''' </summary>
	Public Sub Normalize()
		Dim len As Double = Length()
		If len > 0 Then
			X = X / len
			Y = Y / len
		End If
	End Sub
End Structure
'*****************************************************************************************************
End Namespace
