' Wraps a measured line in a cDimLine2D, so the line draws as a dimension whose caption shows its
' own length. The inherited line (myLin) holds the geometry that users edit through the sizing
' handles. myDL holds the dimension's look: text settings, display tag, arrow heads and the point
' Pt3. Before each draw, Draw2D copies the line's current endpoints and properties into myDL, so
' the two stay in step after the line moves. SelectAtPoint reads Pt3 back to hit-test the drawn
' dimension, and the nested attribute classes tie UI metadata to this type.
Option Compare Text
Option Explicit On
Option Infer On
Option Strict On

Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

Namespace Gr2D
<System.ComponentModel.TypeConverter(GetType(cGrEntDimLine.PropertyNameSorter))> _
   <cClassID("db2e2e6a-aed9-4a0c-9e49-2b7016dfca33")> _
Public Class cGrEntDimLine
   Inherits cGrEntLine

#Region "Class Attributes"
   ''' <summary>
   ''' Dimension drawn for this entity. Draw2D overwrites its endpoints, caption, draw and text
   ''' properties on every call, while its arrows, display tag and Pt3 are left as set.
   ''' </summary>
   Private myDL As cDimLine2D
   ''' <summary>
   ''' Unit kind passed to xApp.FormatValue when the measured length becomes caption text.
   ''' </summary>
   Private myDimType As eDataTypes = eDataTypes.Length
   Private Const CategoryParameters As String = "Parameters\4"
#End Region

#Region "Constructors"
   ''' <summary>
   ''' default constructor 
   ''' </summary>
   Public Sub New()
      Initialize()
   End Sub

   ''' <summary>
   ''' Creates a New line  
   ''' </summary>
   ''' <param name="inPt1">1st point for line</param>
   ''' <param name="inPt2">2nd point for line</param>
   Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inText As String)
      MyBase.New(inPt1, inPt2)
      ' Pt3 of (0, 0) is the dimension's offset point, which SelectAtPoint later reads back.
      myDL = New cDimLine2D(inText, inPt1, inPt2, New sPoint2D(0, 0))
      Initialize()
   End Sub
   Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inText As String)
      MyBase.New(inPt1, inPt2)
      ' The three-point form builds its own cLine2D from the two points and installs it as myLin,
      ' so the dimension starts from that line's endpoints.
      Dim myLin As New cLine2D(inPt1, inPt2)
      myDL = New cDimLine2D(inText, myLin.Pt1, myLin.Pt2, inPt3)
      Me.myLin = myLin
      Initialize()
   End Sub
   Public Sub New(ByVal inDL As cDimLine2D)
      MyBase.New(inDL.Pt1, inDL.Pt2)
      myDL = inDL
      Initialize()
   End Sub

   ''' <summary>
   ''' Sets the identity strings used by every constructor. XMLTag is the element name that
   ''' WriteToXML opens and closes, and IDName gets a fresh ID from xApp.
   ''' </summary>
   Private Sub Initialize()
      ClassCode = "DimLine"
      ClassName = "GrEntDimLine"
      IDName = ZENLELIX.LorvoLix.Common.xApp.GenerateUniqueObjectID(Me)
      XMLTag = "DimensionLine"
   End Sub

#End Region

#Region "Cloning Functions"
   Public Overrides Function Clone() As cModelBase
      ' Cloning starts from an empty instance and has xApp.CloneObject copy this object's state
      ' into it.
      Dim outVal As cBaseObject = New cGrEntDimLine
      Dim myObject As cBaseObject = Me
      xApp.CloneObject(myObject, outVal)
      Return outVal
   End Function

#End Region

#Region "Properties"
   Public Overrides Property TextProperties() As sTextProperties
      Get
         Return (myDL.TextProps)
      End Get
      Set(ByVal inProp As sTextProperties)
         ' Stores the value both in the base field and in myDL, then clears myDL's DispTag.
         myTextProps = inProp
         myDL.TextProps = inProp
         myDL.DispTag = ""
      End Set
   End Property
   Public Overrides Property DisplayTag() As String
      Get
         Return (myDL.DisplayTag)
      End Get
      Set(ByVal inTag As String)
         myDL.DisplayTag = inTag
      End Set
   End Property

#End Region

#Region "Drawing Functions"
   Private Sub GenerateMesh()
   End Sub

   Public Overrides Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI)
      Dim myL As cLine2D
      ' The caption value is the line's length times the scale factor. For example, a length of
      ' 2.5 with myScaleFact 100 gives 250, formatted as myDimType.
      Dim myVal As Double = myLin.Length * myScaleFact
      Dim mytext As String = xApp.FormatValue(myVal, myDimType)
      With myDL
         ' Copying the current endpoints on every draw keeps the dimension on the line after the
         ' line or its handles have been moved.
         .Pt1 = myLin.Pt1
         .Pt2 = myLin.Pt2
         .Caption = mytext
         .DrawProps = MyBase.DrawProperties
         .TextProps = TextProperties
         .Alive = True
         .Draw2D(inPaper, inViewer)
      End With

      ' Handle 0 follows Pt1 and handle 1 follows Pt2. When the entity is not selected, the
      ' handles are hidden instead of drawn.
      If Me.Selected = True Then
         myL = myLin
         SizingHandles.Item(0).SetPosition(myL.Pt1.X, myL.Pt1.Y)
         SizingHandles.Item(1).SetPosition(myL.Pt2.X, myL.Pt2.Y)
         SizingHandles.SetVisible(True)
         SizingHandles.Draw2D(inPaper, inViewer)
      Else
         SizingHandles.SetVisible(False)
      End If
   End Sub

   ''' <summary>
   ''' Besides the measured line and its handles, the dimension line drawn beside it picks: it lies
   ''' at Pt3's offset, parallel to the measured line, as cDimLine2D draws it.
   ''' </summary>
   Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
      If MyBase.SelectAtPoint(inX, inY) Then Return True
      ' AlignFromLineToOrigin is applied to Pt3 relative to myLin. The negated Y of the result is
      ' the offset distance of the parallel line tested next.
      Dim aOff As sPoint2D = myDL.Pt3
      aOff.AlignFromLineToOrigin(myLin)
      If Not myLin.GetOffsetLine(-aOff.Y).SelectAtPoint(inX, inY) Then Return False
      ' A hit on the dimension marks the entity selected before the hit is reported.
      Selected = True
      Return True
   End Function

   Public Function GetDimLine2D() As cDimLine2D
      Return (myDL)
   End Function
   ''' <summary>
   ''' Replaces the held dimension. The next Draw2D still overwrites its endpoints, caption and draw
   ''' and text properties.
   ''' </summary>
   Public Sub SetDimLine2D(ByVal inVal As cDimLine2D)
      myDL = inVal
   End Sub
#End Region

#Region "Xml Functions"
   ''' <summary>
   ''' Writes the element named by XMLTag with the line's current endpoints. ScaleFactor, LevelID
   ''' and ZOrder are left out when they hold 1, an empty string and 0.
   ''' </summary>
   Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
      With inFile
         .WriteNodeStart(XMLTag, inTabs)
         .WriteValueLine("Caption", Caption, inTabs + 1)
         .WriteAttributeLine("Pt1", inTabs + 1, "X", myLin.Pt1.X.ToString, _
                            "Y", myLin.Pt1.Y.ToString)
         .WriteAttributeLine("Pt2", inTabs + 1, "X", myLin.Pt2.X.ToString, _
                            "Y", myLin.Pt2.Y.ToString)
         If myScaleFact <> 1 Then .WriteValueLine("ScaleFactor", _
                           xApp.DblToStr(myScaleFact), inTabs + 1)
         If LevelID <> "" Then .WriteValueLine("LevelID", _
                                             LevelID, inTabs + 1)
         If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
         ' With no display tag, the full draw and text properties are written; with a tag, only
         ' the tag name is stored.
         If DisplayTag = "" Then
            Dim myDrawProps As sDrawProperties = MyBase.DrawProperties
            myDrawProps.WriteToXML(inFile, inTabs + 1)
            Dim myTextProps As sTextProperties = TextProperties
            myTextProps.WriteToXML(inFile, inTabs + 1)
         Else
            .WriteValueLine("DispTag", DisplayTag, inTabs + 1)
         End If

         .WriteNodeEnd(XMLTag, inTabs)

      End With
   End Sub

#End Region

#Region " Arrow Head Functions"
   ''' <summary>
   ''' The start arrow maps to myDL.Arrow1 and the end arrow to myDL.Arrow2.
   ''' </summary>
   Public Overrides Sub SetArrowEnd(ByVal inVal As sArrowHead)
      myDL.Arrow2 = inVal
   End Sub
   Public Overrides Sub SetArrowStart(ByVal inVal As sArrowHead)
      myDL.Arrow1 = inVal
   End Sub
   Public Overrides Function GetArrowEnd() As sArrowHead
      Return (myDL.Arrow2)
   End Function
   Public Overrides Function GetArrowStart() As sArrowHead
      Return (myDL.Arrow1)
   End Function

