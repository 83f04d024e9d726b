' Lets the user view and edit one set of draw constraint values in a two-column grid. Setting
' DrawData or loading the form fills the grid. Ending a cell edit reads every row back into the
' data and redisplays it, so rejected text reverts; it then sets the response to OK and raises
' DataChanged with the values kept. The myCalledInternal flag marks the spans where the code
' itself writes the grid, so the edit handler skips them.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

Namespace UI

<cClassID("0e503905-f893-4f2e-9bfb-84006eafbda9")> _
Partial Public Class frmGRDrawControls

    Private myUserResp As UserResponseTypes
    ''' <summary>
    ''' Writing this public field directly does not refresh the grid; only the DrawData property
    ''' setter does.
    ''' </summary>
    Public myDrawData As sDrawConstraintData
    Public EntityType As String
    Public EntityCaption As String
    Private myList As String
    ''' <summary>
    ''' Makes InitializeData build the grid once, however many times UpdateDisplay runs.
    ''' </summary>
    Private myIsInitialized As Boolean = False
    Private myCalledInternal As Boolean = False

    Public Sub New()
      MyBase.New()
      InitializeComponent()
    End Sub

    Public Event DataChanged(ByVal sender As Object, ByVal e As sDrawConstraintData)

    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      UpdateDisplay()
   End Sub

   Public Property DrawData() As sDrawConstraintData
      Get
         Return myDrawData
      End Get
      Set(ByVal Value As sDrawConstraintData)
         myDrawData = Value
         UpdateDisplay()
      End Set
   End Property

   Public ReadOnly Property UserResponse() As UserResponseTypes
      Get
         Return myUserResp
      End Get
   End Property

   ''' <summary>
   ''' Sets up the grid once: a read-only Item column with the names of the constraint values and
   ''' a Value column that takes them.
   ''' </summary>
   Private Function InitializeData() As FunctionResponse

      If myIsInitialized Then Return FunctionResponse.OK
      myCalledInternal = True
      flxMain.Dock = DockStyle.Fill
      flxMain.AllowUserToAddRows = False
      flxMain.AllowUserToDeleteRows = False
      flxMain.RowHeadersVisible = False
      flxMain.Columns.Clear()
      flxMain.Columns.Add("Item", "Item")
      flxMain.Columns.Add("Value", "Value")
      flxMain.Columns(0).ReadOnly = True
      flxMain.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      ' UpdateDisplay fills rows by position, so this order must match its value array.
      ' UpdateObject matches rows by name, so a new value needs an entry in all three places.
      For Each aName As String In New String() {"DrawType", "Angle", "Length", "Dx", "Dy", "X1", "Y1", "X2", "Y2", "IsActive", "AutoOff"}
         flxMain.Rows.Add(aName, "")
      Next
      myIsInitialized = True
      myCalledInternal = False
      Return FunctionResponse.OK

   End Function

   ''' <summary>
   ''' Shows the values of DrawData in the grid.
   ''' </summary>
   Function UpdateDisplay() As FunctionResponse

      ' Building the grid here lets DrawData be set before the form has loaded.
      InitializeData()
      myCalledInternal = True
      With myDrawData
         Dim aValues() As Object = {.DrawType.ToString, .Angle, .Length, .Dx, .Dy, .X1, .Y1, .X2, .Y2, .IsActive, .AutoOff}
         For i As Integer = 0 To aValues.GetUpperBound(0)
            ' Booleans are written as True or False and the type as its enum name, text that
            ' UpdateObject parses back.
            flxMain.Rows(i).Cells(1).Value = aValues(i).ToString
         Next
      End With
      myCalledInternal = False
      Return FunctionResponse.OK

   End Function

   ''' <summary>
   ''' Reads the grid back into DrawData. A value that does not parse keeps the old one.
   ''' </summary>
   Function UpdateObject() As FunctionResponse

      Dim aResp As FunctionResponse = FunctionResponse.OK
      Dim aName As String
      Dim aText As String
      Dim aD As Double
      Dim aB As Boolean
      Dim aType As GrDrawContraintTypes

      ' Every row is parsed, not only the edited one, and a failure on one row does not stop the
      ' others. Typing abc as Length leaves Length unchanged and makes the result NotOK. The
      ' following UpdateDisplay then puts the old value back in the cell.
      For i As Integer = 0 To flxMain.Rows.Count - 1
         aName = CStr(flxMain.Rows(i).Cells(0).Value)
         aText = CStr(flxMain.Rows(i).Cells(1).Value)
         Select Case aName
            Case "DrawType"
               ' Case is ignored, so a type name typed in lower case is still taken.
               If [Enum].TryParse(aText, True, aType) Then myDrawData.DrawType = aType Else aResp = FunctionResponse.NotOK
            Case "IsActive"
               If Boolean.TryParse(aText, aB) Then myDrawData.IsActive = aB Else aResp = FunctionResponse.NotOK
            Case "AutoOff"
               If Boolean.TryParse(aText, aB) Then myDrawData.AutoOff = aB Else aResp = FunctionResponse.NotOK
            Case Else
               ' Numbers parse with the current culture's decimal separator, the same one ToString
               ' used when filling the grid.
               If Double.TryParse(aText, aD) Then
                  Select Case aName
                     Case "Angle" : myDrawData.Angle = aD
                     Case "Length" : myDrawData.Length = aD
                     Case "Dx" : myDrawData.Dx = aD
                     Case "Dy" : myDrawData.Dy = aD
                     Case "X1" : myDrawData.X1 = aD
                     Case "Y1" : myDrawData.Y1 = aD
                     Case "X2" : myDrawData.X2 = aD
                     Case "Y2" : myDrawData.Y2 = aD
                  End Select
               Else
                  aResp = FunctionResponse.NotOK
               End If
         End Select
      Next
      Return aResp

   End Function

   Private Sub flxMain_BeforeEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles flxMain.CellBeginEdit
      ' Only the values can be edited, not the names.
      If e.ColumnIndex = 0 Then e.Cancel = True
   End Sub

   Private Sub flxMain_AfterEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxMain.CellEndEdit
      If myCalledInternal Then Exit Sub
      ' The edited values go to DrawData, the grid shows what was taken, and the viewer is told.
      UpdateObject()
      UpdateDisplay()
      myUserResp = UserResponseTypes.OK
      ' Raised after any ended edit, whether or not every row parsed, and it carries the values as
      ' kept.
      RaiseEvent DataChanged(Me, myDrawData)
   End Sub

End Class
End Namespace
