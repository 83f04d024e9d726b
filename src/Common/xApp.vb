Option Compare Text

Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports ZENLELIX.ZENLELIXCommon

Namespace Common

''' ------------------------------------------------------------------------
''' <summary>
''' global viable is accessible thru "App."
''' </summary>
<cClassID("4fdeaf19-7fbc-451b-a4d8-cd77638a8113")>
Public Class xApp

    Public Enum LocalLanguages
        English
        French
        Arabic
    End Enum

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Describes the current state of the program ... 
    '''  ... IF FALSE, No interactive Program Dialogue, and add to event log all end dialogue
    '''      PROGRAM dialogues ... not created.  E.G. end program saved message.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ForTesting As Boolean = False
    ''' <summary>
    ''' While True, both HandleException overloads show nothing. Set it to False to get a message
    ''' box with the stack trace.
    ''' </summary>
    Public Shared ForRelease As Boolean = True

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' List the language to be used in Menu, and Error Messages
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared LocalLanguage As LocalLanguages = LocalLanguages.English

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' List of Active level messages for which a User Alert has been ask for. At any time 
    ''' user has the option to clear these messages:
    '''   - ElementErrLevel, SoftError
    '''   - HardError
    '''   - WarningModel
    '''   - WarningInformation 
    '''   - NoteModel
    '''   - NoteInformation
    ''' </summary>
    Public Shared ActivityLog As New cActivityLog()

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' user maximum line thickness relative to font size.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared MaxLineThickness As Double = 12.0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' maximum font size in points.  Windows cannot deal with font size greater than 200.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared MaxFontSize As Double = 200

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' minimum font size in points.  Windows cannot deal with font size less than 0.1.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared MinFontSize As Double = 0.1

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' .Net Graphic path flatness.  Curve is approximated by small straight line segments.
    ''' Length of line segment will be less than or equal to this value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared GrPathFlatNess As Single = 0.15

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current scale factor relative to 96 dpi for X direction of the monitor 
    ''' (or any other device on which graphic is displayed)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared CurrDpiScaleX As Double = 1.0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current scale factor relative to 96 dpi for Y direction of the monitor 
    ''' (or any other device on which graphic is displayed)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared CurrDpiScaleY As Double = 1.0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current DPI for X
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared myCurrentDpiX As Double = 100.0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current DPI for Y
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared myCurrentDpiY As Double = 100.0


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' variable to save a ToolSize 
    ''' </summary>
    Public Shared CurrentToolSize As String = ""


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Set up the default printer page properties when the program starts
    ''' </summary>
    Public Shared DefaultPageProperties As New sPrinterPaperProperties

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' constant for conversion of degree to radian
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared PI180 As Double = 57.29577951308232

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' global variable pointing at cApp object
    ''' </summary>
    Private Shared m_App As cApp

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Declare API for cursor change
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Unicode Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileW" (ByVal filename As String) As IntPtr


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' current priniting drawing output scale factor for one inch.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mTempCurrentPaperCordForOneInch As Double = 1.0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' current priniting drawing output text height in inches for size 10 letters.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mTempCurrentTextSizeInInch As Double = 0.12

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' current priniting drawing output arrow size in inches.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mTempCurrentArrowSizeInInch As Double = 0.06

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' current priniting drawing output line thickness in inches.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mTempCurrentLineThicknessInInch As Double = 0.00984251968503937

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Flag to see if App class has been initialized.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mInitialized As Boolean = False

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize the global application objects and units.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub InitializeApplication(ByVal inDatabaseUnits As cUnits)

        'set up a new model.
        If ZENLELIXCommon.xApplication.ObjectModels Is Nothing Then
            'necessary methods for proper control of program have to be available.
            ZENLELIXCommon.xApplication.ProgramControl = New cProgramControlTools()
            ' This block runs only on the first call, while ObjectModels is Nothing. Later calls
            ' keep the existing model and only rebuild the shared objects that follow the block.
            ZENLELIXCommon.xApplication.InitializeApplication()

            'create a new object model first 
            Dim aObjectModel As New ZENLELIXCommon.cObjectModel(False)
            ZENLELIXCommon.xApplication.CurrentObjectModelIndex = ZENLELIXCommon.xApplication.ObjectModels.Add(aObjectModel)
            aObjectModel.Initialize()
            aObjectModel.Alive = True
            aObjectModel.CurrentDisplayUnitSet.InitializeDisplayUnitSet()

            ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Initialize()
            ' SetNewObjectModel receives the result of Clone. DatabaseUnits, assigned further
            ' down, holds the caller's own reference.
            Dim newUnits As cUnits = CType(inDatabaseUnits.Clone, cUnits)

            ZENLELIXCommon.xApplication.ProgramControl.SetNewObjectModel(newUnits)
            PresentUnits = New cUnits(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits)
        End If

        ' Everything from here runs on every call. Each call replaces the unit sets, print
        ' documents, view options, evaluator and App object.
        WorkUnits = New cWorkUnitsZENLELIX
        PresentUnits = New cUnits(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits)
        DesignCodeUnits = New cUnits(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits)
        DatabaseUnits = inDatabaseUnits
        ' Factors are computed once the unit sets are assigned.
        ' HandleUnitsCombo_SelectedIndexChanged repeats this call after every unit change.
        WorkUnits.CalculateUnitsFactors()

        Quotes = """"

        SizingHandleRegen = True
        SizingHandleSize = 8.0

        ' Until this runs, CurrDpiScaleX and CurrDpiScaleY stay at 1.0, so font sizes computed
        ' earlier ignore the screen DPI.
        InitializeDPIScales()

        PrintDocRpt = New Printing.PrintDocument
        PrintDocView = New Printing.PrintDocument

        myViewOptions = New ZENLELIX.LorvoLix.Gr2D.cViewOptions(0)
        ItemsVisible = New cItemVisibility(0.0)

        ExpEvaluator = New CExpression()

        ' App is assigned near the end. Helpers that read App.Tol or App.Current... throw
        ' NullReferenceException if called before this point, including IsEqual without a
        ' tolerance.
        App = New cApp()
        ' The paper sizes per inch take the starting values held in the mTemp... fields.
        ReSetPaperSizesPerInch()

        ' Set only after every step above has succeeded. An exception leaves IsInitialized False.
        mInitialized = True

    End Sub


    Private Shared Sub InitializeDPIScales()
        'get screen DPI
        Dim v As Integer
        ' GetDC(0) takes the screen device context. ReleaseDC at the end returns it, so any early
        ' exit added between these lines must release it too.
        v = Gr2D.mGraphicsMain.GetDC(0)
        myCurrentDpiX = Gr2D.mGraphicsMain.GetDeviceCaps(v, Gr2D.mGraphicsMain.LOGPIXELSX)
        myCurrentDpiY = Gr2D.mGraphicsMain.GetDeviceCaps(v, Gr2D.mGraphicsMain.LOGPIXELSY)
        ' The two indices return pixels per logical inch across and down. 96 dpi is the 1.0
        ' baseline, so a 144 dpi screen gives a scale of 1.5.
        CurrDpiScaleX = Gr2D.mGraphicsMain.GetDeviceCaps(v, Gr2D.mGraphicsMain.LOGPIXELSX) / 96.0
        CurrDpiScaleY = Gr2D.mGraphicsMain.GetDeviceCaps(v, Gr2D.mGraphicsMain.LOGPIXELSY) / 96.0
        Gr2D.mGraphicsMain.ReleaseDC(0, v)

    End Sub

#Region "Declare Global Variables for Application"

    Public Shared ExpEvaluator As ZENLELIX.LorvoLix.Common.CExpression

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Global variable containing the current app object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property App() As cApp
        Get
            Return m_App
        End Get
        Set(ByVal value As cApp)
            m_App = value
        End Set
    End Property

    Public Shared WorkUnits As cWorkUnitsZENLELIX


    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Flag to see if App class has been initialized.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property IsInitialized() As Boolean
        Get
            Return mInitialized
        End Get
        Set(ByVal value As Boolean)
            ' Setting False only changes what IsInitialized reports; nothing is undone.
            mInitialized = value
        End Set
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Reports the current scale factor to covert from database units of length into
    ''' display units of length.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CurrentDrawUnits() As eLengthUnitType
        Return WorkUnits.DiplayLengthUnit
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' create a length scale factor from DB to Display unit set
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DBLengthUnit() As eLengthUnitType
        Get
            Return WorkUnits.DBLengthUnit
        End Get
    End Property

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' create a force scale factor from DB to Display unit set
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DBForceUnit() As eForceUnitType
        Get
            Return WorkUnits.DBForceUnit
        End Get
    End Property


#Region "Program Mode, Program"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' State if Program to be used as a standalone drawing tool.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Standalone As Boolean = False

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Currently visible components of plan view.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mItemsVisible As cItemVisibility
    Public Shared Property ItemsVisible() As cItemVisibility
        Get
            Return mItemsVisible
        End Get
        Set(ByVal value As cItemVisibility)
            mItemsVisible = value
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Variable hold Color, Thickness, and Line Type for drawing
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared myViewOptions As Gr2D.cViewOptions
    Public Shared Property ViewOptions() As Gr2D.cViewOptions
        Get
            Return myViewOptions
        End Get
        Set(ByVal value As Gr2D.cViewOptions)
            myViewOptions = value
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public variable to hold detailing unit choice.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared PrefUnits As sDetPrefUnits

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Record all System Error Messages
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ErrorMessages As sErrMsgGroups

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Set to true to show data tag in Apply box's
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ApplyDisplayTags As Boolean

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Public Memeber ... Do we need to have a new validator for each data box ???
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared myDataValidator As cDataValidator

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' size for red sizing handle.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared SizingHandleSize As Double

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' state if the sizing handles used by move and size should be
    ''' regenerated.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared SizingHandleRegen As Boolean

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' pointer to an active print event document.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared PrintDocRpt As Printing.PrintDocument
    Public Shared PrintDocView As Printing.PrintDocument

#End Region

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' cb.Translate("", "''").
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Quotes As String

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Global variables for Units
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ObjectModel As cObjectModel

    'Model Units
    Public Shared PresentUnits As cUnits
    Public Shared DesignCodeUnits As cUnits
    Public Shared DatabaseUnits As cUnits

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Status Bar Panel Coordinates ... does this keep on getting called ??? ... probably not
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared StatusCordsPanel As ToolStripStatusLabel

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Status Bar
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared StatusBar As StatusStrip
    Public Shared StatusCordPanelActive As Boolean = True

#End Region

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' sees if two doubles are within some delta amount.
    ''' </summary>
    ''' <param name="inVal1"></param>
    ''' <param name="inVal2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsEqual(ByVal inVal1 As Double, ByVal inVal2 As Double, ByVal inTol As Double) As Boolean

        ' The test is inclusive: a difference exactly equal to inTol counts as equal. A negative
        ' inTol makes every comparison False.
        If Math.Abs(inVal1 - inVal2) <= inTol Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' sees if two doubles are within two point merge.
    ''' </summary>
    ''' <param name="inVal1"></param>
    ''' <param name="inVal2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsEqual(ByVal inVal1 As Double, ByVal inVal2 As Double) As Boolean
        ' Reads App.Tol, so InitializeApplication must have run first.
        If Math.Abs(inVal1 - inVal2) <= App.Tol.PointMerge Then
            Return True
        Else
            Return False
        End If
    End Function
#Region "Math or Geometric Functions"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' @ two more comparisions.
    ''' </summary>
    ''' <param name="inVal1"></param>
    ''' <param name="inVal2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsLess(ByVal inVal1 As Double, ByVal inVal2 As Double) As Boolean

        ' Equal values count as less and no tolerance is applied, so IsLess(1.0, 1.0) is True.
        If inVal2 - inVal1 >= 0.0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' is the input double larger than the second by an amount topoint merge.
    ''' </summary>
    ''' <param name="inVal1"></param>
    ''' <param name="inVal2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsGreater(ByVal inVal1 As Double, ByVal inVal2 As Double) As Boolean

        ' Equal values count as greater and no tolerance is applied, so IsGreater(1.0, 1.0) is
        ' True.
        If inVal1 - inVal2 >= 0.0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' see if number is even.
    ''' </summary>
    ''' <param name="inNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsEven(ByVal inNumber As Integer) As Boolean
        ' IEEERemainder rounds the quotient to the nearest even integer. Odd numbers therefore
        ' give 1 or -1 (3 gives -1, -3 gives 1) and even numbers give 0, negatives included.
        Dim remainder As Double

        'get remainder when dividing by 2
        remainder = Math.IEEERemainder(CDbl(inNumber), 2)

        'if remainder is zero, then argument is even
        If remainder = 0.0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared Function DegToRad(ByVal inAng As Double) As Double
        Return inAng / PI180
    End Function

    Public Shared Function RadToDeg(ByVal inAng As Double) As Double
        Return inAng * PI180
    End Function

    ''' <summary>
    ''' Get Direction Cosines For a given angle.
    ''' </summary>
    ''' <param name="inAng"></param>
    ''' <param name="outCX"></param>
    ''' <param name="outCY"></param>
    ''' <remarks></remarks>
    Public Shared Sub DirectionCosinesForAngle(ByRef inAng As Double, ByRef outCX As Double, ByRef outCY As Double)

        ' The four axis angles get exact values, because Math.Cos and Math.Sin of the converted
        ' radians give tiny non-zero results; Math.Cos(π/2) is about 6.1E-17. The match is exact,
        ' so -90 or 90.0000001 take the general branch. inAng is in degrees and is never changed,
        ' although it is passed ByRef.
        Select Case inAng
            Case 0.0, 360.0
                outCX = 1
                outCY = 0
            Case 90.0
                outCX = 0
                outCY = 1
            Case 180.0
                outCX = -1
                outCY = 0
            Case 270.0
                outCX = 0
                outCY = -1
            Case Else
                outCX = Math.Cos(DegToRad(inAng))
                outCY = Math.Sin(DegToRad(inAng))
        End Select


    End Sub

    ''' <summary>
    ''' append one array to other.  No attempt is made to remove duplicate terms.
    ''' </summary>
    ''' <param name="inAr1"></param>
    ''' <param name="inAr2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddArrays(ByVal inAr1() As Double, ByVal inAr2() As Double) As Double()

        ' Arrays are 1-based. Element 0 is ignored on input and left at 0.0 on output. Example:
        ' upper bounds 3 and 2 give an upper bound of 5, with inAr2(1) stored at position 4.
        Dim ar1U As Integer = inAr1.GetUpperBound(0)
        Dim ar2U As Integer = inAr2.GetUpperBound(0)
        Dim outAr(ar1U + ar2U) As Double
        Dim I As Integer

        For I = 1 To ar1U
            outAr(I) = inAr1(I)
        Next

        For I = 1 To ar2U
            outAr(ar1U + I) = inAr2(I)
        Next

        Return outAr

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' remove duplicate params from array by checking if neighbors are equal
    ''' </summary>
    ''' <param name="inAr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveDuplicatesFromArray(ByVal inAr() As Double, Optional ByVal IsSorted As Boolean = True) As Double()

        Dim arU As Integer = inAr.GetUpperBound(0)
        Dim ND As Integer
        Dim outAr() As Double = CType(inAr.Clone, Double())

        ' Input is 1-based. Only the sorted path with at least two items builds the reduced array;
        ' otherwise a copy of the input is returned.
        If arU > 1 Then
            If IsSorted Then
                'Array is sorted.
                'Check neighbors.  If they are equal remove one
                outAr(1) = inAr(1)
                ND = 1
                For I As Integer = 2 To arU
                    ' Each value is compared with the last value kept, not the previous input.
                    ' With PointMerge 0.001, the values 0, 0.0008, 0.0016 keep 0 and 0.0016.
                    If Not IsEqual(outAr(ND), inAr(I), App.Tol.PointMerge) Then
                        ND += 1
                        outAr(ND) = inAr(I)
                    End If
                Next

                ' Shrinks to the count of distinct values, with element 0 still in place.
                ReDim Preserve outAr(ND)
            End If
        End If

        Return outAr

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Read the string line to extact integer array
    ''' </summary>
    ''' <param name="given1"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseListToArray(ByRef given1 As String) As Integer()

        Dim given As String      'trailing space added
        Dim ich As Integer            'the character
        Dim SubString As String
        Dim StrNum As String
        Dim NumText As String
        Dim length As Integer
        Dim start As Integer
        Dim ending As Integer
        Dim lenNum As Integer
        Dim prev As Integer
        Dim found As Integer
        Dim iEnd As Integer
        Dim iUB As Integer     'upper bound array
        Dim N As Integer
        Dim I As Integer
        Dim iArray() As Integer

        'This should never happen, but sometimes when ParseListToArray is being called by
        'different function (named ParseTestNumbers), the emerging error seems to be handled
        'by the main application wich has to be corrected eventually.
        ReDim iArray(start)

        ' The appended space ends the last number. The range scan below stops at a space or a
        ' comma, so this space also ends a trailing range.
        given = RTrim(given1) & " "
        iUB = 0

        If given <> "" Then
            length = Len(given)

            ' First pass. Only digits, space, comma and slash are accepted. Any other character, a
            ' minus sign included, returns the one-element array before anything is parsed.
            For start = 1 To length
                SubString = Mid$(given, start, 1)
                ich = Asc(SubString)
                Select Case ich
                    Case 32, 44, 47   'Space , /
                        '...ignore blank.  It fills the gaps
                    Case 48 To 57    'number
                        '...ignore
                    Case Else
                        ' Rejected input comes back with only element 0, the same shape an empty
                        ' list gives.
                        iUB = -1
                        Return iArray
                End Select
            Next

            '...rescan for the number
            found += 1
            I = 1
            ' Second pass. Values are stored from index 1 up and element 0 stays 0. Example: "1
            ' 3/6" gives 1, 3, 4, 5, 6 in positions 1 to 5.
            Do While found <= length
                SubString = Mid$(given, found, 1)
                ich = Asc(SubString)
                Select Case ich
                    Case 32, 44     'Space or ,
                        found += 1     '...ignore blankspace
                    Case 48 To 57   'Num ... find the end of the number
                        iEnd = found
                        Do
                            iEnd = iEnd + 1
                            StrNum = Mid$(given, iEnd, 1)
                        Loop While (StrNum <> " " And StrNum <> "/" And StrNum <> "," And iEnd <= length)

                        lenNum = iEnd - found
                        NumText = Mid$(given, found, lenNum)
                        ' CInt of a digit run. A value above Integer.MaxValue throws
                        ' OverflowException.
                        N = CInt(NumText)

                        If UBound(iArray) < I Then
                            ReDim Preserve iArray(I)
                        End If

                        iArray(I) = N
                        I += 1
                        found = iEnd
                    Case 45, 47     '- or / ... range of numbers
                        iEnd = found
                        Do
                            iEnd = iEnd + 1
                            StrNum = Mid$(given, iEnd, 1)
                        Loop While (StrNum <> " " And StrNum <> ",")

                        lenNum = iEnd - (found + 1)
                        NumText = Mid$(given, found + 1, lenNum)
                        ' A slash range starts from the value stored just before it. "/3" at the
                        ' start reads element 0, which is 0, and gives 1, 2, 3. If the end is not
                        ' above the previous value, nothing is added.
                        prev = iArray(I - 1)
                        ending = CInt(NumText)

                        For start = prev + 1 To ending
                            If UBound(iArray) < I Then
                                ReDim Preserve iArray(I)
                            End If

                            iArray(I) = start
                            I += 1
                        Next

                        found = iEnd
                    Case Else
                        iUB = -1
                        Return iArray
                End Select
            Loop

            iUB = I - 1
        End If

        Return iArray

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert a given slope to angle between 0 - 2 pi (0 - 360 degree)
    ''' </summary>
    ''' <param name="xDiff">the change in x for two nodes</param>
    ''' <param name="yDiff">the change in y for two nodes</param>
    ''' <returns>angle in radians</returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateAngle2D(ByVal xDiff As Double, ByVal yDiff As Double) As Double

        Dim angle As Double

        'no change in X, so angle is 90 (pi/2) or 270 (3pi/2) 
        If xDiff = 0.0 Then
            If yDiff >= 0.0 Then
                angle = Math.PI / 2.0   '90 degree
            Else
                angle = 3.0 * Math.PI / 2.0 '270 degree
            End If
        End If

        'no change in Y, so angle is 0 (0) or 180 (pi)
        If yDiff = 0.0 Then
            ' This check runs after the xDiff check, so (0, 0) returns 0 rather than π/2.
            If xDiff >= 0.0 Then
                angle = 0.0
            Else
                angle = Math.PI
            End If
        End If


        If xDiff <> 0.0 And yDiff <> 0.0 Then

            ' Example: xDiff = -1, yDiff = 1. Atan gives -π/4, and the second-quadrant rule
            ' returns π - π/4 = 3π/4. Results are in radians, in the range 0 to 2π.
            angle = Math.Atan(yDiff / xDiff)
            If xDiff > 0.0 And yDiff > 0.0 Then ' 1st quadrant 
                angle = Math.Abs(angle)
            End If

            If xDiff < 0.0 And yDiff > 0.0 Then ' 2nd quadrant
                angle = Math.PI - Math.Abs(angle)
            End If

            If xDiff < 0.0 And yDiff < 0.0 Then ' 3rd quadrant
                angle = Math.PI + Math.Abs(angle)
            End If

            If xDiff > 0.0 And yDiff < 0.0 Then ' 4th quadrant
                angle = (2.0 * Math.PI) - Math.Abs(angle)
            End If

        End If

        Return angle

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' force the grid point to be done at a nice division.
    ''' </summary>
    ''' <param name="X1">the position we want to snap to be nice </param>
    ''' <param name="inDiv">the Division spacing to be nice</param>
    ''' <returns>a Nice coordinate</returns>
    ''' <remarks></remarks>
    Public Shared Function SnapToDivision(ByRef X1 As Double, ByRef inDiv As Double) As Double

        Dim fmod As Single

        fmod = CSng(FPMod(X1, inDiv))

        ' Rounds to the nearest multiple of inDiv, and an exact half rounds down. Example with
        ' inDiv = 2: 7.3 leaves 1.3, which is more than 1, so it snaps to 8; 6.9 leaves 0.9 and
        ' snaps to 6.
        If fmod > inDiv / 2 Then
            SnapToDivision = (Int(X1 / inDiv) + 1) * inDiv
        Else
            SnapToDivision = Int(X1 / inDiv) * inDiv
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' find remainder after dividing two floating point numbers
    ''' </summary>
    ''' <param name="inMain">dend of euqation</param>
    ''' <param name="inDiv">the divisor</param>
    ''' <returns>the remainder of the division</returns>
    ''' <remarks></remarks>
    Public Shared Function FPMod(ByRef inMain As Double, ByRef inDiv As Double) As Double

        ' Int floors the quotient, so the result takes the sign of inDiv, unlike VB Mod. FPMod(-7,
        ' 3) = -7 - (-3 × 3) = 2, where -7 Mod 3 is -1. A zero divisor gives NaN rather than an
        ' exception.
        FPMod = inMain - Int(inMain / inDiv) * inDiv

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' round up floating point numbers to next largest integer
    ''' </summary>
    ''' <param name="X1">the Number </param>
    ''' <param name="digit">input digit</param>
    ''' <returns>a rounded number</returns>
    ''' <remarks></remarks>
    Public Shared Function HigherRound(ByRef X1 As Double, ByRef digit As Double) As Double

        ' Rounds a positive X1 to the nearest multiple of 10^digit, with halves going up. digit =
        ' 2: 1234 gives 1200 and 1250 gives 1300. digit = -1 rounds to one decimal place.
        Dim P1 As Double : P1 = Math.Pow(10, digit)

        If X1 > 0 Then
            HigherRound = Fix(X1 / P1 + 0.5 * Math.Sign(X1)) * P1
        Else
            HigherRound = Int(X1 / P1 + 0.5 * Math.Sign(X1)) * P1
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' calculate the angel in the range form 0-2(pi)
    ''' </summary>
    ''' <param name="x">the change in x</param>
    ''' <param name="Y">the change in y</param>
    ''' <returns>an angle in radians</returns>
    ''' <remarks></remarks>
    Public Shared Function Atn3(ByVal x As Double, ByVal Y As Double) As Double

        Dim a As Double

        a = Atn2(x, Y)

        ' Moves results from -π..0 into π..2π. Example: x = -1, Y = 0 gives -π/2 + 2π = 3π/2.
        If a < 0.0 Then
            a = a + 2.0 * Math.PI
        End If

        Return a

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' calculate the angel in the range form-(pi) to (pi)
    ''' </summary>
    ''' <param name="x">the change in x</param>
    ''' <param name="Y">the change in y</param>
    ''' <returns>an angle in radians</returns>
    ''' <remarks></remarks>
    Public Shared Function Atn2(ByVal x As Double, ByVal Y As Double) As Double

        ' Gives the same result as Math.Atan2(x, Y). The angle is measured from the +Y axis
        ' towards +X, in the range -π to π. Examples: x = 1, Y = 0 gives π/2; x = 0, Y = -1 gives
        ' π; (0, 0) gives 0.
        Dim a As Double

        ' 2 special cases
        If Y = 0.0 Then
            If x > 0.0 Then
                a = Math.PI / 2.0
            ElseIf x < 0.0 Then
                a = -Math.PI / 2.0
            Else
                a = 0.0
            End If
        Else 'y<> 0
            If x = 0.0 Then
                If Y > 0 Then
                    a = 0.0
                Else
                    a = Math.PI
                End If
            Else 'regular cases
                a = Math.Atan(x / Y)
                ' Atan(x / Y) only covers -π/2 to π/2. For a negative Y, half a turn is added or
                ' removed according to the sign of x: x = -1, Y = -1 gives π/4 - π = -3π/4.
                If x > 0.0 And a < 0.0 Then
                    a += Math.PI
                ElseIf x < 0.0 And a > 0.0 Then
                    a -= Math.PI
                End If
            End If
        End If

        Return a

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' linear interpolation based on two known points
    ''' </summary>
    ''' <param name="x1">the coordinate of the first point</param>
    ''' <param name="x2">the coordinate of the second point</param>
    ''' <param name="y1">the value of the first point</param>
    ''' <param name="y2">the value of the second point</param>
    ''' <param name="X">the location in x where we want to have the value </param>
    ''' <returns>Interpolated Value</returns>
    ''' <remarks></remarks>
    Public Shared Function Interpolate(ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef X As Double) As Double

        ' Extrapolates outside x1..x2. Example: x1 = 0, x2 = 10, y1 = 5, y2 = 25, X = 4 gives 5 +
        ' 20 × 0.4 = 13. When x1 = x2 the division gives Infinity or NaN.
        Interpolate = y1 + (y2 - y1) * (X - x1) / (x2 - x1)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' interpolate with limits.  Return y1 for all X values x1 and below.  Return y2
    ''' for all x2 values x2 or grater.  X must range between x1 and x2 or an error occures.
    ''' </summary>
    ''' <param name="x1"></param>
    ''' <param name="x2"></param>
    ''' <param name="y1"></param>
    ''' <param name="y2"></param>
    ''' <param name="X"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InterpolateWithLimit(ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef X As Double) As Double

        'check for limits.
        If X <= x1 Then
            ' Expects x1 < x2. When x1 = x2 every X takes one of the outer branches, so the
            ' division never runs.
            Return y1
        ElseIf X < x2 Then
            Return y1 + (y2 - y1) * (X - x1) / (x2 - x1)
        Else
            Return y2
        End If


    End Function

    Public Shared Function ConvertArrayToList(ByVal inAr() As Double, ByVal inSep As String) As String

        If inAr IsNot Nothing Then

            ' Writes elements 1 to the upper bound, the layout GetDblArrayFromList produces.
            ' Element 0 is written only when it is the only element. Example: (0, 1.5, 2, 3) with
            ' "," gives "1.5,2,3", each value rounded by DblToStr.
            Dim lIndex As Integer = inAr.GetUpperBound(0)

            Dim outStr As String = ""

            For I As Integer = 1 To lIndex - 1
                outStr &= DblToStr(inAr(I)) & inSep
            Next

            outStr &= DblToStr(inAr(lIndex))

            Return outStr

        End If

        Return ""

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Read a string into an array of doubles.  Where each double is separated by inSep
    ''' </summary>
    ''' <param name="inList"></param>
    ''' <param name="inSep"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDblArrayFromList(ByVal inList As String, ByVal inSep As String) As Double()

        Dim new2DArray() As Double
        ' An empty list returns a single element, 0.
        ReDim new2DArray(0)

        If inList <> "" Then

            ' Every character of inSep acts as a separator. Values go from index 1 up, so "1.5,2"
            ' gives (0, 1.5, 2). CDbl follows the current culture and throws on an empty or
            ' non-numeric part, so "1,,2" fails.
            Dim parts() As String = inList.Split(inSep.ToCharArray())
            Dim U1 As Integer = parts.GetUpperBound(0)
            ReDim new2DArray(U1 + 1)

            For I As Integer = 0 To U1
                new2DArray(I + 1) = CDbl(parts(I))
            Next

        End If

        Return new2DArray

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' generate an interval array between inV1 and inV2 by dividing it to inNDIV
    ''' </summary>
    ''' <param name="inT1"></param>
    ''' <param name="inT2"></param>
    ''' <param name="inNdiv"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateRegularInterval(ByVal inT1 As Double, ByVal inT2 As Double, ByVal inNdiv As Integer) As Double()

        Dim D(inNdiv + 1) As Double

        ' inNdiv must be positive. The result has inNdiv + 1 points at positions 1 to inNdiv + 1:
        ' (0, 10, 4) gives 0, 2.5, 5, 7.5, 10. The last point is computed, so rounding can make it
        ' differ slightly from inT2.
        Dim h As Double = (inT2 - inT1) / inNdiv

        For I As Integer = 1 To inNdiv + 1
            D(I) = inT1 + (I - 1) * h
        Next

        Return D

    End Function

#End Region

#Region "String Manipulation or Evaluation"

    ''' <summary>
    ''' Filled on first use by ToGreekCharacter. Keys use the default case-sensitive comparer, which
    ''' the table relies on: "&amp;alpha;" and "&amp;Alpha;" are separate keys, and a
    ''' case-insensitive comparer would make Add throw on that pair.
    ''' </summary>
    Private Shared GreekCharacters As New Dictionary(Of String, String)

    Private Shared Sub InitializeGreekCharacters()
        ' Clearing first lets the table be refilled without duplicate-key errors.
        GreekCharacters.Clear()

        GreekCharacters.Add("&div;", "/")
        GreekCharacters.Add("&equiv;", ChrW(&H2261))
        GreekCharacters.Add("&cong;", ChrW(&H2245))
        GreekCharacters.Add("&asymp;", ChrW(&H2248))
        GreekCharacters.Add("&lt;", "<")
        GreekCharacters.Add("&le;", ChrW(&H2264))
        GreekCharacters.Add("&ge;", ChrW(&H2265))
        GreekCharacters.Add("&gt;", ">")
        GreekCharacters.Add("&plusmn;", ChrW(&HB1))
        GreekCharacters.Add("&micro;", ChrW(&HB5))
        GreekCharacters.Add("&und;", "_")
        GreekCharacters.Add("&amp;", "&")
        GreekCharacters.Add("&caret;", "^")
        GreekCharacters.Add("&frasl;", ChrW(&H2044))
        GreekCharacters.Add("&alpha;", ChrW(&H3B1))
        GreekCharacters.Add("&Alpha;", ChrW(&H391))
        GreekCharacters.Add("&beta;", ChrW(&H3B2))
        GreekCharacters.Add("&Beta;", ChrW(&H392))
        GreekCharacters.Add("&gamma;", ChrW(&H3B3))
        GreekCharacters.Add("&Gamma;", ChrW(&H393))
        GreekCharacters.Add("&delta;", ChrW(&H3B4))
        GreekCharacters.Add("&Delta;", ChrW(&H394))
        GreekCharacters.Add("&epsilon;", ChrW(&H3B5))
        GreekCharacters.Add("&Epsilon;", ChrW(&H395))
        GreekCharacters.Add("&zeta;", ChrW(&H3B6))
        GreekCharacters.Add("&Zeta;", ChrW(&H396))

        GreekCharacters.Add("&eta;", ChrW(&H3B7))
        GreekCharacters.Add("&Eta;", ChrW(&H397))
        GreekCharacters.Add("&theta;", ChrW(&H3B8))
        GreekCharacters.Add("&Theta;", ChrW(&H398))
        GreekCharacters.Add("&iota;", ChrW(&H3B9))
        GreekCharacters.Add("&Iota;", ChrW(&H399))
        GreekCharacters.Add("&kappa;", ChrW(&H3BA))
        GreekCharacters.Add("&Kappa;", ChrW(&H39A))
        GreekCharacters.Add("&lambda;", ChrW(&H3BB))
        GreekCharacters.Add("&Lambda;", ChrW(&H39B))
        GreekCharacters.Add("&mu;", ChrW(&H3BC))
        GreekCharacters.Add("&Mu;", ChrW(&H39C))
        GreekCharacters.Add("&nu;", ChrW(&H3BD))
        GreekCharacters.Add("&Nu;", ChrW(&H39D))

        GreekCharacters.Add("&xi;", ChrW(&H3BE))
        GreekCharacters.Add("&Xi;", ChrW(&H39E))
        GreekCharacters.Add("&omicron;", ChrW(&H3BF))
        GreekCharacters.Add("&Omicron;", ChrW(&H39F))
        GreekCharacters.Add("&pi;", ChrW(&H3C0))
        GreekCharacters.Add("&Pi;", ChrW(&H3A0))
        GreekCharacters.Add("&rho;", ChrW(&H3C1))
        GreekCharacters.Add("&Rho;", ChrW(&H3A1))
        GreekCharacters.Add("&sigmaf;", ChrW(&H3C2))
        GreekCharacters.Add("&sigma;", ChrW(&H3C3))
        GreekCharacters.Add("&Sigma;", ChrW(&H3A3))
        GreekCharacters.Add("&tau;", ChrW(&H3C4))
        GreekCharacters.Add("&Tau;", ChrW(&H3A4))

        GreekCharacters.Add("&upsilon;", ChrW(&H3C5))
        GreekCharacters.Add("&Upsilon;", ChrW(&H3A5))
        GreekCharacters.Add("&varphi;", ChrW(&H3C6))
        GreekCharacters.Add("&phi;", ChrW(&H3D5))
        GreekCharacters.Add("&Phi;", ChrW(&H3A6))
        GreekCharacters.Add("&chi;", ChrW(&H3C7))
        GreekCharacters.Add("&Chi;", ChrW(&H3A7))
        GreekCharacters.Add("&psi;", ChrW(&H3C8))
        GreekCharacters.Add("&Psi;", ChrW(&H3A8))
        GreekCharacters.Add("&omega;", ChrW(&H3C9))
        GreekCharacters.Add("&Omega;", ChrW(&H3A9))

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' returns a GREEK character based on input string like "&alpha;" - get an unicode representation of a greek character
    ''' such as "α".
    ''' </summary>
    ''' <param name="dText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToGreekCharacter(ByVal dText As String) As String

        If GreekCharacters.Count = 0 Then
            InitializeGreekCharacters()
        End If

        ' An unknown name, or a known name in a different case, is returned unchanged.
        If GreekCharacters.ContainsKey(dText) Then
            Return GreekCharacters(dText)
        Else
            Return dText
        End If

    End Function

#End Region

#Region "Drawing Scale and Sizing Utilities"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' perform a drawing scale factor for center portion and double the corresponding 
    ''' arrow size and line thickness
    ''' </summary>
    ''' <param name="inFact"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetPaperSizesPerInchByScalingFactor(ByVal inFact As Double)

        ' Only one level is saved. A second Set call before ReSetPaperSizesPerInch overwrites the
        ' saved values, so the reset then brings back the values from between the two calls. The
        ' paper coordinate is saved here but not scaled.
        mTempCurrentPaperCordForOneInch = App.CurrentPaperCordForOneInch
        mTempCurrentTextSizeInInch = App.CurrentTextSizeInInch
        mTempCurrentArrowSizeInInch = App.CurrentArrowSizeInInch
        mTempCurrentLineThicknessInInch = App.CurrentLineThicknessInInch

        App.CurrentTextSizeInInch *= inFact
        App.CurrentArrowSizeInInch *= inFact
        App.CurrentLineThicknessInInch *= inFact

    End Sub


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' reset the temp drawing output size parameters for center portion back to default
    ''' values
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub SetPaperSizesPerInch(ByVal inCordPerInch As Double, ByVal inTextSizePerInch As Double,
                                                    ByVal inArrowSizePerInch As Double, ByVal inLineThPerInch As Double)

        ' This saves the same single level as the scaling overload and must be paired with
        ' ReSetPaperSizesPerInch.
        mTempCurrentPaperCordForOneInch = App.CurrentPaperCordForOneInch
        mTempCurrentTextSizeInInch = App.CurrentTextSizeInInch
        mTempCurrentArrowSizeInInch = App.CurrentArrowSizeInInch
        mTempCurrentLineThicknessInInch = App.CurrentLineThicknessInInch

        App.CurrentPaperCordForOneInch = inCordPerInch
        App.CurrentTextSizeInInch = inTextSizePerInch
        App.CurrentArrowSizeInInch = inArrowSizePerInch
        App.CurrentLineThicknessInInch = inLineThPerInch

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' re-set the temp drawing output size parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ReSetPaperSizesPerInch()

        ' Restores whatever the last Set call saved. Calling it twice restores the same values
        ' again.
        App.CurrentPaperCordForOneInch = mTempCurrentPaperCordForOneInch
        App.CurrentTextSizeInInch = mTempCurrentTextSizeInInch
        App.CurrentArrowSizeInInch = mTempCurrentArrowSizeInInch
        App.CurrentLineThicknessInInch = mTempCurrentLineThicknessInInch

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' calculate default shrink distance from the three point snap.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetShrinkOffset() As Double

        Dim tempValue As Double

        tempValue = App.CurrentTextSizeInInch / 3.0
        If tempValue < 1.0 Then tempValue = 1.0
        If tempValue > 2.0 Then tempValue = 2.0

        tempValue = LengthFactorUnitToDB("Inch") * 2.0

        Return tempValue

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Get current DPI for X
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCurrentDPIX() As Integer

        Return CInt(myCurrentDpiX)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Get current DPI for Y
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCurrentDPIY() As Integer

        Return CInt(myCurrentDpiY)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the given text size into a font size base on printer ratio.
    ''' </summary>
    ''' <param name="inTextSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTextEmSize(ByVal inTextSize As Double) As Double

        Dim outEmSize As Double

        'find to em size
        outEmSize = (App.CurrentTextSizeInInch * inTextSize / 10.0)
        ' Example: text 0.12 in, paper 1.0 per inch, DPI scale 1.0, inTextSize 10 gives 0.12 in,
        ' which is 8.64 pt. At a scale of 1.5 the result is 5.76 pt.
        outEmSize = outEmSize / App.CurrentPaperCordForOneInch
        outEmSize = outEmSize * 72.0    'convert to pts from inches
        outEmSize /= CurrDpiScaleX
        Dim maxValue As Double = inTextSize * App.MaximumTextSizeFactor
        If outEmSize > maxValue Then outEmSize = maxValue

        ' The clamp comes last, so the result always lies between MinFontSize and MaxFontSize,
        ' even after the factor cap.
        outEmSize = Math.Max(MinFontSize, outEmSize)
        outEmSize = Math.Min(MaxFontSize, outEmSize)

        Return outEmSize

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the basic arrow size
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBasicArrowSize() As Double

        Dim arrowSize As Double
        Dim maxSize As Double

        'arrow size first

        arrowSize = App.CurrentArrowSizeInInch
        ' Size in hundredths of an inch of paper. Example: 0.06 in at 1.0 paper unit per inch
        ' gives 6.
        arrowSize = 100.0 * arrowSize / App.CurrentPaperCordForOneInch

        ' The arrow is capped relative to size-10 text, at GetTextEmSize(10) ×
        ' MaximumArrowSizeFactor.
        maxSize = GetTextEmSize(10.0) * App.MaximumArrowSizeFactor
        If arrowSize > maxSize Then arrowSize = maxSize

        Return arrowSize

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the basic line thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBasicLineThickness() As Double

        Dim lineThick As Double
        Dim maxSize As Double

        'line thickness
        lineThick = App.CurrentLineThicknessInInch
        ' Same scaling as the arrow. The default 0.00984251968503937 in at 1.0 gives about 0.98,
        ' capped by MaximumLineThicknessFactor.
        lineThick = 100.0 * lineThick / App.CurrentPaperCordForOneInch

        maxSize = GetTextEmSize(10.0) * App.MaximumLineThicknessFactor
        If lineThick > maxSize Then lineThick = maxSize

        Return lineThick

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the text offset from paper size
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBasicTextOffset() As Double

        Dim tempValue As Double

        'text offset
        tempValue = App.CurrentTextOffset
        ' Same per-inch scaling as arrows and lines, with no cap applied.
        tempValue = 100.0 * tempValue / App.CurrentPaperCordForOneInch

        Return tempValue

    End Function

#End Region

#Region "File, Text, Window and Drawing or Device Utilities"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the current color, size and thickness of a line
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDrawPropertiesFromViewOpts(ByVal inDispTag As String,
                                                Optional ByVal inDevice As OutputDevices = OutputDevices.GDIPlus) As Gr2D.sDrawProperties

        ' ViewOptions is read without a Nothing check, so it must already be set;
        ' InitializeApplication sets it. Items are 1-based, the first matching DispTag wins, and
        ' the comparison ignores case under Option Compare Text.
        If ViewOptions.Count() > 0 Then
            For I As Integer = 1 To ViewOptions.Count()
                If ViewOptions.Item(I).DispTag = inDispTag Then
                    Select Case inDevice
                        Case OutputDevices.GDIPlus
                            Return ViewOptions.Item(I).DrawProps
                        Case OutputDevices.Printer
                            Return ViewOptions.Item(I).PrintProps
                    End Select
                    ' Reached only for a device other than GDIPlus or Printer. It falls through to
                    ' the default black properties below.
                    Exit For
                End If
            Next
            Return New Gr2D.sDrawProperties(Color.Black, 1.0, Color.LightBlue, True, True)
        Else
            Return New Gr2D.sDrawProperties(Color.Black, 1.0, Color.LightBlue, True, True)
        End If

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Get drawing properties from view options based on input enumeration
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <param name="inDevice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDrawPropertiesFromViewOpts(ByVal inDispTag As System.Enum,
                                                Optional ByVal inDevice As OutputDevices = OutputDevices.GDIPlus) As Gr2D.sDrawProperties
        Return GetDrawPropertiesFromViewOpts(inDispTag.ToString(), inDevice)
    End Function


    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' get current text font and color by input string ID
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTextPropertiesFromViewOpts(ByVal inDispTag As String,
                                Optional ByVal inDevice As OutputDevices = OutputDevices.GDIPlus) As Gr2D.sTextProperties

        ' This lookup returns the default black Arial 8 when ViewOptions has not been set.
        If ViewOptions Is Nothing Then
            Return New Gr2D.sTextProperties(Color.Black, "Arial", 8)
        End If

        Dim sCount As Integer = ViewOptions.Count()

        If sCount > 0 Then
            For I As Integer = 1 To sCount
                Dim SVO As Gr2D.sViewOption = ViewOptions.Item(I)
                If SVO.DispTag = inDispTag Then
                    Select Case inDevice
                        Case OutputDevices.GDIPlus
                            Return ViewOptions.Item(I).TextDraw
                        Case OutputDevices.Printer
                            Return ViewOptions.Item(I).TextPrint
                    End Select
                    Exit For
                End If
            Next
            Return New Gr2D.sTextProperties(Color.Black, "Arial", 8)
        Else
            Return New Gr2D.sTextProperties(Color.Black, "Arial", 8)
        End If

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' get current text font and color based on input enumeration
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <param name="inDevice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTextPropertiesFromViewOpts(ByVal inDispTag As System.Enum,
                                Optional ByVal inDevice As OutputDevices = OutputDevices.GDIPlus) As Gr2D.sTextProperties
        Return GetTextPropertiesFromViewOpts(inDispTag.ToString(), inDevice)
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the current arrow properties from the view options
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArrow1PropsFromViewOpts(ByVal inDispTag As String) As Gr2D.sArrowHead

        If ViewOptions.Count() > 0 Then
            For I As Integer = 1 To ViewOptions.Count()
                ' Entries without arrows are skipped even when their tag matches, and the search
                ' continues to later entries.
                If ViewOptions.Item(I).HasArrows Then
                    If ViewOptions.Item(I).DispTag = inDispTag Then
                        Return ViewOptions.Item(I).Arrow1
                    End If
                End If
            Next
            Return New Gr2D.sArrowHead(eArrowHeadTypes.Simple)
        Else
            Return New Gr2D.sArrowHead(eArrowHeadTypes.Simple)
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' GEt the drawing properties for the arrow head from view options
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArrow1PropsFromViewOpts(ByVal inDispTag As System.Enum) As Gr2D.sArrowHead
        Return GetArrow1PropsFromViewOpts(inDispTag.ToString())
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the current arrow properties from the view options
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArrow2PropsFromViewOpts(ByVal inDispTag As String) As Gr2D.sArrowHead

        If ViewOptions.Count() > 0 Then
            For I As Integer = 1 To ViewOptions.Count()
                If ViewOptions.Item(I).HasArrows Then
                    If ViewOptions.Item(I).DispTag = inDispTag Then
                        Return ViewOptions.Item(I).Arrow2
                    End If
                End If
            Next
            Return New Gr2D.sArrowHead(eArrowHeadTypes.Simple)
        Else
            Return New Gr2D.sArrowHead(eArrowHeadTypes.Simple)
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' GEt the drawing properties for the arrow head from view options
    ''' </summary>
    ''' <param name="inDispTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArrow2PropsFromViewOpts(ByVal inDispTag As System.Enum) As Gr2D.sArrowHead
        Return GetArrow2PropsFromViewOpts(inDispTag.ToString())
    End Function


#End Region

#Region "Modify or check state of objects"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the symbol type for edges
    ''' </summary>
    ''' <param name="inMembType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSectionMarkType(ByVal inMembType As Integer) As SectionMarkTypes

        Return SectionMarkTypes.Simple

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the symbol type for edges
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNorthSymbol() As NorthSymbolTypes

        Return NorthSymbolTypes.Arrow

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' symbol type for axis at start
    ''' </summary>
    ''' <param name="inModType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSectSymbStart(ByVal inModType As Integer) As SectionMarkTypes

        Return SectionMarkTypes.None

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' symbol type for axis at end
    ''' </summary>
    ''' <param name="inModType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSectSymbEnd(ByVal inModType As Integer) As SectionMarkTypes

        Return SectionMarkTypes.Simple

    End Function

#End Region

    Public Shared Sub HandleException(ByVal inMsg As String, ByVal inEx As System.Exception, ByVal inParent As Object,
                                Optional ByVal inAction As ExceptionActions = ExceptionActions.AddToLog,
                                Optional ByVal inLevel As ExceptionLevels = ExceptionLevels.None,
                                Optional ByVal inUserAction As String = Nothing)

        ' Shows the message only when ForRelease is False. Otherwise nothing is reported here.
        If Not ForRelease Then
            MsgBox(inMsg & vbCrLf & inEx.Message & vbCrLf & inEx.StackTrace, MsgBoxStyle.Information)
        End If
    End Sub


    Public Shared Sub HandleException(ByVal inEx As System.Exception, ByVal inMsgID As String, ByVal inMsg As String, ByVal inAction As ExceptionActions)

        ' Only the two Show actions can produce a box, and then only when ForRelease is False.
        If (inAction = ExceptionActions.ShowMessage) Or (inAction = ExceptionActions.ShowMessageAndLog) Then
            If Not ForRelease Then
                MsgBox(inMsg & vbCrLf & inEx.Message & vbCrLf & inEx.StackTrace, MsgBoxStyle.Information)
            End If
        End If

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Show a message box component
    ''' </summary>
    ''' <param name="inMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ShowMsgBox(ByVal inMsg As String) As UserResponseTypes
        ' DefaultDesktopOnly shows the box on the active desktop, not owned by any form.
        MessageBox.Show(inMsg, "Error Message", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Show a message box component
    ''' </summary>
    ''' <param name="inMsg1"></param>
    ''' <param name="inMsg2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ShowMsgBox(ByVal inMsg1 As String, ByVal inMsg2 As String) As UserResponseTypes
        MessageBox.Show(inMsg1, "Error Message", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Show a message box component
    ''' </summary>
    ''' <param name="inMsg1"></param>
    ''' <param name="inIcon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ShowMsgBox(ByVal inMsg1 As String, ByVal inIcon As MessageBoxIcon) As UserResponseTypes
        MessageBox.Show(inMsg1, "Error Message", MessageBoxButtons.OK, inIcon, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the factor to convert the given units to database units
    ''' </summary>
    ''' <param name="unitname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LengthFactorUnitToDB(ByVal unitname As String) As Double

        Dim gUnit As cUnits.eLength

        ' Option Compare Text makes these Case matches case-insensitive, so "Inch", "in" and
        ' "INCH" all match here. An unrecognised name leaves gUnit at the enum's default value.
        Select Case UCase(Trim(unitname))

            Case "INCH", "IN"
                gUnit = cUnits.eLength.in
            Case "FEET", "FT"
                gUnit = cUnits.eLength.ft
            Case "METER", "M"
                gUnit = cUnits.eLength.m
            Case "CENTIMETER", "CM"
                gUnit = cUnits.eLength.cm
            Case "MILLIMETER", "MM"
                gUnit = cUnits.eLength.mm
            Case "MICRON"
                gUnit = cUnits.eLength.micron

            Case Else
                Select Case unitname
                    Case "Inch", "in"
                        gUnit = cUnits.eLength.in
                    Case "Feet", "ft"
                        gUnit = cUnits.eLength.ft
                    Case "Meter", "m"
                        gUnit = cUnits.eLength.m
                    Case "Centimeter", "cm"
                        gUnit = cUnits.eLength.cm
                    Case "Millimeter", "mm"
                        gUnit = cUnits.eLength.mm
                    Case "Micron"
                        gUnit = cUnits.eLength.micron
                End Select
        End Select


        Return cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(gUnit)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the factor to convert the given units to database units
    ''' </summary>
    ''' <param name="inL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LengthFactorUnitToDB(ByVal inL As cUnits.eLength) As Double

        Return cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(inL)

    End Function

    Public Shared Function LengthFactorUnitToDBApprox(ByVal unitname As String) As Double

        Dim gUnit As cUnits.eLength

        Select Case UCase(Trim(unitname))
            Case "INCH", "IN"
                ' Inches use rounded factors: 25 for mm, 2.5 for cm and 1/40 for m, where the
                ' exact values are 25.4, 2.54 and 0.0254. A DB unit not listed returns 1.0. These
                ' values must stay in step with the enum overload below and with
                ' FromUSToDBApproxLFactor.
                Select Case ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length
                    Case cUnits.eLength.cm
                        Return 2.5
                    Case cUnits.eLength.ft
                        Return 1 / 12
                    Case cUnits.eLength.in
                        Return 1
                    Case cUnits.eLength.m
                        Return 1 / 40
                    Case cUnits.eLength.mm
                        Return 25
                End Select
                Return 1.0
            Case "FEET", "FT"
                gUnit = cUnits.eLength.ft
            Case "METER", "M"
                gUnit = cUnits.eLength.m
            Case "CENTIMETER", "CM"
                gUnit = cUnits.eLength.cm
            Case "MILLIMETER", "MM"
                gUnit = cUnits.eLength.mm
            Case "MICRON"
                gUnit = cUnits.eLength.micron

            Case Else
        End Select


        Return cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(gUnit)

    End Function

    Public Shared Function LengthFactorUnitToDBApprox(ByVal inL As cUnits.eLength) As Double

        ' Same rounded inch table as the string overload. Every other unit takes the exact ratio
        ' from cUnits.Factor.Length.
        Select Case inL
            Case cUnits.eLength.in
                Select Case ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length
                    Case cUnits.eLength.cm
                        Return 2.5
                    Case cUnits.eLength.ft
                        Return 1 / 12
                    Case cUnits.eLength.in
                        Return 1
                    Case cUnits.eLength.m
                        Return 1 / 40
                    Case cUnits.eLength.mm
                        Return 25
                End Select
                Return 1.0

            Case Else
                Return cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(inL)
        End Select


    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the force factor from Display unit set to the Database unit. 
    ''' </summary>
    ''' <param name="inF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ForceFactorUnitToDB(ByVal inF As cUnits.eForce) As Double

        Return cUnits.Factor.Force(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Force) / cUnits.Factor.Force(inF)

    End Function


    Public Shared Function StressFactorUnitToDB() As Double

        Dim sfact As Double = 1.0

        ' A fixed table keyed on the DB length and force units. Pairs that are not listed, such as
        ' inches with newtons, return 1.0. Example: feet with kip gives 1000 × 144 = 144000.
        Select Case DBLengthUnit
            Case eLengthUnitType.in
                Dim f1in2 As Double = 1.0
                Select Case DBForceUnit
                    Case eForceUnitType.lb
                        sfact = 1.0
                    Case eForceUnitType.kip
                        sfact = 1000.0
                End Select
            Case eLengthUnitType.ft
                Dim f1in2kft As Double = 144.0
                Select Case DBForceUnit
                    Case eForceUnitType.lb
                        sfact = 1.0 * f1in2kft
                    Case eForceUnitType.kip
                        sfact = 1000.0 * f1in2kft
                End Select
            Case eLengthUnitType.mm
                Dim f1cm2 As Double = 1.0
                Select Case DBForceUnit
                    Case eForceUnitType.kg
                        sfact = 1.0 * f1cm2
                    Case eForceUnitType.N
                        sfact = 0.1 * f1cm2
                    Case eForceUnitType.kN
                        sfact = 0.001 * f1cm2
                    Case eForceUnitType.t
                        sfact = 0.0001 * f1cm2
                End Select
            Case eLengthUnitType.cm
                Dim f5cm2 As Double = 100.0
                Select Case DBForceUnit
                    Case eForceUnitType.kg
                        sfact = 1.0 * f5cm2
                    Case eForceUnitType.N
                        sfact = 0.1 * f5cm2
                    Case eForceUnitType.kN
                        sfact = 0.01 * f5cm2
                    Case eForceUnitType.t
                        sfact = 0.001 * f5cm2
                End Select
            Case eLengthUnitType.m
                Dim f6cm2 As Double = 1000000.0
                Select Case DBForceUnit
                    Case eForceUnitType.kg
                        sfact = 1.0 * f6cm2
                    Case eForceUnitType.N
                        sfact = 0.1 * f6cm2
                    Case eForceUnitType.kN
                        sfact = 0.01 * f6cm2
                    Case eForceUnitType.t
                        sfact = 0.001 * f6cm2
                End Select
        End Select

        Return sfact

    End Function
    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the force factor from Display unit set to the Database unit.
    ''' considering a few special cases.
    ''' </summary>
    ''' <param name="inF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ForceFactorUnitToDBApprox(ByVal inF As cUnits.eForce) As Double
        Return cUnits.Factor.Force(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Force) / cUnits.Factor.Force(inF)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' accomma inF/L^2 at assign a factor that will convert between Display unit set
    ''' and Database units.
    ''' </summary>
    ''' <param name="inF"></param>
    ''' <param name="inL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StressFactorUnitToDB(ByVal inF As cUnits.eForce, ByVal inL As cUnits.eLength) As Double

        Dim lengthFact As Double
        Dim forceFact As Double

        lengthFact = cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(inL)
        forceFact = cUnits.Factor.Force(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Force) / cUnits.Factor.Force(inF)

        Return forceFact / (lengthFact * lengthFact)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' accomma inF/L^2 at assign a factor that will convert between Display unit set
    ''' and Database units. Consider only specific metric units.
    ''' </summary>
    ''' <param name="inF"></param>
    ''' <param name="inL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StressFactorUnitToDBApprox(ByVal inF As cUnits.eForce, ByVal inL As cUnits.eLength) As Double

        Dim lengthFact As Double
        Dim forceFact As Double

        lengthFact = cUnits.Factor.Length(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Length) / cUnits.Factor.Length(inL)
        forceFact = cUnits.Factor.Force(ZENLELIXCommon.xApplication.ObjectModel.DatabaseUnits.Force) / cUnits.Factor.Force(inF)

        Return forceFact / (lengthFact * lengthFact)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the current label of the length unit from Preference.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LengthDisplayUnit() As cUnits.eLength

        Dim tempUnit As String = UnitLabel(eDataTypes.Length).ToUpper

        Select Case tempUnit
            Case "IN"
                Return cUnits.eLength.in
            Case "FT"
                Return cUnits.eLength.ft
            Case "MM"
                Return cUnits.eLength.mm
            Case "CM"
                Return cUnits.eLength.cm
            Case "M"
                Return cUnits.eLength.m
            Case Else
                ' A label outside these five cases returns the enum's default value.
                Exit Function
        End Select


    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert double to string with the given number of digits
    ''' </summary>
    ''' <param name="inVal">the double vaule</param>
    ''' <param name="inDigits">the number of digits</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DblToStr(ByVal inVal As Double, ByVal inDigits As Integer) As String
        ' Math.Round rounds halves to even, so DblToStr(2.5, 0) gives "2" and DblToStr(3.5, 0)
        ' gives "4". inDigits must be 0 to 15. ToString uses the current culture, so the decimal
        ' separator may be a comma.
        Return Math.Round(inVal, inDigits).ToString
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert double to string with the given number of digits
    ''' </summary>
    ''' <param name="inVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DblToStr(ByVal inVal As Double) As String
        Return Math.Round(inVal, App.Tol.DoubleDigits).ToString
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert color to text to be store in Database
    ''' </summary>
    ''' <param name="inColor">the color to convert</param>
    ''' <returns>the string "R-XXX-G-XXX-B-XXX"</returns>
    ''' <remarks></remarks>
    Public Shared Function ColorRGBToStr(ByVal inColor As System.Drawing.Color) As String
        Dim R As String
        Dim G As String
        Dim B As String

        R = Format(inColor.R, "00#")
        G = Format(inColor.G, "00#")
        B = Format(inColor.B, "00#")

        ' "00#" pads each part to three digits. R 5, G 128, B 255 gives "R005G128B255", which is
        ' 12 characters, the length StringRGBToColor checks for.
        Return "R" & R & "G" & G & "B" & B

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Get a text representation of a color
    ''' </summary>
    ''' <param name="inColor">the color to convert it to</param>
    ''' <returns>the strign "A-XXX-R-XXX-G-XXX-B-XXX"</returns>
    ''' <remarks></remarks>
    Public Shared Function ColorARGBToStr(ByVal inColor As System.Drawing.Color) As String
        Dim R As String
        Dim G As String
        Dim B As String
        Dim A As String

        A = Format(inColor.A, "00#")
        R = Format(inColor.R, "00#")
        G = Format(inColor.G, "00#")
        B = Format(inColor.B, "00#")

        ' Gives 16 characters, for example "A255R005G128B255", matching the 16-character branch of
        ' StringRGBToColor.
        Return "A" & A & "R" & R & "G" & G & "B" & B

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' invert the indicated color
    ''' </summary>
    ''' <param name="inColor">the color to invert</param>
    ''' <returns>and inverted color</returns>
    ''' <remarks></remarks>
    Public Shared Function InvertColor(ByVal inColor As System.Drawing.Color) As System.Drawing.Color

        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim A As Integer

        ' Alpha is kept and only RGB is inverted. (10, 20, 5) inverts to (245, 235, 250). All
        ' three parts exceed 230, so the result becomes (230, 230, 230). If any part is 230 or
        ' below, the inverted color is used as it is.
        R = 255 - inColor.R
        G = 255 - inColor.G
        B = 255 - inColor.B
        A = inColor.A

        'Too white color will be set to grey to avoid mismatching with
        'background white color.
        If R > 230 And G > 230 And B > 230 Then
            R = 230
            G = 230
            B = 230
        End If

        Return Color.FromArgb(A, R, G, B)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the text from database to a color class
    ''' </summary>
    ''' <param name="inVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringRGBToColor(ByVal inVal As String) As System.Drawing.Color

        ' Empty input returns black.
        Dim defaultColor As Color = Color.Black

        If inVal <> "" Then
            Dim A, R, G, B As Integer

            ' The 12-character form "R000G000B000". The digits after each letter are read at
            ' offsets 1, 5 and 9. Any component of 256 or more falls back to black.
            If Len(inVal) = 12 Then ' Color is defined based on R, G, and B values.

                R = CInt(inVal.Substring(1, 3))
                G = CInt(inVal.Substring(5, 3))
                B = CInt(inVal.Substring(9, 3))

                'VB.Net Note: Before assigning the new color, we should assure
                'the valid color values are used. Therefore, if the value of any of
                'color components is larger than 256, we use the defaultColor setting.
                If R < 256 And G < 256 And B < 256 Then
                    defaultColor = Color.FromArgb(R, G, B)
                End If
            ElseIf Len(inVal) = 16 Then
                ' The 16-character form "A000R000G000B000", with digits at offsets 1, 5, 9 and 13.
                A = CInt(inVal.Substring(1, 3))
                R = CInt(inVal.Substring(5, 3))
                G = CInt(inVal.Substring(9, 3))
                B = CInt(inVal.Substring(13, 3))

                If A < 256 And R < 256 And G < 256 And B < 256 Then
                    defaultColor = Color.FromArgb(A, R, G, B)
                End If
            Else
                ' Any other length is read as one packed ARGB integer, with alpha in the top byte.
                ' CInt throws on non-numeric text.
                defaultColor = Color.FromArgb(CInt(inVal))
            End If
        End If

        Return defaultColor

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert an integer to the proper text
    ''' </summary>
    ''' <param name="inPrefex">the prefix</param>
    ''' <param name="inID">the integer ID number</param>
    ''' <param name="inCount">the number of digits in the ID number</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatSeqNumber(ByVal inPrefex As String, ByVal inID As Integer, ByVal inCount As Integer) As String
        Dim Fmt As String

        ' The padding width follows the size of inCount. 250 selects "00#", so ID 7 with prefix
        ' "P" gives "P007". Counts of 100000 or more pad to eight digits, and an ID wider than the
        ' pattern is written in full.
        Select Case inCount
            Case Is < 10
                Fmt = "#"
            Case 10 To 99
                Fmt = "0#"
            Case 100 To 999
                Fmt = "00#"
            Case 1000 To 9999
                Fmt = "000#"
            Case 10000 To 99999
                Fmt = "0000#"
            Case Else
                Fmt = "0000000#"
        End Select

        Return inPrefex & Format(inID, Fmt)

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' construct a text array given an item's caption, a length type data value and
    ''' its corresponding unit label
    ''' </summary>
    ''' <param name="inCap">the data caption such as Length, mass etc.</param>
    ''' <param name="inVal">the double value to be reported</param>
    ''' <param name="inType">the measurment type </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TextArray(ByVal inCap As String, ByVal inVal As Double, ByVal inType As eDataTypes, Optional ByVal inAddUnitLabel As Boolean = True) As String()

        Dim tr() As String

        ' With a label the array holds three entries: caption, value formatted in display units,
        ' and unit label. Without one it holds two.
        If inAddUnitLabel Then
            ReDim tr(2)
            tr(0) = inCap
            tr(1) = FormatValue(inVal, inType)
            tr(2) = UnitLabel(inType)
        Else
            ReDim tr(1)
            tr(0) = inCap
            tr(1) = FormatValue(inVal, inType)
        End If

        Return tr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert boolean data to a "yes" or "no" string
    ''' </summary>
    ''' <param name="inCap"></param>
    ''' <param name="inVal">the value to be reported</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TextArray(ByVal inCap As String, ByVal inVal As Boolean) As String()

        Dim tr(1) As String

        tr(0) = inCap

        If inVal Then
            tr(1) = "Yes"
        Else
            tr(1) = "No"
        End If

        Return tr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert string to a text array
    ''' </summary>
    ''' <param name="inCap"></param>
    ''' <param name="inVal">the string value to be reported</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TextArray(ByVal inCap As String, ByVal inVal As String) As String()

        Dim tr(1) As String

        tr(0) = inCap
        tr(1) = inVal

        Return tr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert integer to text
    ''' </summary>
    ''' <param name="inCap">the data caption </param>
    ''' <param name="inVal">the integer to be reported</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TextArray(ByVal inCap As String, ByVal inVal As Integer) As String()

        Dim tr(1) As String

        tr(0) = inCap
        tr(1) = inVal.ToString

        Return tr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Convert enumeration to text
    ''' </summary>
    ''' <param name="inCap"></param>
    ''' <param name="inVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TextArray(ByVal inCap As String, ByVal inVal As System.Enum) As String()

        Dim tr(1) As String

        tr(0) = inCap
        tr(1) = inVal.ToString

        Return tr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert text to color
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <param name="inTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToColor(ByVal stream As IStreamRead, ByVal inTag As String) As System.Drawing.Color
        Dim VPType As Integer
        ' The stored integer is a packed ARGB value with alpha in the top byte.
        stream.Read(inTag, VPType)

        Return Color.FromArgb(VPType)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize to proper length given units
    ''' </summary>
    ''' <param name="length"></param>
    ''' <param name="lengthUnit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InitializeLength(ByVal length As Double, ByVal lengthUnit As eLengthUnitType) As Double

        Return length

    End Function

#Region "Convert Unit"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the double value in the model's display units to DB units
    ''' </summary>
    ''' <param name="inVal">the input value in current database </param>
    ''' <param name="inType">the quotiant for the conversion</param>
    ''' <returns>the double value in the model's DB units</returns>
    ''' <remarks></remarks>
    Public Shared Function FromDisplayToDB(ByRef inVal As String, ByVal inType As eDataTypes) As Double

        Dim d1 As Double
        d1 = 0.0

        ' TryParse follows the current culture. Text that is empty or cannot be parsed returns
        ' 0.0, the same as an entered zero.
        If Double.TryParse(inVal, d1) Then
            Return WorkUnits.ConvertFromDisplayToDB(d1, inType)
        Else
            Return 0.0
        End If

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the double vaule into the model's DB units
    ''' </summary>
    ''' <param name="inVal">the input value in current units set display units as Database values</param>
    ''' <param name="inType">the quotiant for the conversion</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromDisplayToDB(ByRef inVal As Double, ByVal inType As eDataTypes) As Double
        Return WorkUnits.ConvertFromDisplayToDB(inVal, inType)
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert a value in DB units to the model's display units
    ''' </summary>
    ''' <param name="inVal">the input value in Database values </param>
    ''' <param name="inType"> quotiant for the conversion </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromDBToDisplay(ByRef inVal As Double, ByVal inType As eDataTypes) As Double
        Return WorkUnits.ConvertFromDBToDisplay(inVal, inType)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert g given double value into US unit set of Database Values
    ''' </summary>
    ''' <param name="inVal">the double value in the model's Database units</param>
    ''' <param name="inType">the quotiant for the conversion</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromDBToUS(ByRef inVal As Double, ByVal inType As eDataTypes) As Double
        Return WorkUnits.ConvertFromDBToUS(inVal, inType)
    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the double value in US unit set of Database Values into the current model's
    ''' DB unit set.
    ''' </summary>
    ''' <param name="inVal">the double value in the model's US standard units of Database Values</param>
    ''' <param name="inType">the quotiant for the conversion</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromUSToDB(ByRef inVal As Double, ByVal inType As eDataTypes) As Double
        Return WorkUnits.ConvertFromUSToDB(inVal, inType)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' convert the double value in previous version database to the model's
    ''' DB unit set.  This returns only the factor! 1 ft * 25 will give you
    ''' the number of inches for 1 ft.  unless there was a transformation. 
    ''' the function only works for length!!!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromUSToDBApproxLFactor() As Double

        'default should be inches to inches - i.e. database unit are the same at US unit
        Dim sFact As Double = 1.0

        ' Uses the same rounded factors as LengthFactorUnitToDBApprox: 1 in is taken as 25 mm, 2.5
        ' cm, 0.025 m or 1/12 ft. An inch DB, or any unit not listed, keeps 1.0. Example: 10 in
        ' stored in an mm DB becomes 250, not 254.
        Select Case WorkUnits.DBLengthUnit

            Case eLengthUnitType.mm
                sFact = 25.0

            Case eLengthUnitType.m
                sFact = 0.025

            Case eLengthUnitType.ft
                sFact = (1 / 12)

            Case eLengthUnitType.cm
                'conversion factor to convert inches to centimeters.
                sFact = 2.5

        End Select

        Return sFact

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Formats the drawing scale factor so it is readable string.  Applies model display units.
    ''' </summary>
    ''' <param name="inScaleFact"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatDrawingScale(ByVal inScaleFact As Double) As String
        Return WorkUnits.FormatDrawingScale(inScaleFact)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Convert a vlaue in Databases units to a text representation in user's unit's when
    ''' disaplying a user input . inItemType conains the information
    ''' about what type of data inVal represents so the unit type can be set.
    ''' </summary>
    ''' <param name="inVal">THe value Database Units to be displayed as user's unit set.</param>
    ''' <param name="inItemType">the type of data to use in Database Units so the type of unit which be used to convert the value.</param>
    ''' <returns>Output text representation of the inVal propery formattef with a unit label in user's unit set.</returns>
    ''' <remarks></remarks>
    Public Shared Function FormatValue(ByVal inVal As Double, ByVal inItemType As eDataTypes) As String
        Return WorkUnits.ConvertUnitAndFormatNumber(inVal, inItemType)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Convert a vlaue in Databases units to a text representation in user's unit's when
    ''' disaplying a user input . inItemType conains the information
    ''' about what type of data inVal represents so the unit type can be set.
    ''' </summary>
    ''' <param name="inVal">THe value Database Units to be displayed as user's unit set.</param>
    ''' <param name="inItemType">the type of data to use in Database Units so the type of unit which be used to convert the value.</param>
    ''' <param name="inShowUnits">Set to false to turn off unit formatting.  This is handy when presenting data in a grid with its own cell.</param>
    ''' <returns>Output text representation of the inVal propery formattef with a unit label in user's unit set.</returns>
    ''' <remarks></remarks>
    Public Shared Function FormatValue(ByVal inVal As Double, ByVal inItemType As eDataTypes, ByVal inShowUnits As Boolean) As String
        Return WorkUnits.ConvertUnitAndFormatNumber(inVal, inItemType, inShowUnits)
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' returns the current unit label of unit specified.
    ''' </summary>
    ''' <param name="inItemType">what lable do we need.</param>
    ''' <returns>label as string</returns>
    ''' <remarks></remarks>
    Public Shared Function UnitLabel(ByVal inItemType As eDataTypes) As String
        Return WorkUnits.UnitLabel(inItemType)
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' returns the current unit label of unit specified.
    ''' </summary>
    ''' <param name="inItemType">what lable do we need.</param>
    ''' <param name="inShowParenthesis">set to true to format labal in parantesis</param>
    ''' <returns>label as string</returns>
    ''' <remarks></remarks>
    Public Shared Function UnitLabel(ByVal inItemType As eDataTypes, inShowParenthesis As Boolean) As String
        Return WorkUnits.UnitLabel(inItemType, inShowParenthesis)
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Helper function that handels when units in Display units (selecte part)
    ''' must be changed by user and all values and corresponding units in all
    ''' active dialog boxes must be updated.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub HandleUnitsCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim cb As ComboBox
        cb = TryCast(sender, ComboBox)

        If cb IsNot Nothing Then
            'we have a good combobox
            If cb.SelectedIndex = -1 Then
                ' -1 means no entry is selected, and the units stay as they are.
                Exit Sub
            Else
                ' SelectedIndex is 0-based, so the +1 makes the first entry 1. The factors are
                ' recalculated right after the change, in the same order InitializeApplication
                ' uses.
                WorkUnits.GetNewUnitsfromOld(PresentUnits, cb.SelectedIndex + 1)
                WorkUnits.CalculateUnitsFactors()
            End If
        End If

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Automatic ormatting based on the number size.
    ''' </summary>
    ''' <param name="inVal">Numeric value as a double type</param>
    ''' <param name="inNdigits">Number of decimals when rounding. By default a variable method is used.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AutoFormatValue(ByVal inVal As Double, Optional ByVal inNdigits As Integer = -1) As String

        Dim nDigits As Integer = 0
        Dim toString As String = ""

        'Default is zero
        If Math.Abs(inVal) <= 1.0E-14 Then
            ' Anything within 1E-14 of zero prints as "0", so rounding noise such as -3E-17 never
            ' appears as a tiny negative number.
            toString = "0"
            'Small values
        ElseIf (Math.Abs(inVal) < 100000) And (Math.Abs(inVal) > 0.001) Then
            ' Decimals by size when inNdigits is -1: 90000 up to 100000 gets 0, 10 up to 90000
            ' gets 2, below 10 gets 3, and below 0.01 gets 4. Examples: 3.14159 gives 3.142, and
            ' 0.005 gives 0.0050.
            If inNdigits > -1 Then
                nDigits = inNdigits
            Else
                If Math.Abs(inVal) < 90000 Then nDigits = 2 ' 50.00 - 149.99
                If Math.Abs(inVal) < 10 Then nDigits = 3 ' 5.000 - 25.000
                If Math.Abs(inVal) < 0.01 Then nDigits = 4
                If Math.Abs(inVal) < 0.001 Then nDigits = 5
            End If
            toString = FormatNumber(inVal, nDigits)
        Else
            ' Magnitudes of 100000 or more, or 0.001 or less, use exponent form. inNdigits = 0
            ' selects the shorter "##.0E+0" pattern.
            If inNdigits = 0 Then
                toString = Format(inVal, "##.0E+0")
            Else
                toString = Format(inVal, "Scientific")
            End If
        End If

        Return toString

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' returns a factor to convert any user stress unit into DB Units.
    '''  N mm ==> N/MM2
    '''  kN m ==> kN/m2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UCFS() As Double
        Return WorkUnits.ANP
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' returns a factor to convert any user length unit into DB Units.
    '''  N mm ==> N/MM2
    '''  kN m ==> kN/m2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UCFL() As Double
        Return WorkUnits.ANI
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' returns a factor to convert any user length unit into DB Units.
    '''  N mm ==> N/MM2
    '''  kN m ==> kN/m2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UCFF() As Double
        Return WorkUnits.ANF
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' returns a factor to convert any user moment unit into DB Units.
    '''  N mm ==> N/MM2
    '''  kN m ==> kN/m2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UCFM() As Double
        Return WorkUnits.ANM
    End Function

#End Region


#Region "Utility functions for general object"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' clone an object
    ''' </summary>
    ''' <param name="inObj">the object to be cloned</param>
    ''' <param name="outObj">the cloned object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CloneObject(ByRef inObj As cBaseObject, ByRef outObj As cBaseObject) As FunctionResponse

        ' Copies by writing inObj to a temporary XML file and reading it back into outObj, which
        ' must already exist. The file name is fixed, so each clone overwrites the last file, and
        ' two clones running at once would share it.
        Dim fileName As String = App.TempPath & "a.xml"

        Dim outFile As cXMLFile = New cXMLFile(fileName, OpenMode.Output)
        inObj.WriteToXML(outFile, 0)
        ' The file is closed before it is reopened for input, so the reader sees the complete
        ' write.
        outFile.CloseFile()

        Dim inFile As cXMLFile = New cXMLFile(fileName, OpenMode.Input)
        outObj.ReadFromXML(inFile, "/" & inObj.XMLTag)
        inFile.CloseFile()

        Return FunctionResponse.OK


    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' clone an object from iGraphicEntity2D
    ''' </summary>
    ''' <param name="inObj">the object to be cloned</param>
    ''' <param name="outObj">the cloned object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CloneObject(ByRef inObj As Gr2D.iGraphicEntity2D, ByRef outObj As Gr2D.iGraphicEntity2D) As FunctionResponse

        Dim fileName As String = App.TempPath & "a.xml"

        Dim outFile As cXMLFile = New cXMLFile(fileName, OpenMode.Output)
        inObj.WriteToXML(outFile, 0)
        outFile.CloseFile()

        Dim inFile As cXMLFile = New cXMLFile(fileName, OpenMode.Input)
        outObj.ReadFromXML(inFile, "/TheEndOFFile")
        inFile.CloseFile()

        Return FunctionResponse.OK


    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' get the name of the given object
    ''' </summary>
    ''' <param name="inObj">the object to be examined</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNetObjectType(ByVal inObj As Object) As String

        Dim outVal As String
        Dim words() As String
        outVal = inObj.GetType().ToString
        ' Keeps the text after the last dot: "ZENLELIX.LorvoLix.Common.xApp" gives "xApp". A nested
        ' type keeps its "Outer+Inner" form.
        words = outVal.Split(".".ToCharArray)

        If words.Count > 0 Then
            Return words(words.Count - 1)
        Else
            Return outVal
        End If


    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Compare two objects to see if they are equal
    ''' </summary>
    ''' <param name="inObj1">the first object being compared</param>
    ''' <param name="inObj2">the second object being compared</param>
    ''' <param name="ExactMatch">if set to true, the funciton only return true if exactly match</param>
    ''' <returns>true or false indicating the comparison result</returns>
    ''' <remarks></remarks>
    Public Shared Function CompareObjectsMatch(ByVal inObj1 As IComparable, ByVal inObj2 As IComparable,
                                               Optional ByVal ExactMatch As Boolean = False) As Boolean

        Dim val1 As ObjectCompareResults
        ' The integer from CompareTo is read as an ObjectCompareResults value. The compared types
        ' must therefore return those enum codes rather than the usual negative, zero or positive
        ' ordering.
        val1 = CType(inObj1.CompareTo(inObj2), ObjectCompareResults)

        If ExactMatch Then
            If val1 = ObjectCompareResults.ExactMatch Then Return True
        Else
            If val1 = ObjectCompareResults.PartailMatch Or val1 = ObjectCompareResults.ExactMatch Then Return True
        End If

        Return False

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' create a unique new ID name for the input object
    ''' </summary>
    ''' <param name="inObj">the Input object for which we want to generate a unique ID</param>
    ''' <returns>the unique new ID for the given object</returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateUniqueObjectID(ByVal inObj As cBaseObject) As String

        Return "Obj" & NewGUID()

    End Function

#End Region

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' create the new GUID number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function NewGUID() As String

        ' Default GUID text: 36 characters, hyphenated, no braces.
        Return (System.Guid.NewGuid.ToString)

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' this function will retunr the proper iDisplay based on its type
    ''' </summary>
    ''' <param name="inCategory"></param>
    ''' <param name="inCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetNewObjectInstance(ByVal inCategory As String, ByVal inCode As String) As cBaseObject

        Dim outObj As Gr2D.cGraphicObject
        outObj = New Gr2D.cGraphicObject

        ' Option Compare Text makes these codes case-insensitive, so "line" matches "Line". An
        ' unknown code returns the plain cGraphicObject created above.
        Select Case inCode
            Case "Line2D", "Line"
                outObj = New Gr2D.cGrEntLine
            Case "PLine", "Polyline", "Polyline2D"
                outObj = New Gr2D.cGrEntPolyLine
            Case "Polygon2D"
                outObj = New Gr2D.cGrEntPolygon
            Case "Rectangle"
                outObj = New Gr2D.cGrEntRectangle
            Case "CircleInRect"
                outObj = New Gr2D.cGrEntCircleInRect
            Case "CircleByLine"
                outObj = New Gr2D.cGrEntCircleByLine
            Case "EllipseInRect"
                outObj = New Gr2D.cGrEntEllipseInRect
            Case "EllipseCutY"
                outObj = New Gr2D.cGrEntEllipseCutY
            Case "GrEntImage"
                outObj = New Gr2D.cGrEntImage
            Case "FourPointBezier"
                outObj = New Gr2D.cGrEntCurveBezier4
            Case "GeneralCurve"
                outObj = New Gr2D.cGrEntCurveGeneral
            Case "ClosedCurve"
                outObj = New Gr2D.cGrEntCurveClosed

            Case "TextInRectangle"
                outObj = New Gr2D.cGrEntTextInRect
            Case "DimensionLine"
                outObj = New Gr2D.cGrEntDimLine
            Case "COTextPointer"
                outObj = New Gr2D.cGrEntCOTextPointer
            Case "COTwoDotCall"
                outObj = New Gr2D.cGrEntCOTwoDotCall
        End Select

        Return outObj

    End Function


#Region "Status Bar and Messages"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' update the corner status bar panel
    ''' </summary>
    ''' <param name="inCap">the caption of the status bar panel</param>
    ''' <param name="inLevel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateStatus(ByVal inCap As String, ByVal inLevel As StatusLevelTypes) As Boolean

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' update the corner status bar panel that display X,Y of the current mouse
    ''' </summary>
    ''' <param name="inX">the current X value of the mouse</param>
    ''' <param name="inY">the current Y value of the mouse</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateXYCordStatus(ByVal inX As Double, ByVal inY As Double) As Boolean
        Dim outStr As String

        If (Not StatusCordsPanel Is Nothing) And StatusCordPanelActive Then

            ' The text reads X, value, Y, value and then the unit label in brackets, with both
            ' values converted to display units by FormatValue.
            outStr = String.Format("X {0} Y {1} ({2})", FormatValue(inX, eDataTypes.Length), FormatValue(inY, eDataTypes.Length), UnitLabel(eDataTypes.Length))
            StatusCordsPanel.Text = outStr

            If Not StatusBar Is Nothing Then
                ' Refresh repaints the status bar at once, so the coordinates update during mouse
                ' moves.
                StatusBar.Refresh()
            End If
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' update the corner status bar panel that display X,Y of the current mouse
    ''' </summary>
    ''' <param name="inW">new status width</param>
    ''' <param name="inH">new status heigth</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateWHCordStatus(ByVal inW As Double, ByVal inH As Double) As Boolean

    End Function

#End Region

#Region "Cursor"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' load the cursor objects lib list
    ''' </summary>
    ''' <param name="inType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCursorFromResources(ByVal inType As Gr2D.GrCursorTypes) As Cursor

        Select Case inType
            Case Gr2D.GrCursorTypes.DImagShow
                Return Cursors.Default
            Case Gr2D.GrCursorTypes.DPickLine
                Return Cursors.Cross
            Case Gr2D.GrCursorTypes.DPickSection
                Return Cursors.Default
            Case Else
                Return Cursors.Default
        End Select

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' read the cursor from a specific file and convert it into a cursor class
    ''' </summary>
    ''' <param name="dCursorFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCursorFromResources(ByVal dCursorFile As String) As Cursor

        Dim CIPtr As IntPtr
        ' A missing file falls back to the default cursor instead of throwing.
        If File.Exists(dCursorFile) Then
            CIPtr = LoadCursorFromFile(dCursorFile)
            Return New Cursor(CIPtr)
        Else
            Return Cursors.Default
        End If

    End Function


#End Region

#Region "TreeView"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Add a node to a tree view base on a given object
    ''' </summary>
    ''' <param name="inNode">The parent node</param>
    ''' <param name="inName">Name of the object' node</param>
    ''' <param name="inText">Displayed text</param>
    ''' <param name="inTag">Object's tag</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddToTreeNode(ByVal inNode As TreeNode, ByVal inName As String, ByVal inText As String, ByVal inTag As Object) As TreeNode

        Dim xNode As TreeNode
        ' inName is the node key. inText is translated through the "TreeNodes" category before it
        ' is shown.
        xNode = inNode.Nodes.Add(inName, cI18N.GT(inText, "TreeNodes"))
        xNode.Tag = inTag

        If inTag IsNot Nothing Then
            Dim inObj As cBaseObject
            inObj = TryCast(inTag, cBaseObject)
            If inObj IsNot Nothing Then
                ' Only cBaseObject tags get a back reference to their node. Other tags are stored
                ' without one.
                inObj.TreeNode = xNode
            End If
        End If

        Return xNode

    End Function

#End Region

#Region "Input Validations"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Set up all text box in the Microsoft Form to enable validation
    ''' </summary>
    ''' <param name="inFrm">THe form that contains the text boxes and controls that we want to
    ''' set up for validation
    ''' </param>
    ''' <remarks></remarks>
    Public Shared Sub InitializeFormControlsForValidation(ByRef inFrm As Form)

        For I As Integer = 0 To inFrm.Controls.Count - 1

            Dim tb As System.Windows.Forms.TextBox
            tb = TryCast(inFrm.Controls(I), TextBox)

            If tb IsNot Nothing Then
                ' Each box's current text is stored in Tag as its starting value.
                ' ActivateValidattionDialog later turns it into "default|last valid".
                tb.Tag = tb.Text
            Else
                'This function also scans for controls inside a tab control.
                AssignTextToTagForTextBoxes(inFrm.Controls(I))
            End If

        Next

    End Sub

    Public Shared Sub AssignTextToTagForTextBoxes(ByRef inCtrl As Control)
        Dim tb As System.Windows.Forms.TextBox
        tb = TryCast(inCtrl, TextBox)
        If tb IsNot Nothing Then
            tb.Tag = tb.Text
        Else
            For I As Integer = 0 To inCtrl.Controls.Count - 1
                ' Recurses into every container, so boxes inside tab pages, panels and group boxes
                ' are covered at any depth.
                AssignTextToTagForTextBoxes(inCtrl.Controls(I))
            Next
        End If
    End Sub


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Check that a value was entered in the text box
    ''' </summary>
    ''' <param name="inTb"></param>
    ''' <param name="inDataType"></param>
    ''' <param name="outErrMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateTextBox(ByVal inTb As System.Windows.Forms.TextBox, ByVal inDataType As eDataTypes,
                                           ByRef outErrMsg As String) As Boolean

        outErrMsg = ""

        If inTb.Text.Length = 0 Then
            outErrMsg = "Value is Required."
            Return False
        Else
            Return True
        End If

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Validate the data entry box and report any errors
    ''' </summary>
    ''' <param name="inTb">the text field control to be checked for valid data input</param>
    ''' <param name="inDataType">the type of data that is expected</param>
    ''' <param name="inMinVal">the minimum value that should be entered</param>
    ''' <param name="inMaxVal">the maximum value that should be entered</param>
    ''' <param name="outErrMsg">the error message that will be displayed in the apply error control</param>
    ''' <returns>true or false indicating if the input data is valid</returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateTextBox(ByRef inTb As System.Windows.Forms.TextBox, ByVal inDataType As eDataTypes,
                                           ByVal inMinVal As Double, ByVal inMaxVal As Double, ByRef outErrMsg As String) As Boolean


        Dim str As String
        str = GetValidationMessage(inTb.Text, inDataType, inMinVal, inMaxVal)
        ' An empty message records the text as the last valid value. A non-empty message opens the
        ' box's validation display.
        ActivateValidattionDialog(inTb, str)
        outErrMsg = str
        Return str = ""

    End Function

    Public Shared Function ValidateTextBox(ByVal inTb As System.Windows.Forms.TextBox, ByVal inDataType As eDataTypes,
                                           ByVal inMinVal As Double, ByVal inMaxVal As Double, ByRef inDispMin As Double,
                                           ByVal inDispMax As Double, ByRef outErrMsg As String) As Boolean

        Dim str As String
        str = GetValidationMessage(inTb.Text, inDataType, inMinVal, inMaxVal, inDispMin, inDispMax)
        ActivateValidattionDialog(inTb, str)
        outErrMsg = str
        Return str = ""

    End Function


    Public Shared Function ValidateTextBox(ByVal inTxt As String, ByVal inDataType As eDataTypes,
                                           ByVal inMinVal As Double, ByVal inMaxVal As Double, ByRef outErrMsg As String) As Boolean

        Dim str As String
        str = GetValidationMessage(inTxt, inDataType, inMinVal, inMaxVal)

        If str = "" Then
            outErrMsg = str
            Return True
        Else
            outErrMsg = str
            Return False
        End If

    End Function
    Public Shared Function ValidateTextBox(ByVal inTxt As String, ByVal inDataType As eDataTypes,
                                           ByVal inMinVal As Double, ByVal inMaxVal As Double, inDispMin As Double,
                                           ByVal inDispMax As Double, ByRef outErrMsg As String) As Boolean

        Dim str As String
        str = GetValidationMessage(inTxt, inDataType, inMinVal, inMaxVal, inDispMin, inDispMax)

        If str = "" Then
            outErrMsg = str
            Return True
        Else
            outErrMsg = str
            Return False
        End If

    End Function

    Private Shared Function GetValidationMessage(ByVal inVal As String, ByVal inDataType As eDataTypes, ByVal inMinVal As Double, ByVal inMaxVal As Double) As String

        Dim errMsg As String = ""

        Dim tval As String
        tval = inVal

        ' Empty text fails for every data type, String included.
        If tval.Length = 0 Then
            errMsg = "Some value must be sepecified."
            Return errMsg
        End If

        Dim dVal As Double
        Dim dVxL As Double

        Select Case inDataType
            Case eDataTypes.String
                'no validation needed
            Case eDataTypes.Integer
                Try
                    ' Integer.Parse follows the current culture and rejects decimals or values
                    ' outside Int32, which end in the catch.
                    dVal = CDbl(Integer.Parse(tval))
                    If dVal < inMinVal Or dVal > inMaxVal Then
                        errMsg = "Value should be between '" & inMinVal.ToString & "' and '" & inMaxVal.ToString & "'"
                    End If
                Catch ex1 As Exception
                    errMsg = "An integer value is required."
                End Try
            Case eDataTypes.Boolean
                ' Option Compare Text makes this case-insensitive, so "true" and "TRUE" pass, and
                ' likewise "yes" below.
                If tval <> "True" And tval <> "False" Then
                    errMsg = "Value should be either 'True' or 'False'"
                End If
            Case eDataTypes.YesNo
                If tval <> "Yes" And tval <> "No" Then
                    errMsg = "Value should be either 'Yes' or 'No'"
                End If
            Case Else
                Try
                    ' Val reads leading digits with '.' as the decimal point and stops at the
                    ' first other character. "12abc" gives 12, "1,5" gives 1 and "abc" gives 0,
                    ' and each result is then range-checked.
                    dVxL = Val(tval)
                    If dVxL < inMinVal Or dVxL > inMaxVal Then
                        errMsg = "Value should be between '" & inMinVal.ToString & "' and '" & inMaxVal.ToString & "'"
                    End If
                Catch ex2 As Exception
                    errMsg = "A numerical value is required."
                End Try


        End Select

        Return errMsg

    End Function

    Private Shared Function GetValidationMessage(ByVal inVal As String, ByVal inDataType As eDataTypes,
                                                 ByVal inMinVal As Double, ByVal inMaxVal As Double, ByVal inDispMin As Double, ByVal inDispMax As Double) As String

        Dim errMsg As String = ""

        Dim tval As String
        tval = inVal

        If tval.Length = 0 Then
            errMsg = "Some value must be sepecified."
            Return errMsg
        End If

        Dim dVal As Double
        Dim dVxL As Double

        Select Case inDataType
            Case eDataTypes.String
                'no validation needed
            Case eDataTypes.Integer
                Try
                    dVal = CDbl(Integer.Parse(tval))
                    If dVal < inMinVal Or dVal > inMaxVal Then
                        ' The test uses inMinVal and inMaxVal, while the message quotes inDispMin
                        ' and inDispMax, so the limits shown can differ from the ones tested.
                        errMsg = "Value should be between '" & inDispMin.ToString & "' and '" & inDispMax.ToString & "'"
                    End If
                Catch ex1 As Exception
                    errMsg = "An integer value is required."
                End Try
            Case eDataTypes.Boolean
                If tval <> "True" And tval <> "False" Then
                    errMsg = "Value should be either 'True' or 'False'"
                End If
            Case eDataTypes.YesNo
                If tval <> "Yes" And tval <> "No" Then
                    errMsg = "Value should be either 'Yes' or 'No'"
                End If
            Case Else
                Try
                    dVxL = Val(tval)
                    If dVxL < inMinVal Or dVxL > inMaxVal Then
                        errMsg = "Value should be between '" & inDispMin.ToString & "' and '" & inDispMax.ToString & "'"
                    End If
                Catch ex2 As Exception
                    errMsg = "A numerical value is required."
                End Try
        End Select

        Return errMsg

    End Function

    Private Shared Function ActivateValidattionDialog(ByVal inTb As TextBox, ByVal inMsg As String) As Boolean

        ' Tag holds "default|last valid". On valid input the current text becomes the last valid
        ' value, and the default part is kept once the pair exists.
        If inMsg = "" Then
            If inTb.Tag Is Nothing Then
                inTb.Tag = inTb.Text & "|" & inTb.Text
            Else
                Dim tagStr As String = inTb.Tag.ToString

                ' An empty Tag is left empty, so a later invalid entry passes Nothing for both
                ' values.
                If tagStr <> "" Then
                    Dim words() As String = tagStr.Split("|".ToCharArray)

                    ' A plain Tag set by InitializeFormControlsForValidation, or text containing
                    ' '|', does not split into exactly two parts. In that case both halves are
                    ' reset to the current text.
                    If words.GetUpperBound(0) = 1 Then
                        inTb.Tag = words(0) & "|" & inTb.Text
                    Else

                        inTb.Tag = inTb.Text & "|" & inTb.Text

                    End If
                End If

            End If
        Else

            If inTb.Tag Is Nothing Then
                inTb.Tag = inTb.Text & "|" & inTb.Text
            End If

            ' One validator is created on first use and then shared by every text box.
            If myDataValidator Is Nothing Then
                myDataValidator = New cDataValidator()
            End If

            ' Any exception from building the validation display is caught and ignored, so input
            ' carries on.
            Try
                Dim vaildVal As Object = Nothing
                Dim defaultVal As Object = Nothing

                Dim tagStr As String = inTb.Tag.ToString

                If tagStr <> "" Then

                    Dim words() As String = tagStr.Split("|".ToCharArray)

                    ' With two parts the display receives both the default and the last valid
                    ' text. A one-part Tag supplies only the valid value.
                    If words.GetUpperBound(0) = 1 Then
                        defaultVal = words(0)
                        vaildVal = words(1)
                    ElseIf words.GetUpperBound(0) = 0 Then
                        vaildVal = words(0)
                    End If

                End If

                myDataValidator.InitializeDisplay(inTb, inMsg, vaildVal, defaultVal, Nothing)
            Catch ex As Exception

            End Try

        End If

    End Function

#End Region

#Region "MenuItems"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Add a menu item based onthe parameters
    ''' </summary>
    ''' <param name="inParent">The parent menu object</param>
    ''' <param name="inName">Name of the new object's node </param>
    ''' <param name="inText">The text to be displayed</param>
    ''' <returns>The new Sub-Menu object</returns>
    ''' <remarks></remarks>
    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String) As System.Windows.Forms.ToolStripMenuItem

        Dim mnu As ToolStripItem
        ' Adding text to a drop-down menu creates a ToolStripMenuItem, which is why the CType
        ' below succeeds. Tag keeps the text, and Name is the key used by ToggleMnuItemChecked and
        ' MnuItemChecked.
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName

        Return CType(mnu, ToolStripMenuItem)

    End Function

    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String,
                                       ByVal inKeys As Keys, ByVal inKeyText As String) As System.Windows.Forms.ToolStripMenuItem

        Dim mnu As ToolStripItem
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName
        Dim tmnu As ToolStripMenuItem = CType(mnu, ToolStripMenuItem)
        tmnu.ShortcutKeys = inKeys
        tmnu.ShortcutKeyDisplayString = inKeyText

        Return tmnu

    End Function

    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String,
                                       ByVal inImg As Image, ByVal inKeys As Keys, ByVal inKeyText As String) As System.Windows.Forms.ToolStripMenuItem


        Dim mnu As ToolStripItem
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName
        mnu.Image = inImg
        ' Pure white pixels in the image are drawn transparent.
        mnu.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        Dim tmnu As ToolStripMenuItem = CType(mnu, ToolStripMenuItem)
        tmnu.ShortcutKeys = inKeys
        tmnu.ShortcutKeyDisplayString = inKeyText

        Return tmnu

    End Function

    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String,
                                       ByVal inImg As Image, ByVal inTransparent As Color,
                                       ByVal inKeys As Keys, ByVal inKeyText As String) As System.Windows.Forms.ToolStripMenuItem


        Dim mnu As ToolStripItem
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName
        mnu.Image = inImg
        mnu.ImageTransparentColor = inTransparent
        Dim tmnu As ToolStripMenuItem = CType(mnu, ToolStripMenuItem)
        tmnu.ShortcutKeys = inKeys
        tmnu.ShortcutKeyDisplayString = inKeyText

        Return tmnu

    End Function

    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String, ByVal inImg As Image) As System.Windows.Forms.ToolStripMenuItem

        Dim mnu As ToolStripItem
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName
        mnu.Image = inImg
        mnu.ImageTransparentColor = Color.FromArgb(255, 255, 255)

        Return CType(mnu, ToolStripMenuItem)

    End Function


    Public Shared Function AddMenuItem(ByRef inParent As ToolStripMenuItem, ByVal inName As String, ByVal inText As String,
                                       ByVal inImg As Image, ByVal inTransparent As Color) As System.Windows.Forms.ToolStripMenuItem

        Dim mnu As ToolStripItem
        mnu = inParent.DropDown.Items.Add(inText)
        mnu.Text = inText
        mnu.Tag = inText
        mnu.Name = inName
        mnu.Image = inImg
        mnu.ImageTransparentColor = inTransparent

        Return CType(mnu, ToolStripMenuItem)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Add a seperator line to a menu object
    ''' </summary>
    ''' <param name="inParent">The parent object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddSeperaterLine(ByRef inParent As ToolStripMenuItem) As System.Windows.Forms.ToolStripSeparator

        Dim s As New ToolStripSeparator
        s.Enabled = False
        inParent.DropDown.Items.Add(s)
        Return s

    End Function

    Public Shared Function AddSeperaterLine(ByRef inParent As ToolStripMenuItem, ByVal inName As String) As System.Windows.Forms.ToolStripSeparator
        Dim s As New ToolStripSeparator
        s.Name = inName
        s.Enabled = False
        inParent.DropDown.Items.Add(s)
        Return s
    End Function

    Public Shared Sub FindEventsByName(ByVal sender As Object, ByVal receiver As Object, ByVal bind As Boolean,
                                       ByVal handlerPrefix As String, ByVal handlerSuffix As String)

        ' Get the event collection of interest.
        Dim events As System.Reflection.EventInfo() = sender.GetType().GetEvents()
        ' Only non-public instance methods are searched, and names are matched ignoring case.
        ' Prefix "On", suffix "" and event Click look for "OnClick", so a Public handler of that
        ' name is not found.
        Dim receiverType As Type = receiver.GetType()

        ' Wire or unwire each event which matches the specified suffix. Note
        ' that the Visual Basic "AddHandler" and "RemoveHandler" statements
        ' could not have been used here since they would attempt to find the 
        ' events and handler methods on the specified object at compile-time. 
        ' Therefore, dynamic binding techniques, and specifically delegates,
        ' must be used.
        For Each eventInfo As Reflection.EventInfo In events
            ' Find the handler method with the expected name by using reflection
            ' on the specified receiver instance. Note that the CreateDelegate
            ' method will also perform a signature validation to ensure the
            ' handler method "matches" the event delegate method.
            Dim handler As System.Reflection.MethodInfo = receiverType.GetMethod( _
            String.Format("{0}{1}{2}", handlerPrefix, eventInfo.Name, handlerSuffix), _
                System.Reflection.BindingFlags.IgnoreCase Or _
                System.Reflection.BindingFlags.Instance Or _
                System.Reflection.BindingFlags.NonPublic)

            ' If we found a handler with the expected signature, wire it
            ' up to this sender's event. Or, if binding was false we remove
            ' the handler.
            If Not (handler Is Nothing) Then
                ' A handler whose signature does not fit the event makes CreateDelegate throw, and
                ' the event is left as it was.
                Try
                    Dim handlerDelegate As System.Delegate = _
                            [Delegate].CreateDelegate(eventInfo.EventHandlerType, _
                                                      receiver, handler.Name)
                    If bind Then
                        eventInfo.AddEventHandler(sender, handlerDelegate)
                    Else
                        ' Removal works with a freshly created delegate, because delegates compare
                        ' equal by target and method.
                        eventInfo.RemoveEventHandler(sender, handlerDelegate)
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' scan all the item type in the given ID list. if the item type matchs, then
    ''' toggle its check property.
    ''' </summary>
    ''' <param name="inMnuStrip">the MenuStrip control</param>
    ''' <param name="inMnuID">the menu id in which sub menu id is in </param>
    ''' <param name="inItemID">the sub menu id </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToggleMnuItemChecked(ByVal inMnuStrip As MenuStrip, ByVal inMnuID As String,
                                                       ByVal inItemID As String) As Boolean

        Dim mnuM As ToolStripMenuItem
        Dim mnuI As ToolStripMenuItem

        ' Items are looked up by Name. A missing key returns Nothing and the next line throws, so
        ' the names must match those given to AddMenuItem.
        mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
        mnuI = CType(mnuM.DropDown.Items(inItemID), ToolStripMenuItem)
        ' Returns the state after the flip.
        mnuI.Checked = Not mnuI.Checked
        Return mnuI.Checked

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' scan all the item type in the given ID list. if the item type matchs, then
    ''' toggle its check property.
    ''' </summary>
    ''' <param name="inMnuStrip">the root from which this function loop</param>
    ''' <param name="inMnuID">the menu id in which sub menu id is in </param>
    ''' <param name="inSubMnuID">the sub menu aid that contain the item id</param>
    ''' <param name="inItemID">the item id </param>
    ''' <returns>return the current state of the toolstripmenuitem</returns>
    ''' <remarks></remarks>
    Public Shared Function ToggleMnuItemChecked(ByVal inMnuStrip As MenuStrip, ByVal inMnuID As String,
                                                       ByVal inSubMnuID As String, ByVal inItemID As String) As Boolean

        Dim mnuM As ToolStripMenuItem
        Dim mnuS As ToolStripMenuItem
        Dim mnuI As ToolStripMenuItem

        mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
        mnuS = CType(mnuM.DropDown.Items(inSubMnuID), ToolStripMenuItem)
        mnuI = CType(mnuS.DropDown.Items(inItemID), ToolStripMenuItem)
        mnuI.Checked = Not mnuI.Checked
        Return mnuI.Checked

    End Function


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the status of "checked" property in a navigated menu selection
    ''' </summary>
    ''' <param name="inMnuStrip">the inMenuStrip</param>
    ''' <param name="inMnuID">the id of the frst level in dropdown menu</param>
    ''' <param name="inItemID">the id of the item in frst level in dropdown menu</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property MnuItemChecked(ByVal inMnuStrip As MenuStrip, ByVal inMnuID As String,
                        ByVal inItemID As String) As Boolean

        Get
            Dim mnuM As ToolStripMenuItem
            Dim mnuI As ToolStripMenuItem

            ' Same lookup by Name as ToggleMnuItemChecked. A missing name throws
            ' NullReferenceException.
            mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
            mnuI = CType(mnuM.DropDown.Items(inItemID), ToolStripMenuItem)
            Return mnuI.Checked

        End Get
        Set(ByVal value As Boolean)
            Dim mnuM As ToolStripMenuItem
            Dim mnuI As ToolStripMenuItem

            mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
            mnuI = CType(mnuM.DropDown.Items(inItemID), ToolStripMenuItem)
            mnuI.Checked = value

        End Set

    End Property


    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' return the state of the checked property of a given sub menu aid that contain the item id
    ''' </summary>
    ''' <param name="inMnuStrip">the menu strip control to search for the menu items</param>
    ''' <param name="inMnuID">the root sub menu </param>
    ''' <param name="inSubMnuID">the sub menu id that contain the item id</param>
    ''' <param name="inItemID">the item needed to be set</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property MnuItemChecked(ByVal inMnuStrip As MenuStrip, ByVal inMnuID As String,
                        ByVal inSubMnuID As String, ByVal inItemID As String) As Boolean
        Get

            Dim mnuM As ToolStripMenuItem
            Dim mnuS As ToolStripMenuItem
            Dim mnuI As ToolStripMenuItem

            mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
            mnuS = CType(mnuM.DropDown.Items(inSubMnuID), ToolStripMenuItem)
            mnuI = CType(mnuS.DropDown.Items(inItemID), ToolStripMenuItem)
            Return mnuI.Checked

        End Get
        Set(ByVal value As Boolean)

            Dim mnuM As ToolStripMenuItem
            Dim mnuS As ToolStripMenuItem
            Dim mnuI As ToolStripMenuItem

            mnuM = CType(inMnuStrip.Items(inMnuID), ToolStripMenuItem)
            mnuS = CType(mnuM.DropDown.Items(inSubMnuID), ToolStripMenuItem)
            mnuI = CType(mnuS.DropDown.Items(inItemID), ToolStripMenuItem)
            mnuI.Checked = value

        End Set
    End Property


#End Region

#Region "Load ToolStrip"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Add a new button to a given toolstrip.
    ''' </summary>
    ''' <param name="ts"></param>
    ''' <param name="Name"></param>
    ''' <param name="inText"></param>
    ''' <param name="Image"></param>
    ''' <remarks></remarks>
    Public Shared Sub LoadOneToolStripButton(ByVal ts As ToolStrip, ByVal Name As String, ByVal inText As String,
                                                    ByVal Image As Bitmap)

        ' Adding a string to a ToolStrip creates a ToolStripButton. The empty text leaves only the
        ' image, with inText shown as the tooltip. The new button is always the last item, which
        ' the index below relies on.
        ts.Items.Add("")
        Dim i As Integer = ts.Items.Count - 1
        ts.Items(i).Name = Name
        ts.Items(i).ToolTipText = inText
        ts.Items(i).Image = Image
        ts.Items(i).Tag = inText
        ts.Items(i).ImageTransparentColor = System.Drawing.Color.FromArgb(255, 255, 255)

    End Sub

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Add a new button to a given toolstrip.
    ''' </summary>
    ''' <param name="ts"></param>
    ''' <param name="Name"></param>
    ''' <param name="inText"></param>
    ''' <param name="Image"></param>
    ''' <param name="inTransparentColor"></param>
    ''' <remarks></remarks>
    Public Shared Sub LoadOneToolStripButton(ByVal ts As ToolStrip, ByVal Name As String, ByVal inText As String,
                                                    ByVal Image As Bitmap, ByVal inTransparentColor As Color)

        ts.Items.Add("")
        Dim i As Integer = ts.Items.Count - 1
        ts.Items(i).Name = Name
        ts.Items(i).ToolTipText = inText
        ts.Items(i).Image = Image
        ts.Items(i).Tag = inText
        ts.Items(i).ImageTransparentColor = inTransparentColor

    End Sub

#End Region


#Region "For Translations"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' This uses the Translation object to translate a string. If there is no translation
    ''' the the string is returned.
    ''' </summary>
    ''' <param name="inTextToTranslate">The string to be translated into local language.</param>
    ''' <returns>The translated string or the original string if there is no translation.</returns>
    ''' <remarks>18 Sept 2012 </remarks>
    Public Shared Function GT(ByVal inTextToTranslate As String) As String

        ' This overload returns the text unchanged and makes no lookup.
        Return inTextToTranslate

    End Function

    Public Shared Function GT(ByVal inObject As String, ByVal inCategory As eGTCats, ByVal inTextToTranslate As String, ByVal ParamArray inParam() As String) As String


        Dim outStr As String

        outStr = cI18N.GT(inTextToTranslate, inObject)

        ' An empty translation falls back to the source text.
        If outStr = "" Then
            outStr = inTextToTranslate
        End If

        ' Format runs only when parameters are given, so braces in a text without parameters stay
        ' literal. With parameters, a literal brace must be doubled.
        If inParam.Length <> 0 Then
            outStr = String.Format(outStr, inParam)
        End If

        Return outStr

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Change decimal properties from regional setting.  Note that initial strings.Separator
    ''' is adjusted to copy the system strings when initial program screen is created.
    '''  ... Adjust from period based English to Euro using commas or vice versa.
    ''' </summary>
    ''' <param name="inStr">the number string to be adjusted</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CorrectForRegionalDecimal(ByVal inStr As String) As String

        Dim outStr As String
        outStr = inStr

        If inStr <> "" Then

            ' CurrencyDecimalSeparator decides the target character. Every occurrence is replaced,
            ' so a grouping separator becomes a decimal point as well: "1,234.5" becomes "1.234.5"
            ' on a '.' system.
            Dim inSep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

            'desired output separator is a period.
            If inSep = "." Then

                'look for a comma as potential error.
                If outStr.IndexOf(",") >= 0 Then
                    outStr = outStr.Replace(",", ".")
                End If
            Else
                'desired output separator is a comma.
                If outStr.IndexOf(".") >= 0 Then
                    ' On a ',' system "2.5" becomes "2,5".
                    outStr = outStr.Replace(".", ",")
                End If
            End If

            Return outStr

        Else
            Return outStr
        End If

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' parse data into two parts
    ''' </summary>
    ''' <param name="inData">the string to be parsed </param>
    ''' <param name="sep">the separator</param>
    ''' <param name="outLeft">the left part</param>
    ''' <param name="outRight">the right part</param>
    ''' <remarks></remarks>
    Public Shared Sub ParseTextLine(ByVal inData As String, ByRef sep As String, ByRef outLeft As String, ByRef outRight As String)

        Dim length As Integer
        Dim leftPart As String = ""
        Dim rightPart As String = ""
        Dim arrText As String = Trim(inData)

        'must exist
        If arrText <> "" Then
            'equation: look for equal sign
            length = InStr(arrText, sep, CompareMethod.Text)
            'found it!
            If length > 0 Then
                ' Splits at the first separator, matched case-insensitively. "F1 = 20*3" with "="
                ' gives "F1" and "20*3". The right part starts one character after the separator's
                ' position, so sep is expected to be a single character. Without a separator the
                ' whole trimmed line goes to outLeft and outRight is empty.
                leftPart = Trim(Left(arrText, length - 1))
                length = Len(arrText) - length
                rightPart = Trim(Right(arrText, length))
            Else
                'no separator
                leftPart = Trim(arrText)
            End If
        End If

        outLeft = leftPart
        outRight = rightPart

    End Sub

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Pass a string like "F1=lb" and out string to expession and index to F1.
    ''' </summary>
    ''' <param name="inEqn">input string in the form "F1 = 20*3 + 1000"</param>
    ''' <param name="outExp">output expresiion in form "20*3 + 1000"</param>
    ''' <param name="outIndex">output index to identify F1 is 1</param>
    ''' <remarks></remarks>
    Public Shared Sub ExpresionAndIndexFromEquation(ByRef inEqn As String, ByRef outExp As String, ByRef outIndex As Integer)

        Dim equaLen As Integer
        Dim value As Integer

        Dim leftPart As String = ""
        Dim rightPart As String = ""

        ParseTextLine(inEqn, "=", leftPart, rightPart)

        outExp = rightPart
        equaLen = leftPart.Length
        ' Drops the first character of the left part and reads the rest with Val, so "F12" gives
        ' 12 and "F" gives 0. An empty left part hands Right a negative length, which throws.
        value = CInt(Val(Right(leftPart, (equaLen - 1))))
        outIndex = value

    End Sub

#End Region

#Region "Expression Parsing"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' substitute "X1" with actual number before evaluating the equation read-in. 
    ''' this has to be modifiedd if we want to use the same text line with different data
    ''' </summary>
    ''' <param name="B"></param>
    ''' <param name="h"></param>
    ''' <param name="X"></param>
    ''' <param name="y"></param>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertExpressionToValue(ByRef B() As Double, ByRef h() As Double, ByRef X() As Double, ByRef y() As Double, ByVal expression As String) As Double

        Dim found As Integer
        Dim search As String   'search string
        Dim num As Integer
        Dim length As Integer
        Dim iVal As Double
        Dim start As Integer
        Dim ending As Integer
        Dim value As String
        Dim before As String
        Dim after As String

        expression = Trim(expression)
        length = expression.Length

        'remove spaces from the string
        For start = 1 To length
            If Mid$(expression, start, 1) = " " Then
                expression = Left$(expression, start - 1) & Right$(expression, (length - start))
                length = Len(expression)
            End If
        Next

        length = Len(expression)
        found = 1

        'find next X1 in the expression
        Do While found <> Len(expression)
            search = Mid$(expression, found, 1)
            Select Case search
                ' Under Option Compare Text lower-case x, y, b and h match here too. The digits
                ' that follow the letter select the element of the matching array.
                Case "X", "Y", "B", "H"       'ready to work
                    start = 0
                    '...determine how many characters there are in this number
                    For ending = found + 1 To Len(expression)
                        If Val(Mid$(expression, ending, 1)) <> 0.0 Or Mid$(expression, ending, 1) = "0" Then
                            start = start + 1
                            num = CInt(Val(Mid$(expression, found + 1, start)))
                        Else
                            Exit For
                        End If
                    Next ending
                    'get value of the search string variable and substitute it into expression
                    Select Case search
                        Case "X"
                            iVal = X(num)
                        Case "Y"
                            iVal = y(num)
                        Case "H"
                            iVal = h(num)
                        Case "B"
                            iVal = B(num)
                    End Select
                    '...reconstruct equation with replaced values.
                    before = Mid$(expression, 1, found - 1)
                    ' Str$ always writes '.' as the decimal point and puts a leading space before
                    ' non-negative values. Trim$ removes the space, and Val reads the number back
                    ' the same way whatever the culture.
                    value = Trim$(Str$(iVal))
                    after = Mid$(expression, found + 1 + start, Len(expression) - (found - start) + 1)
                    'concatenate to rebuild expression
                    expression = before & value & after
                    found = Len(before)
                    '...end of adjusting for replaced string
            End Select
            found = found + 1
        Loop 'end of regular X1 parse

        Return ConvertNumericCalculationToValue(expression)

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Evaluate simple and numeric expression.
    ''' </summary>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ConvertNumericCalculationToValue(ByRef expression As String) As Double

        Dim mfParen As Integer
        Dim mlParen As Integer
        Dim length As Integer
        Dim subLen As Integer
        Dim start As Integer
        Dim search As String
        Dim before As String
        Dim after As String
        Dim SimValue As Double
        Dim result As Double
        Dim value As String
        Dim mfile As Integer

        'Get the next free file number
        mfile = FreeFile()

        'Get the expession and evaluate terms with () first
        Do While (True)
            mfParen = 0
            mlParen = 0
            length = expression.Length

            For start = 1 To length
                search = Mid$(expression, start, 1)
                ' mfParen moves to each '(' until the first ')' is found, so the pair chosen is
                ' always the innermost one. In "(2*(3+1))" the first part evaluated is "3+1".
                If search = "(" Then
                    mfParen = start
                End If
                If search = ")" Then
                    mlParen = start
                    If mfParen = 0 Or mlParen = 0 Then
                        Debug.WriteLine("Error in brackets")
                        Exit Do
                    Else
                        subLen = mlParen - mfParen
                        search = (Mid$(expression, mfParen + 1, subLen - 1))
                        SimValue = SimpleExpression(search)
                        before = Mid$(expression, 1, mfParen - 1)
                        value = Str(SimValue)
                        subLen = length - mlParen + 1
                        after = Mid$(expression, mlParen + 1, subLen)

                        expression = before & value & after
                        length = Len(expression)
                        ' Setting start to 0 restarts the scan from the first character, because
                        ' the replacement has shifted every later position.
                        start = 0
                    End If
                End If
            Next

            Return SimpleExpression(expression)
        Loop

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate equalion
    ''' </summary>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function SimpleExpression(ByRef expression As String) As Double

        Dim lBegSub As Integer
        Dim lEndSub As Integer
        Dim lPrev As Integer
        Dim lAfterEnd As Integer
        Dim j As Integer
        Dim length As Integer
        Dim subLen As Integer
        Dim search As String
        Dim ch As String
        Dim iSub1 As String = ""      'substring found
        Dim iSub2 As String = ""      '......
        Dim before As String  'first part of complete expression
        Dim value As String   'value for filling bounds
        Dim after As String   'last segment
        Dim rvalue As Double

        length = expression.Length

        'look for multiplication or division cases
        For j = 1 To length
            search = Mid$(expression, j, 1)
            ' Every '*' and '/' is resolved, left to right, before any '+' or '-' is looked at.
            ' Each operand runs back and forward to the nearest operator that is not a sign. Example:
            ' "2+3*4" becomes "2+ 12", then " 14", which Val reads as 14.
            If search = "/" Or search = "*" Then
                '...get multiplier before *
                For lBegSub = j - 1 To 1 Step -1
                    ch = Mid$(expression, lBegSub, 1)
                    If ch = "/" Or ch = "*" Or ch = "+" Or (ch = "-" AndAlso lBegSub > 1 AndAlso InStr("/*+-", Mid$(expression, lBegSub - 1, 1)) = 0) Then
                        Exit For
                    Else
                        '...get length of the substring
                        subLen = j - lBegSub
                        'Get start and end of expression.
                        iSub1 = Mid$(expression, lBegSub, subLen)
                        lPrev = lBegSub
                    End If
                Next 'checking for beginning of string
                '...now get multiplier after *
                For lEndSub = j + 1 To length
                    ch = Mid$(expression, lEndSub, 1)
                    'Get last end of string
                    If (ch = "/" Or ch = "*" Or ch = "+" Or ch = "-") And lEndSub > j + 1 Then
                        Exit For
                    Else
                        'get length of the substring
                        subLen = lEndSub - j
                        iSub2 = Mid$(expression, j + 1, subLen)
                        lAfterEnd = lEndSub
                    End If
                Next 'looking for Ending of string
                '...now we have multiplier substring start and end
                '... need to do the substitution
                If search = "*" Then
                    rvalue = Val(iSub1) * Val(iSub2)
                Else 'do division expression
                    rvalue = Val(iSub1) / Val(iSub2)
                End If
                subLen = lPrev - 1
                before = Mid$(expression, 1, subLen)
                ' Str leaves a leading space on non-negative results. Val ignores that space when
                ' the piece is read again as an operand.
                value = Str(rvalue)
                subLen = length - lAfterEnd
                after = Mid$(expression, lAfterEnd + 1, subLen)
                'concatenate
                expression = before & value & after

                length = Len(expression) 'string is shorter now
                'clear to avoid read-in of old values try reseting values
                before = ""
                value = ""
                after = ""
                ' Setting j to 0 restarts the scan at the first character, because the
                ' substitution changes the positions of everything after it.
                j = 0       'and Start with first character again.
            End If  '/and/* already handled
        Next

        length = Len(expression)

        'New loop for addition or subtraction cases
        For j = 1 To length
            search = Mid$(expression, j, 1)
            ' A '-' in the first position is a sign, not an operator, so a leading negative number
            ' is left alone.
            If search = "+" Or (search = "-" And j <> 1) Then
                '...get addend before + or -
                For lBegSub = j - 1 To 1 Step -1
                    ch = Mid$(expression, lBegSub, 1)
                    If ch = "/" Or ch = "*" Or ch = "+" Or (ch = "-" AndAlso lBegSub > 1 AndAlso InStr("/*+-", Mid$(expression, lBegSub - 1, 1)) = 0) Then
                        Exit For
                    Else
                        '...get length of the string
                        subLen = j - lBegSub
                        iSub1 = Mid$(expression, lBegSub, subLen)
                        lPrev = lBegSub
                    End If
                Next
                '...now get addend after + or -
                For lEndSub = j + 1 To length
                    ch = Mid$(expression, lEndSub, 1)
                    If (ch = "/" Or ch = "*" Or ch = "+" Or ch = "-") And lEndSub > j + 1 Then
                        Exit For
                    Else
                        'get length of substring
                        subLen = lEndSub - j
                        iSub2 = Mid$(expression, j + 1, subLen)
                        lAfterEnd = lEndSub
                    End If
                Next
                '...now we have addend substrings
                '...do the substitution
                If search = "+" Then
                    rvalue = (Val(iSub1) + Val(iSub2))
                Else 'do the -
                    rvalue = (Val(iSub1) - Val(iSub2))
                End If
                subLen = lPrev - 1
                before = Mid$(expression, 1, subLen)
                value = Str(rvalue)
                subLen = length - lAfterEnd
                after = Mid$(expression, lAfterEnd + 1, subLen)
                'concatenate
                expression = before & value & after

                before = ""
                value = ""
                after = ""
                length = Len(expression) 'string is shorter now
                j = 0       'and Start with first character again.
            End If
        Next

        'expect no parenthesis in remaining forms.  So just convert the value
        rvalue = Val(expression)

        Return rvalue

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the enumeration's decription if otherwise, converts to a string value.
    ''' </summary>
    ''' <param name="inValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetEnumDescription(ByVal inValue As System.Enum) As String

        ' A combined Flags value such as "A, B" has no field of that name. GetField then returns
        ' Nothing and the plain text is returned.
        Dim fi As Reflection.FieldInfo = inValue.GetType.GetField(inValue.ToString())

        If Not (fi Is Nothing) Then
            Dim d As ComponentModel.DescriptionAttribute = TryCast(Attribute.GetCustomAttribute(fi, GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute)

            If d IsNot Nothing Then

                Return If(d Is Nothing, inValue.ToString(), d.Description)

            End If

        End If

        Return inValue.ToString()

    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Set the value of a given Enum parameter
    ''' </summary>
    ''' <param name="inValue"></param>
    ''' <param name="inStringValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetEnumFromDescription(ByRef inValue As System.Enum, ByVal inStringValue As String) As Boolean

        Dim mType As Type
        mType = inValue.GetType

        For Each nValue As Integer In [Enum].GetValues(mType)
            Dim Name As String = [Enum].GetName(mType, nValue)

            Dim fi As Reflection.FieldInfo = mType.GetField(Name)
            Dim desc() As ComponentModel.DescriptionAttribute
            desc = DirectCast(fi.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())


            If desc.Length > 0 Then
                Dim fieldDesc As String = desc(0).Description

                If Not String.IsNullOrEmpty(fieldDesc) Then
                    ' Compares trimmed, upper-cased descriptions, so " Beam " matches "beam". A
                    ' member without a Description cannot be matched, not even by its name. The
                    ' first match wins.
                    If fieldDesc.Trim.ToUpper.Equals(inStringValue.Trim.ToUpper) Then
                        inValue = CType([Enum].Parse(mType, Name), System.Enum)
                        Return True
                    End If

                End If

            End If

        Next

        ' inValue is left unchanged when nothing matches.
        Return False

    End Function

#End Region

#Region "Printer Layout"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Get the default printer paper properties from the PrintDoc pProperty
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUpdatedDefaultPrinterPageSettings() As sPrinterPaperProperties

        Dim outPg As New sPrinterPaperProperties


        Try
            ' PageSettings sizes and margins are in hundredths of an inch, so dividing by 100
            ' gives inches. A Letter page of 850 × 1100 becomes 8.5 × 11.
            outPg.Size = New Gr2D.cRectangle2D(PrintDocRpt.DefaultPageSettings.Bounds.Width / 100, PrintDocRpt.DefaultPageSettings.Bounds.Height / 100)
            Dim PrinterBounds As RectangleF
            PrinterBounds = PrintDocRpt.PrinterSettings.DefaultPageSettings.PrintableArea
            outPg.NetSize = New Gr2D.cRectangle2D(PrinterBounds.X / 100, PrinterBounds.Y / 100, _
                                                  PrinterBounds.Width / 100, PrinterBounds.Height / 100)

            outPg.HardMarginX = PrintDocRpt.PrinterSettings.DefaultPageSettings.HardMarginX / 100
            outPg.HardMarginY = PrintDocRpt.PrinterSettings.DefaultPageSettings.HardMarginY / 100
            outPg.IsLandScape = PrintDocRpt.PrinterSettings.DefaultPageSettings.Landscape
            outPg.Margins.Left = PrintDocRpt.PrinterSettings.DefaultPageSettings.Margins.Left / 100.0
            outPg.Margins.Right = PrintDocRpt.PrinterSettings.DefaultPageSettings.Margins.Right / 100.0
            outPg.Margins.Top = PrintDocRpt.PrinterSettings.DefaultPageSettings.Margins.Top / 100.0
            outPg.Margins.Bottom = PrintDocRpt.PrinterSettings.DefaultPageSettings.Margins.Bottom / 100.0

        Catch ex As Exception
            ' Any failure, such as no printer being installed or PrintDocRpt not yet created,
            ' falls back to Letter portrait with half-inch margins.
            outPg.Size = New Gr2D.cRectangle2D(8.5, 11)
            outPg.NetSize = New Gr2D.cRectangle2D(0, 0, 8.5, 11)
            outPg.HardMarginX = 0
            outPg.HardMarginY = 0
            outPg.IsLandScape = False

            outPg.Margins.Left = 0.5
            outPg.Margins.Right = 0.5
            outPg.Margins.Top = 0.5
            outPg.Margins.Bottom = 0.5

        End Try

        ' The result also replaces the shared DefaultPageProperties.
        DefaultPageProperties = outPg

        Return outPg

    End Function

    Public Shared Function ParaToSub(ByVal inPara As sParameterInTextSet) As sSubParameterInTextSet

        Dim outVal As New sSubParameterInTextSet
        outVal.Initialize()
        outVal.Name = inPara.Name

        ' Both sets are 1-based, and each new sub parameter gets an empty third field.
        For I As Integer = 1 To inPara.Count
            outVal.Add(New sSubParameterInText(inPara(I).Name, inPara(I).Value, ""))
        Next

        Return outVal

    End Function

    Public Shared Function SubToPara(ByVal inSub As sSubParameterInTextSet) As sParameterInTextSet

        Dim outVal As New sParameterInTextSet
        outVal.Initialize()

        outVal.Name = inSub.Name
        For I As Integer = 1 To inSub.Count
            outVal.Add(New sParameterInText(inSub(I).Name, inSub(I).Value, ""))
        Next

        Return outVal

    End Function

#End Region

End Class

End Namespace