#End Region

#Region "User Interface Support"
''' <summary>
''' Named by the TypeConverter attribute on cGrEntDimLine, which makes it the converter for this
''' type's properties.
''' </summary>
Public Class PropertyNameSorter
   Inherits cPropertyNameSorterBase
End Class
''' <summary>
''' Each nested attribute class passes its argument to its base and reports cGrEntDimLine through
''' MyType, tying the metadata to this entity type.
''' </summary>
Public Class cDescriptionAttribute
   Inherits cDescriptionAttributeBase

   Public Sub New(ByVal Description As String)
      MyBase.New(Description)
   End Sub
   Protected Overrides ReadOnly Property MyType() As System.Type
      Get
         Return GetType(cGrEntDimLine)
      End Get
   End Property
End Class

Public Class cCategoryAttribute
   Inherits cCategoryAttributeBase

   Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
   End Sub

   Protected Overrides ReadOnly Property MyType() As System.Type
      Get
         Return GetType(cGrEntDimLine)
      End Get
   End Property
End Class
Public Class cDisplayNameAttribute
   Inherits cDisplayNameAttributeBase
   Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
   End Sub
   Protected Overrides ReadOnly Property MyType() As System.Type
      Get
         Return GetType(cGrEntDimLine)
      End Get
   End Property
End Class

Public Class cUserTableAttribute
   Inherits cUserTableAttributeBase

   Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, _
            Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
   End Sub
   Protected Overrides ReadOnly Property MyType() As System.Type
      Get
         Return GetType(cGrEntDimLine)
      End Get
   End Property
End Class

#End Region

End Class
End Namespace
