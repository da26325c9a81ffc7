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

    Private mbtnKey(11) As Button
    Private mlblMsg As New Label
    Private mpgbBar As New ProgressBar
    Private WithEvents mtmrShift As New Timer
    ''' <summary>0 while keys 1..12 are shown, 12 while keys 13..24 are shown.</summary>
    Private mintShift As Integer

    Public Sub New()
        SuspendLayout()
        For intI As Integer = 0 To 11
            mbtnKey(intI) = New Button
            mbtnKey(intI).Tag = intI + 1
            AddHandler mbtnKey(intI).Click, AddressOf subKey_Click
            Controls.Add(mbtnKey(intI))
        Next
        mlblMsg.BorderStyle = BorderStyle.Fixed3D
        mlblMsg.TextAlign = ContentAlignment.MiddleLeft
        Controls.Add(mlblMsg)
        Controls.Add(mpgbBar)
        Size = New Size(1000, 90)
        Dock = DockStyle.Bottom
        ResumeLayout()
        mcntFP_Init()
        cntsubFP_Disp(1)
        mtmrShift.Interval = 100
        mtmrShift.Start()
    End Sub

    ''' <summary>Clears every key, the message and the progress bar values.</summary>
    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    ''' <summary>1 redraw the keys, 5 show the message, 6 show the progress bar.</summary>
    Public Sub cntsubFP_Disp(ByVal intNo As Integer)
        Select Case intNo
            Case 1
                For intI As Integer = 1 To 12
                    Dim intKey As Integer = intI + mintShift
                    With mbtnKey(intI - 1)
                        .Enabled = mcntFPintF_FUNC(intKey)
                        If .Enabled Then
                            .Text = mcntFPstrL_NAME(intKey) & vbCrLf & mcntFPstrB_NAME(intKey)
                            .BackColor = mcntFPcolBColor(intKey)
                            .ForeColor = mcntFPcolFColor(intKey)
                        Else
                            .Text = ""
                            .BackColor = SystemColors.Control
                        End If
                    End With
                Next
                Update()
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                mlblMsg.Refresh()
            Case 6
                mpgbBar.Maximum = mcntFPintPbar(0)
                mpgbBar.Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mcntFPintPbar(0)))
                mpgbBar.Refresh()
        End Select
    End Sub

    ''' <summary>Buttons across the top, the message and the progress bar below them.</summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim intW As Integer = (ClientSize.Width - 4) \ 12
        For intI As Integer = 0 To 11
            mbtnKey(intI).SetBounds(2 + intI * intW, 2, intW - 2, 52)
        Next
        mlblMsg.SetBounds(2, 58, intW * 9 - 2, 28)
        mpgbBar.SetBounds(2 + intW * 9, 60, intW * 3 - 2, 24)
    End Sub

    ''' <summary>Shows the other layer when Shift is pressed or released.</summary>
    Private Sub mtmrShift_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmrShift.Tick
        Dim intShift As Integer = If((Control.ModifierKeys And Keys.Shift) = Keys.Shift, 12, 0)
        If intShift <> mintShift Then
            mintShift = intShift
            cntsubFP_Disp(1)
        End If
    End Sub

    Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FkeyClick(CInt(CType(sender, Button).Tag) + mintShift)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then mtmrShift.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
