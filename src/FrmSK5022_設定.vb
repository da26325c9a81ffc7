Imports System.Drawing.Printing

''' <summary>
''' Settings (Shift+F5): the report printer. OK stores the choice in gstrPrinterNm, in the definition
''' file's Xmlプリンター and in header slot 11; キャンセル changes nothing.
''' </summary>
Public Class FrmSK5022_設定
    Inherits Form

    Dim lblプリンター As New Label
    Dim cboプリンター As New ComboBox
    Dim WithEvents btnOK As New Button
    Dim btnキャンセル As New Button

    Public Sub New()
        Me.Text = "設定"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(400, 100)

        lblプリンター.Text = "プリンター"
        lblプリンター.SetBounds(12, 18, 80, 20)

        cboプリンター.DropDownStyle = ComboBoxStyle.DropDown
        cboプリンター.SetBounds(96, 15, 290, 20)

        btnOK.Text = "OK"
        btnOK.SetBounds(196, 60, 90, 28)
        btnキャンセル.Text = "キャンセル"
        btnキャンセル.DialogResult = DialogResult.Cancel
        btnキャンセル.SetBounds(296, 60, 90, 28)

        Me.Controls.AddRange(New Control() {lblプリンター, cboプリンター, btnOK, btnキャンセル})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnキャンセル
    End Sub

    ''' <summary>Lists the installed printers (none under Mono without CUPS) and shows the one in force.</summary>
    Private Sub FrmSK5022_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        For Each strPrinter As String In PrinterSettings.InstalledPrinters
            cboプリンター.Items.Add(strPrinter)
        Next
        cboプリンター.Text = gstrPrinterNm
    End Sub

    ''' <summary>The definition file is read and written back in Shift_JIS, as the host does.</summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmSK5022.XmlData))
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim udtXml As mFrmSK5022.XmlData

        gstrPrinterNm = cboプリンター.Text.Trim

        Dim reader As New System.IO.StreamReader(strFile, Shift_JIS)
        udtXml = CType(serializer.Deserialize(reader), mFrmSK5022.XmlData)
        reader.Close()

        udtXml.Xmlプリンター = gstrPrinterNm

        Dim writer As New System.IO.StreamWriter(strFile, False, Shift_JIS)
        serializer.Serialize(writer, udtXml)
        writer.Close()

        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()

        Me.DialogResult = DialogResult.OK
    End Sub
End Class
