Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
'''   Describes Details Of Arrowheads 
''' </summary>
''' <remarks>
''' Are shown in terms of an XY Line:
'''     Y
'''     |__ X
''' </remarks>
Public Structure sArrowHead
  Public HeadType As eArrowHeadTypes
  Public Filled As Boolean 'True if the arrowhead is filled with a solid color
  ''' <summary>
  ''' A structure made without a constructor has ScaleX, ScaleY and Alive at 0/False.
  ''' </summary>
  Public ScaleX As Double   'Amount to scale the arrow in the X direction (so the arrow tail width is 2.0!) by default Arrowhead is scaled to a width of .5 and length 1 
  Public ScaleY As Double   'Amount to scale the arrow in the Y direction
  Public ShowLeader As Boolean    'True if a lead is displayed to the arrowhead. (this could move into sAnnotation to make sArrowHead a simple declaration of a type of arrowhead.
  Public Alive As Boolean  'Set to true by user if object has been initialized and is live
  Public Params As sParameterInTextSet        'Allow an arrowhead to be parametric as well

  Public Sub New(ByVal inType As eArrowHeadTypes)
    HeadType = inType
    Filled = True
    ScaleX = 1
    ScaleY = 1
    ShowLeader = True
    Alive = True
  End Sub

  Public Sub New(ByVal inType As eArrowHeadTypes, ByVal inSx As Double, ByVal inSy As Double)
    HeadType = inType
    Filled = True
    ScaleX = inSx
    ScaleY = inSy
    ShowLeader = True
    Alive = True
  End Sub

  ''' <summary>
  ''' inVars is 1-based. HeadType is tried first as a number, then as an enum name, then falls back
  ''' to Triangle. The other slots convert implicitly, so text that is not a Boolean or a number
  ''' throws.
  ''' </summary>
  Public Sub New(ByVal inVars() As String)
    Dim nMax As Double = inVars.GetUpperBound(0)
    If nMax > 0 Then
      Try
        HeadType = CInt(inVars(1))
      Catch Err1 As Exception
        Try
          HeadType = System.Enum.Parse(GetType(eArrowHeadTypes), (inVars(1)))
        Catch Err2 As Exception
          HeadType = eArrowHeadTypes.Triangle
        End Try
      End Try
    End If
    If nMax > 1 Then
      Filled = inVars(2)
    End If
    If nMax > 2 Then
      ScaleX = inVars(3)
    End If
    If nMax > 3 Then
      ScaleY = inVars(4)
    End If
    If nMax > 4 Then
      ShowLeader = inVars(5)
    End If
    Alive = True
  End Sub

  Public Sub FromAttrPairList(ByVal inList() As String)
    Try
      ' Any value that Enum.Parse rejects ends in Triangle through the Catch.
      Dim sVal = cXMLFile.FindStrAttrFromPairList(inList, "HeadType", "Arial")
      HeadType = System.Enum.Parse(GetType(eArrowHeadTypes), sVal)
    Catch Err As Exception
      HeadType = eArrowHeadTypes.Triangle
    End Try
    ' Unlike the constructors, a missing Filled attribute gives False.
    Filled = cXMLFile.FindBoolAttrFromPairList(inList, "Filled", False)
    ScaleX = cXMLFile.FindDblAttrFromPairList(inList, "Sx", 1.0)
    ScaleY = cXMLFile.FindDblAttrFromPairList(inList, "Sy", 1.0)
    ShowLeader = cXMLFile.FindBoolAttrFromPairList(inList, "Leader", True)
    Alive = True
  End Sub

  ''' <summary>
  ''' The attribute names must match those read by FromAttrPairList. Alive and Params are not
  ''' written.
  ''' </summary>
  Public Function WriteToXML(inTag As String, ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    inFile.WriteAttributeLine(inTag, inTabs, _
          "HeadType", (HeadType.ToString), _
          "Filled", (Filled.ToString), _
          "Sx", (ScaleX.ToString), _
          "Sy", (ScaleY.ToString), _
          "Leader", (ShowLeader.ToString))
  End Function

End Structure


End Namespace
