''' <summary>
''' Runs RptSK5022_Out when shown: gintPrintType 1 preview, 2 print, 3 PDF. The host creates this form
''' before the data exists, so the report is built in Load.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Public mViewer As New DataDynamics.ActiveReports.Viewer
    Public mrptOut As RptSK5022_Out

    ''' <summary>
    ''' Builds and runs the report on gdtbMain (one more print sequence number), then previews it
    ''' (the form stays open, maximized, until the user closes it), prints it to gstrPrinterNm
    ''' (empty: the default printer) or writes the PDF file chosen.
    ''' </summary>
    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        gcntFP = gFrmプリント範囲.CntFP
        gobjCommDB.mintPrintSEQ_999 = gobjCommDB.mintPrintSEQ_999 Mod 999 + 1
        mrptOut = New RptSK5022_Out
        mrptOut.Run()

        Select Case gintPrintType
            Case 1
                Me.Text = gstrPGMID & " " & gHeaderTitle
                Me.Bounds = Screen.PrimaryScreen.WorkingArea
                Me.WindowState = FormWindowState.Maximized
                mViewer.Dock = DockStyle.Fill
                Me.Controls.Add(mViewer)
                mViewer.Document = mrptOut.Document
            Case 2
                mrptOut.Document.Print(gstrPrinterNm)
            Case 3
                mrptOut.Document.ExportPdf(gobjCommDB.mstrCSV_Write_File_Name)
        End Select
    End Sub

    ''' <summary>
    ''' Print and PDF end the dialog once it is up, through its DialogResult: under Mono, Close is
    ''' ignored here after a file dialog, and closing it in Load breaks ShowDialog.
    ''' </summary>
    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If gintPrintType <> 1 Then Me.DialogResult = DialogResult.OK
    End Sub
End Class
