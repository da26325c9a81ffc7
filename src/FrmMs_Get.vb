Imports System.Data.OracleClient

''' <summary>
''' Staff search list used by Shift+F1 (key 13). Each showing reloads the staff master of
''' gintIni会社; 選択 (double-click, Enter) puts the picked code in mlngCD and returns OK,
''' キャンセル (Esc) returns Cancel and leaves mlngCD as it was.
''' </summary>
Public Class FrmMs_Get
    Inherits Form

    Public mcnnMate As OracleConnection
    Public mlngCD As Long

    Dim WithEvents lvw担当者 As New ListView
    Dim WithEvents btn選択 As New Button
    Dim btnキャンセル As New Button

    Public Sub New()
        Me.Text = "担当者検索"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 340)

        lvw担当者.View = View.Details
        lvw担当者.FullRowSelect = True
        lvw担当者.MultiSelect = False
        lvw担当者.HideSelection = False
        lvw担当者.Columns.Add("コード", 80)
        lvw担当者.Columns.Add("名称", 250)
        lvw担当者.SetBounds(12, 12, 336, 274)

        btn選択.Text = "選択"
        btn選択.SetBounds(158, 298, 90, 28)
        btnキャンセル.Text = "キャンセル"
        btnキャンセル.DialogResult = DialogResult.Cancel
        btnキャンセル.SetBounds(258, 298, 90, 28)

        Me.Controls.AddRange(New Control() {lvw担当者, btn選択, btnキャンセル})
        Me.AcceptButton = btn選択
        Me.CancelButton = btnキャンセル
    End Sub

    ''' <summary>Load and Shown come only once for a form that is shown again, so the list reloads here.</summary>
    Private Sub FrmMs_Get_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then Exit Sub

        Dim dtb As New DataTable
        Dim cmd As New OracleCommand("SELECT CD, NM FROM TANTO WHERE KAISYA = :KAISYA ORDER BY CD", mcnnMate)
        cmd.Parameters.AddWithValue(":KAISYA", gintIni会社)
        Dim adp As New OracleDataAdapter(cmd)
        adp.Fill(dtb)
        cmd.Dispose()

        lvw担当者.Items.Clear()
        For Each row As DataRow In dtb.Rows
            lvw担当者.Items.Add(New ListViewItem(New String() {row("CD").ToString, row("NM").ToString}))
        Next
        If lvw担当者.Items.Count > 0 Then
            lvw担当者.Items(0).Selected = True
            lvw担当者.Items(0).Focused = True
        End If
        lvw担当者.Focus()
    End Sub

    Private Sub btn選択_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn選択.Click
        If lvw担当者.SelectedItems.Count = 0 Then Exit Sub
        mlngCD = CLng(lvw担当者.SelectedItems(0).Text)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub lvw担当者_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvw担当者.DoubleClick
        btn選択_Click(sender, e)
    End Sub
End Class
