''' <summary>
''' Runs RptSK5022_Out when shown: gintPrintType 1 preview, 2 print, 3 PDF.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form
End Class
