' Draws a chain of dimensions along one line, splitting the line at stored fractions of its length
' and labelling each part with its own measured length. The constructors shift the inherited line
' through the given third point and fill myFracts, either evenly or from distances. Draw2D then
' reads myFracts pair by pair and builds a fresh cDimLine2D for each part on every draw.
' WriteToXML stores the shifted line, the third point and the fractions.
Option Compare Text
Option Explicit On
Option Strict On
Option Infer On

Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
<System.ComponentModel.TypeConverter(GetType(cGrEntDimLineMultiple.PropertyNameSorter))> _
   <cClassID("7755be2d-5417-435f-9910-fbe14c384027")> _
Public Class cGrEntDimLineMultiple
   Inherits cGrEntLine

#Region "Class Attributes"
   ''' <summary>
   ''' Third point given at construction. The line is shifted through it, and it is kept so
   ''' WriteToXML can record it.
   ''' </summary>
   Private myPt3 As sPoint2D
   ''' <summary>
   ''' Number of parts drawn. Draw2D reads myFracts from index 1 to myNParts + 1, so myFracts needs
   ''' at least myNParts + 2 slots.
   ''' </summary>
   Private myNParts As Integer = 1
   ''' <summary>
   ''' Cut points as fractions of the line's length, read from index 1 upward; each pair of
   ''' neighbouring entries bounds one part.
   ''' </summary>
   Private myFracts() As Double
   Private Const CategoryParameters As String = "Parameters\4"
#End Region

#Region "Constructors"
   Public Sub New()
      Initialize()
   End Sub
   Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, _
                  ByVal inPt3 As sPoint2D, ByVal inNParts As Integer)
      MyBase.New(inPt1, inPt2)
      myPt3 = inPt3
      ' From here on myLin is the shifted line through inPt3, so drawing, the handles and the
      ' saved Pt1 and Pt2 all use the shifted positions.
      myLin = myLin.GetOffsetLine(inPt3)
      myNParts = inNParts
      ' Asks xApp for inNParts + 1 regularly spaced values from 0 to 1 to use as the cut points.
      myFracts = xApp.GenerateRegularInterval(0, 1, inNParts + 1)
      Initialize()
   End Sub
   Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, _
                        ByVal inPt3 As sPoint2D, ByVal inDists() As Double, _
                        ByVal inIsRelative As Boolean)

      MyBase.New(inPt1, inPt2)
      myPt3 = inPt3
      myLin = myLin.GetOffsetLine(inPt3)
      ' inDists is read from index 1 to its upper bound, so an upper bound of 4 gives 3 parts.
      myNParts = inDists.GetUpperBound(0) - 1
      If inIsRelative = False Then
         ' Absolute distances are divided by the length between the original points. For example,
         ' a length of 10 with distances 0, 2, 5, 10 at indexes 1 to 4 gives fractions 0, 0.2,
         ' 0.5, 1 and parts of 2, 3 and 5; index 0 stays 0.
         ReDim myFracts(myNParts + 1)
         Dim myLen As Double = inPt1.DistanceFromPoint(inPt2)
         For i As Integer = 1 To myNParts + 1
            myFracts(i) = inDists(i) / myLen
         Next
      Else
         ' Relative fractions are used as given. The array is shared with the caller, so later
         ' changes to it alter what is drawn.
         myFracts = inDists
      End If
      Initialize()
   End Sub

   Private Sub Initialize()
      ClassCode = "DimLine"
      ClassName = "GrEntDimLineMultiple"
      XMLTag = "DimLineMultiple"
      IDName = xApp.GenerateUniqueObjectID(Me)
   End Sub

#End Region

#Region "Drawing Functions"
   Private Sub GenerateMesh()
   End Sub

   Public Overrides Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI)
      Dim myL As cLine2D
      ' Part lengths come from the current line length, so the parts rescale when the line is
      ' resized while the fractions stay fixed.
      Dim myLen As Double = myLin.Length()
      For i As Integer = 1 To myNParts
         ' For example, with fractions 0, 0.5, 1 at indexes 1 to 3 and a line length of 8, parts 1
         ' and 2 each measure 4.
         Dim myVal As Double = (myFracts(i + 1) - myFracts(i)) * myLen
         Dim mytext As String = xApp.FormatValue(myVal, eDataTypes.Length)
         Dim myPt1 As sPoint2D = myLin.GetPointAtXFraction(myFracts(i))
         Dim myPt2 As sPoint2D = myLin.GetPointAtXFraction(myFracts(i + 1))
         ' A new cDimLine2D is built for each part on every draw, with the part's end point also
         ' passed as its third point. No per-part object is kept between draws.
         Dim myDL As New cDimLine2D(mytext, myPt1, myPt2, myPt2)
         myDL.Draw2D(inPaper, inViewer)
      Next
      ' The handles sit on the ends of the shifted line, not on the original points.
      If Selected = True Then
         myL = myLin
         SizingHandles.Item(0).SetPosition(myL.Pt1.X, myL.Pt1.Y)
         SizingHandles.Item(1).SetPosition(myL.Pt2.X, myL.Pt2.Y)
         SizingHandles.SetVisible(True)
         SizingHandles.Draw2D(inPaper, inViewer)
      Else
         SizingHandles.SetVisible(False)
      End If
   End Sub

#End Region
#Region "Xml Functions"
   Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
      ' The fractions are saved as one comma-separated list.
      Dim myDists As String = xApp.ConvertArrayToList(myFracts, ",")
      With inFile
         .WriteNodeStart(XMLTag, inTabs)
         .WriteValueLine("Caption", Caption, inTabs + 1)
         .WriteAttributeLine("Pt1", inTabs + 1, "X", myLin.Pt1.X.ToString, _
                            "Y", myLin.Pt1.Y.ToString)
         .WriteAttributeLine("Pt2", inTabs + 1, "X", myLin.Pt2.X.ToString, _
                            "Y", myLin.Pt2.Y.ToString)

         ' Pt3 is the original third point, while Pt1 and Pt2 above are already shifted.
         .WriteAttributeLine("Pt3", inTabs + 1, "X", myPt3.X.ToString, _
                           "Y", myPt3.Y.ToString)
         .WriteValueLine("DistFracts", myDists, inTabs + 1)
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
#Region "User Interface Support"
Public Class PropertyNameSorter
   Inherits cPropertyNameSorterBase
End Class
''' <summary>
''' Each nested attribute class passes its argument to its base and reports cGrEntDimLineMultiple
''' through MyType, so the metadata resolves against this entity type.
''' </summary>
Public Class cDescriptionAttribute
   Inherits cDescriptionAttributeBase

   Public Sub New(ByVal Description As String)
      MyBase.New(Description)
   End Sub
   Protected Overrides ReadOnly Property MyType() As System.Type
      Get
         Return GetType(cGrEntDimLineMultiple)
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
         Return GetType(cGrEntDimLineMultiple)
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
         Return GetType(cGrEntDimLineMultiple)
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
         Return GetType(cGrEntDimLineMultiple)
      End Get
   End Property
End Class

#End Region

End Class
End Namespace
