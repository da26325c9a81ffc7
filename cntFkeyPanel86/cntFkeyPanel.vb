''' <summary>
''' The function-key panel: twelve buttons for keys 1..12, or 13..24 while Shift is held, a
''' message area and a progress bar.
''' </summary>
Public Class cntFkeyPanel
    Inherits UserControl

    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>(0) maximum, (1) value</summary>
    Public mcntFPintPbar(1) As Integer

    ''' <summary>Raised when an enabled button is clicked, with its key number (1..24).</summary>
    Public Event FkeyClick(ByVal intKey As Integer)

    Public Sub mcntFP_Init()
    End Sub

    ''' <summary>1 redraw the keys, 5 show the message, 6 show the progress bar.</summary>
    Public Sub cntsubFP_Disp(ByVal intNo As Integer)
    End Sub
End Class
