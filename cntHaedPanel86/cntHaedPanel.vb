''' <summary>
''' The header panel: title, menu name, version, store, terminal and staff captions, printer.
''' </summary>
Public Class cntHaedPanel
    Inherits UserControl

    ''' <summary>0 title, 1 menu name, 2 version, 3..8 captions and values, 11 printer</summary>
    Public mcntHP_NAME(11) As String

    ''' <summary>The label of each slot; 9 and 10 have none.</summary>
    Private mlblName(11) As Label

    Public Sub New()
        Size = New Size(1000, 70)
        Dock = DockStyle.Top
        subLabel_Add(0, 200, 8, 540, 40, AnchorStyles.Left Or AnchorStyles.Right, ContentAlignment.MiddleCenter)
        mlblName(0).Font = New Font(Font.FontFamily, 18, FontStyle.Bold)
        subLabel_Add(1, 6, 6, 190, 20, AnchorStyles.Left, ContentAlignment.MiddleLeft)
        subLabel_Add(2, 6, 28, 190, 20, AnchorStyles.Left, ContentAlignment.MiddleLeft)
        For intI As Integer = 0 To 2
            subLabel_Add(3 + intI * 2, 745, 2 + intI * 17, 90, 17, AnchorStyles.Right, ContentAlignment.MiddleRight)
            subLabel_Add(4 + intI * 2, 835, 2 + intI * 17, 160, 17, AnchorStyles.Right, ContentAlignment.MiddleLeft)
        Next
        subLabel_Add(11, 700, 53, 295, 15, AnchorStyles.Right, ContentAlignment.MiddleRight)
        mlblName(11).Font = New Font(Font.FontFamily, 8)
        mcntHP_Init()
    End Sub

    Private Sub subLabel_Add(ByVal intNo As Integer, ByVal intX As Integer, ByVal intY As Integer, ByVal intW As Integer,
                             ByVal intH As Integer, ByVal anc As AnchorStyles, ByVal aln As ContentAlignment)
        mlblName(intNo) = New Label
        mlblName(intNo).SetBounds(intX, intY, intW, intH)
        mlblName(intNo).Anchor = anc Or AnchorStyles.Top
        mlblName(intNo).TextAlign = aln
        Controls.Add(mlblName(intNo))
    End Sub

    ''' <summary>Clears every slot.</summary>
    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
        mcntHP_Disp()
    End Sub

    ''' <summary>Puts the current texts on the labels.</summary>
    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            If mlblName(intI) IsNot Nothing Then mlblName(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class
