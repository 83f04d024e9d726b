Namespace Common
''' <summary>
''' Paper of a printer page, in inches: the page size, the printable area, the hard margins of the
''' printer, the orientation and the page margins.
''' </summary>
''' <remarks>Filled by xApp.GetUpdatedDefaultPrinterPageSettings.</remarks>
Public Structure sPrinterPaperProperties
    Public Size As Gr2D.cRectangle2D
    Public NetSize As Gr2D.cRectangle2D
    Public HardMarginX As Double
    Public HardMarginY As Double
    Public IsLandScape As Boolean
    Public Margins As Gr2D.sMargins2D
End Structure
End Namespace
