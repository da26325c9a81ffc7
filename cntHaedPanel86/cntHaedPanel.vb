''' <summary>
''' The header panel: title, menu name, version, store, terminal and staff captions, printer.
''' </summary>
Public Class cntHaedPanel
    Inherits UserControl

    ''' <summary>0 title, 1 menu name, 2 version, 3..8 captions and values, 11 printer</summary>
    Public mcntHP_NAME(11) As String

    Public Sub mcntHP_Init()
    End Sub

    Public Sub mcntHP_Disp()
    End Sub
End Class
