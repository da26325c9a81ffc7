''' <summary>F5 表示, F6 即印字 and F7 ＰＤＦ: the report on the sample data at 2026/12/10.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Starts the program at 2026/12/10 (下代表示 0 when blnNoCost), visits every selection button
    ''' as a user tabbing through does (the host loads the lists then), runs steps, ends with F1.
    ''' </summary>
    Private Shared Sub Start(ByVal steps As Action(Of Frmプリント範囲), Optional ByVal blnNoCost As Boolean = False)
        ' The settings edit comes after ResetProgram, so this start differs from a plain one only
        ' in the 下代表示 value.
        ResetProgram()
        If blnNoCost Then
            Dim enc = Text.Encoding.GetEncoding("Shift_JIS")
            ' The file is read and written in Shift_JIS so the Japanese tag matches and the rest
            ' keeps its encoding. Replace acts only on the exact text "<Xml下代表示>1<"; if that text
            ' is absent, the file is written back unchanged.
            File.WriteAllText(SETTINGS, File.ReadAllText(SETTINGS, enc).Replace("<Xml下代表示>1<", "<Xml下代表示>0<"), enc)
        End If
        RunAt1210(steps)
    End Sub

    ''' <summary>
    ''' F5, then the preview window's document as pages of rows: the texts at one height, left to
    ''' right, trimmed and joined by "|". The preview is closed; fails when it never showed.
    ''' </summary>
    Private Shared Function Preview(Optional ByVal blnNoCost As Boolean = False, Optional ByVal blnBrand As Boolean = False) As List(Of String())
        ' doc stays Nothing unless the handler meets the preview window, and the Check after Start
        ' turns that into a failure.
        Dim doc As DataDynamics.ActiveReports.SectionDocument = Nothing
        Start(Sub(dlg)
                  ' The handler returns False for any window that is not mFrmRptPrint, leaving it
                  ' unclaimed. It closes the preview only after it has taken the document.
                  OnWindow = Function(frm)
                                 Dim frmRpt = TryCast(frm, mFrmRptPrint)
                                 If frmRpt Is Nothing Then Return False
                                 ' The document is kept only when the viewer shows the very object
                                 ' the report produced. A viewer showing anything else leaves doc
                                 ' Nothing.
                                 If frmRpt.mViewer.Document Is frmRpt.mrptOut.Document Then doc = frmRpt.mViewer.Document
                                 frm.Close()
                                 Return True
                             End Function
                  ' rbn1_2 is set before F5, so True gives the ブランド別 layout and False keeps the
                  ' アイテム one.
                  dlg.rbn1_2.Checked = blnBrand
                  PressKey(dlg, Keys.F5)
              End Sub, blnNoCost)
        Check(doc IsNot Nothing, "the preview window showing the report")
        ' Text items are grouped by Y rounded to two decimals, so items at nearly the same height
        ' form one row. Rows run top to bottom and cells left to right. For example, the cells
        ' "101", "紳士服", "数量", "8" at one height become "101|紳士服|数量|8|…".
        Return doc.Pages.Select(Function(pg) pg.Items.Where(Function(i) i.Kind = "Text").GroupBy(Function(i) Math.Round(i.Y, 2)).OrderBy(Function(g) g.Key).
            Select(Function(g) String.Join("|", g.OrderBy(Function(i) i.X).Select(Function(i) i.Text.Trim()))).ToArray()).ToList()
    End Function

    ''' <summary>Row intOff (0 数量, 1 原価, 2 売価) of the block that starts with strHead on page intPage.</summary>
    Private Shared Function Row(ByVal pages As List(Of String()), ByVal intPage As Integer, ByVal strHead As String, ByVal intOff As Integer) As String
        Dim rows = pages(intPage)
        ' The head must be followed by "|", so "10" matches the maker row "10|山川アパレル|…" and not
        ' "101|紳士服|…". The first match on the page wins.
        Dim intAt = Array.FindIndex(rows, Function(r) r.StartsWith(strHead & "|"))
        Check(intAt >= 0, strHead & " on page " & (intPage + 1))
        ' intOff counts rows below the head row. An offset past the page's last row throws instead
        ' of failing a Check.
        Return rows(intAt + intOff)
    End Function

    Public Sub TestF5PreviewHoldsTheFigures()
        Dim pages = Preview()
        ' pages is 0-based, so pages(1) below is the second store's page.
        Same(3, pages.Count, "pages: store 1, store 2, 全店合計")
        Same("在  庫  報  告  書|PGMID :|SK5022|版 :|" & gstrVER, pages(0)(0), "title line")
        Same("SEQ :|1|頁 :|2|/|3", pages(1)(2), "sequence, page x of y")
        Same("店舗 :|2|駅前店", pages(1)(3), "store")
        Same("ｱｲﾃﾑ|ｱｲﾃﾑ名称|前回棚卸在庫|仕入|移動・振替|原価率|売上|帳簿在庫", pages(1)(9), "column headings")
        ' The quantity columns keep 帳簿 = 前回 + 仕入 + 移動 − 売上. Here 8 + 4 − 2 − 6 = 4.
        Same("101|紳士服|数量|8|4|-2|6|4", Row(pages, 1, "101", 0), "a 部門 line")
    End Sub

    Public Sub TestF6PrintsToThePrintFolderAndTheChosenPrinter()
        Dim strDir = Path.Combine(APP, "PRINT")
        ' This counts PDFs named "<printer>_*.pdf" in the PRINT folder, giving 0 when the folder
        ' does not exist.
        Dim jobs = Function(strPrn As String) If(Directory.Exists(strDir), Directory.GetFiles(strDir, strPrn & "_*.pdf").Length, 0)
        ' The counts are taken before the run, so each assertion expects exactly one new file
        ' whatever earlier runs left behind.
        Dim intDefault = jobs("default"), intNamed = jobs("T4PRN")
        Dim lstMsg As New List(Of String)
        Dim strLast As String = Nothing
        Start(Sub(dlg)
                  ' The message panel is taken as the first Fixed3D label in CntFP. Recording
                  ' every text change lets the order of messages 24 and 25 be checked.
                  Dim lbl = dlg.CntFP.Controls.OfType(Of Label)().First(Function(l) l.BorderStyle = BorderStyle.Fixed3D)
                  AddHandler lbl.TextChanged, Sub() lstMsg.Add(lbl.Text)
                  PressKey(dlg, Keys.F6)
                  ' strLast is read right after the first F6, so the check at the end concerns the
                  ' first job's final message.
                  strLast = lbl.Text
                  ' Only the second job is sent with gstrPrinterNm set to "T4PRN". The first job
                  ' is counted under the "default" prefix.
                  gstrPrinterNm = "T4PRN"
                  PressKey(dlg, Keys.F6)
              End Sub)
        Same(intDefault + 1, jobs("default"), "a job for the default printer")
        Same(intNamed + 1, jobs("T4PRN"), "a job for gstrPrinterNm")
        Dim int24 = lstMsg.IndexOf(Msg(24))
        ' IndexOf returns the first occurrence. If message 25 never appeared, its index is −1 and
        ' the check fails.
        Check(int24 >= 0 AndAlso int24 < lstMsg.IndexOf(Msg(25)), "message 24, then 25")
        Same(Msg(25), strLast, "message 25 left in the panel")
    End Sub

    Public Sub TestF7WritesThePdfAndRefusesCancelAndOtherNames()
        Dim strPdf = Path.Combine(Path.GetTempPath(), "t4-sk5022.pdf")
        Dim strTxt = Path.ChangeExtension(strPdf, "txt")
        ' Both files are deleted first, so the existence checks reflect this run only.
        File.Delete(strPdf) : File.Delete(strTxt)
        Dim strMsg(1) As String
        Start(Sub(dlg)
                  FileAnswer = strPdf
                  PressKey(dlg, Keys.F7)
                  ' The second F7 is answered with Nothing, which the check on strMsg(0) expects
                  ' to be treated as a cancel.
                  FileAnswer = Nothing
                  PressKey(dlg, Keys.F7)
                  ' Each message is read straight after its F7, before the next press can
                  ' overwrite it.
                  strMsg(0) = dlg.CntFP.mcntFPstrMsg
                  FileAnswer = strTxt
                  PressKey(dlg, Keys.F7)
                  strMsg(1) = dlg.CntFP.mcntFPstrMsg
              End Sub)
        Same(Msg(21), strMsg(0), "cancelled")
        Same(Msg(23), strMsg(1), "a name without .pdf")
        Check(Not File.Exists(strTxt), "nothing written under that name")
        ' The trailing "-" makes pdftotext write to standard output. Reading to the end before
        ' WaitForExit keeps a full pipe from blocking the process.
        Dim prc = Process.Start(New ProcessStartInfo("pdftotext", strPdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strText = prc.StandardOutput.ReadToEnd()
        prc.WaitForExit()
        File.Delete(strPdf)
        ' "15,300" is store 1's purchase cost and "57.74" the 分類 1 rate worked out in
        ' TestCostRatesOfSubtotalAndStoreTotal.
        For Each strWant In {"本店", "駅前店", "服飾雑貨", "全店合計", "15,300", "57.74"}
            Check(strText.Contains(strWant), strWant & " in the PDF")
        Next
    End Sub

    Public Sub TestGroupBreaksAndSums()
        Dim pages = Preview()
        ' Each quantity row is cut just before "|数量|", leaving its head cells. A subtotal row
        ' leaves "分類小計|1|" with an empty cell, hence the "||" in the expected text.
        Same("101|紳士服|102|婦人服|分類小計|1||201|服飾雑貨|分類小計|2||店舗合計",
             String.Join("|", pages(0).Where(Function(r) r.Contains("|数量|")).Select(Function(r) r.Remove(r.IndexOf("|数量|")))), "store 1: a 分類小計 after each 分類, then the store total")
        ' 分類小計 1 = 部門 101 + 102, the store total = both 分類 (columns 前回, 仕入, 移動, 売上, 帳簿).
        Same("分類小計|1||数量|34|28|1|23|40", Row(pages, 0, "分類小計|1", 0), "分類小計 quantities")
        ' Offset 2 is the 売価 row. Here 26,000 + 26,500 + 500 − 19,000 = 34,000.
        Same("売価|26,000|26,500|500|19,000|34,000", Row(pages, 0, "分類小計|1", 2), "分類小計 retail")
        Same("店舗合計|数量|40|32|1|27|46", Row(pages, 0, "店舗合計", 0), "store total quantities")
        Same("売価|38,000|34,500|500|27,000|46,000", Row(pages, 0, "店舗合計", 2), "store total retail")
        ' pages(2) is the 全店合計 part, whose store row carries an empty code cell.
        Same("店舗 :||全店合計", pages(2)(3), "the 全店合計 part: no store code")
        ' Store 1's 101 row (14|19|1|11|23) plus store 2's (8|4|−2|6|4) gives 22|23|−1|17|27.
        Same("101|紳士服|数量|22|23|-1|17|27", Row(pages, 2, "101", 0), "全店合計 line = both stores' 101")
        Same("店舗合計|数量|66|44|1|45|66", Row(pages, 2, "店舗合計", 0), "全店合計 total = both stores")
    End Sub

    Public Sub TestCostRatesOfSubtotalAndStoreTotal()
        ' Purchase cost / retail (three purchase kinds added) by hand from sample.sql, month 202612:
        ' store 1 分類 1 (7,800 + 4,800 + 2,700) / (13,000 + 9,000 + 4,500) = 57.74; store 1
        ' (15,300 + 4,800) / (26,500 + 8,000) = 58.26; all stores 分類 1 19,500 / 33,500 = 58.21,
        ' all 26,700 / 45,500 = 58.68. A total that also took the next fetched row is off.
        Dim pages = Preview()
        ' In the 原価 row, field 0 is the label, fields 1–3 are 前回, 仕入 and 移動, and field 4 is the
        ' 原価率.
        Dim rate = Function(intPage As Integer, strHead As String) Row(pages, intPage, strHead, 1).Split("|"c)(4)
        ' 15,300 / 26,500 = 0.57736, shown to two decimals as 57.74.
        Same("57.74", rate(0, "分類小計|1"), "store 1 分類小計 1")
        Same("58.26", rate(0, "店舗合計"), "store 1 total")
        Same("58.21", rate(2, "分類小計|1"), "全店合計 分類小計 1")
        Same("58.68", rate(2, "店舗合計"), "全店合計 total")
    End Sub

    Public Sub TestNoCostLayoutWhen下代表示0()
        Dim pages = Preview(True)
        ' With Or, both Contains calls run on every row. No "%" anywhere means no rate column at
        ' all.
        Check(Not pages.Any(Function(p) p.Any(Function(r) r.Contains("原価") Or r.Contains("%"))), "no 原価 row, 原価率 heading or rate")
        Same("101|紳士服|数量|14|19|1|11|23", Row(pages, 0, "101", 0), "quantity row")
        ' Without the 原価 row, offset 1 is already the 売価 row.
        Same("売価|16,000|22,000|500|13,000|25,500", Row(pages, 0, "101", 1), "the money row reads 売価")
        ' Offset 2 now lands on the next 部門, which proves there is a single money row.
        Check(Row(pages, 0, "101", 2).StartsWith("102|"), "one money row only")
        Same("売価|26,000|26,500|500|19,000|34,000", Row(pages, 0, "分類小計|1", 1), "分類小計 in retail")
        Same("売価|38,000|34,500|500|27,000|46,000", Row(pages, 0, "店舗合計", 1), "store total in retail")
    End Sub

    Public Sub TestBrandLayoutHasMakerLinesAndNoSubtotal()
        Dim pages = Preview(blnBrand:=True)
        Check(Not pages.Any(Function(p) p.Any(Function(r) r.Contains("分類小計"))), "no 分類小計 for makers")
        Same("ﾌﾞﾗﾝﾄﾞ|ﾌﾞﾗﾝﾄﾞ名称|前回棚卸在庫|仕入|移動・振替|原価率|売上|帳簿在庫", pages(0)(9), "maker headings")
        Same("10|山川アパレル|数量|30|22|2|19|35", Row(pages, 0, "10", 0), "a maker line")
        ' The store total matches the アイテム layout's, since grouping by maker does not change the
        ' sums.
        Same("店舗合計|数量|40|32|1|27|46", Row(pages, 0, "店舗合計", 0), "store total")
    End Sub

    Public Sub TestSearchConditionLines()
        ' Rows 5 to 9 of page 1 hold the search conditions. The 集計単位 text carries its own " / ",
        ' which joins with the next condition.
        Same("店舗コード:|自由選択|集計単位　　  アイテム別 / 対象日付:|2026/12/10 / アイテム:|自由選択 / ブランド:|自由選択 / シーズン:|自由選択",
             String.Join(" / ", Preview()(0).Skip(4).Take(5)), "search conditions in definition order, 集計単位")
    End Sub
End Class
