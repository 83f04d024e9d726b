Option Explicit On 
Option Strict On
Option Compare Text

Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Structure for a single text item.
''' </summary>
Partial Public Structure sCellItem
  ''' <summary>
  ''' This is a value type. Assigning or passing a cell copies it, so changes made to a copy do not
  ''' reach the original.
  ''' </summary>
  Public IDName As String 'Publically visible name of the entity.
  Public Text As String 'Public Visible text string that is shown in a cell
  Public ImageFile As String
  Public Image As System.Drawing.Image
  Public TextFmt As sTextProperties
  Public BorderFmt As sDrawProperties
  Public StyleName As String
  Public ColID As Int32
  Public RowID As Int32
  Public NCols As Int32
  Public NRows As Int32
  Public Tag As String
  Public Params As sParameterInTextSet
  ''' <summary>
  ''' Sub New creates a text item with an image.
  ''' </summary>
  ''' <param name="inImage">Image to assign to the text item.</param>
  Public Sub New(ByVal inImage As System.Drawing.Image)
    Me.New(True) : Image = inImage
  End Sub
  ''' <summary>
  ''' Sub New creates a text item with a text string.
  ''' </summary>
  ''' <param name="inText">Text assign to the text item.</param>
  Public Sub New(ByVal inText As String)
    Me.New(True) : Text = inText
  End Sub
  Public Sub New(ByVal inText As String, ByVal inColID As Int32, ByVal inNCols As Int32)
    Me.New(True)
    Text = inText : ColID = inColID : NCols = inNCols
  End Sub
  ''' <summary>
  ''' Reads the text cell value that was stored in an XML array
  ''' </summary>
  ''' <param name="inFile">XML file to write to.</param>
  ''' <param name="inEndTag">Tag to look for.</param>
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
    ' These flags keep a Text or EqnText element from being overwritten by the Attributes line.
    Dim bText As Boolean = False
    Dim lEquation As Boolean = False
    Dim bAttr As Boolean = False
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Dim lAttries() As String
      Dim lErr As Exception
      Select Case inFile.TagText
        Case Is = "Text"
          Text = inFile.ValString
          bText = True
          ' Resets the spans to 1 unless an Attributes line was already read before this element.
          If Not bAttr Then ColID = 1 : RowID = 1 : NCols = 1 : NRows = 1
        Case Is = "EqnText"
          EquationScript = inFile.ValString
          lEquation = True
          If Not bAttr Then ColID = 1 : RowID = 1 : NCols = 1 : NRows = 1
        Case Is = "IDName"
          IDName = inFile.ValString
        Case Is = "ImageFile"
          ImageFile = inFile.ValString
        Case Is = "Attributes"
          bAttr = True
          Try
            ' Any parse error is swallowed. Fields set before the failure keep their new values,
            ' and the rest keep their old ones.
            lAttries = inFile.AttributesPairString(",")
            If Not bText Then Text = cXMLFile.FindStrAttrFromPairList(lAttries, "Text", "")
            If Not lEquation Then EquationScript = cXMLFile.FindStrAttrFromPairList(lAttries, "EqnText", "")
            ' A missing attribute defaults to 1, meaning a single cell in the first row and
            ' column.
            ColID = cXMLFile.FindIntAttrFromPairList(lAttries, "ColID", 1)
            RowID = cXMLFile.FindIntAttrFromPairList(lAttries, "RowID", 1)
            NCols = cXMLFile.FindIntAttrFromPairList(lAttries, "NCols", 1)
            NRows = cXMLFile.FindIntAttrFromPairList(lAttries, "NRows", 1)
          Catch lErr
          End Try
        Case Is = "Format"
          TextFmt.FromAttrPairList(inFile.AttributesPairString(","))
        ' Stops on either end tag. Reading to EOF without one keeps whatever was read.
        Case Is = "/CellText", inEndTag
          Exit While
      End Select
    End While
  End Sub
  ''' <summary>
  ''' Property for the Equation script to create an equation.
  ''' </summary>
  ''' <value>Script to write to im an equation.</value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property EquationScript() As String
    Get
      Return mEquationScript
    End Get
    Set(ByVal value As String)
      ' Every assignment, including the reading defaults, builds a new cEquationBox so that
      ' Equation matches the script.
      mEquationScript = value
      Dim lEQb As New cEquationBox(value)
      mEquation = lEQb
    End Set
  End Property
  ''' <summary>
  ''' Returns the equationbox that is define with the script
  ''' </summary>
  Public ReadOnly Property Equation() As cEquationBox
    Get
      ' Only the EquationScript setter assigns this.
      Return mEquation
    End Get
  End Property
  Private mEquationScript As String 'String with script to write a equationbox.
  Private mEquation As cEquationBox
End Structure
End Namespace
