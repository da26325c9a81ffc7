''' <summary>F8 ＣＳＶ and the aggregation, seeding and selection lists behind it.</summary>
Public Class CsvTests
    Private ReadOnly CSV As String = Path.Combine(Path.GetTempPath(), "t3-sk5022.csv")

    ''' <summary>
    ''' Starts the program at 2026/12/10 with FileAnswer CSV, visits every selection button as a user
    ''' tabbing through does (the host loads the 部門, メーカー and 季節 lists on that first visit), runs
    ''' steps and ends with F1.
    ''' </summary>
    Private Sub Start(ByVal steps As Action(Of Frmプリント範囲))
        ResetProgram()
        File.Delete(CSV)
        FileAnswer = CSV
        RunAt1210(steps)
    End Sub

    ''' <summary>The lines of the CSV file (Shift_JIS, each ending CrLf), and the file removed; none when none was written.</summary>
    Private Function Lines() As String()
        If Not File.Exists(CSV) Then Return New String() {}
        Dim str = Text.Encoding.GetEncoding("Shift_JIS").GetString(File.ReadAllBytes(CSV))
        File.Delete(CSV)
        Check(str.EndsWith(vbCrLf), "lines ending CrLf")
        Return str.Remove(str.Length - 2).Split({vbCrLf}, StringSplitOptions.None)
    End Function

    ''' <summary>Store, its name, code and its name of each data line, joined by "|".</summary>
    Private Shared Function Keys4(ByVal strLines() As String) As String
        Return String.Join("|", strLines.Skip(2).Select(Function(l) String.Join(",", l.Split(","c).Take(4))))
    End Function

    Private Shared Function Line(ByVal strLines() As String, ByVal strKey As String) As String
        Return strLines.First(Function(l) l.StartsWith(strKey & ","))
    End Function

    Public Sub TestF8WritesStoreAndTotalLines()
        Dim strLines() As String = Nothing
        Start(Sub(dlg)
                  PressKey(dlg, Keys.F8)
                  strLines = Lines()
                  Same(Msg(27), dlg.CntFP.mcntFPstrMsg, "message in the F-key panel")
              End Sub)
                Same("在庫報告書(SK5022)", strLines(0), "head line")
        Check(strLines(1).StartsWith("店舗,店舗名称,ｱｲﾃﾑ,ｱｲﾃﾑ名称,前回棚卸在庫（数量) ,仕入（数量) ,") And strLines(1).Contains("仕入（原価) ,"), "heading line")
        Same("1,本店,101,紳士服|1,本店,102,婦人服|1,本店,201,服飾雑貨|2,駅前店,101,紳士服|2,駅前店,102,婦人服|2,駅前店,201,服飾雑貨|,店舗合計,101,紳士服|,店舗合計,102,婦人服|,店舗合計,201,服飾雑貨", Keys4(strLines), "one line per store and 部門, 店舗合計 last")
        ' Store 1 / 101 = its two 202612 rows (its 202611 row of 900 never counts), 店舗合計 / 102 = both
        ' stores' rows: opening, purchases (B + normal + N), transfers, sales (normal + N), book stock =
        ' opening + purchases + transfers - sales; as quantity, cost, retail; cost rate = purchase cost /
        ' purchase retail.
        Same("1,本店,101,紳士服,14,19,1,11,23,9200,12600,400,7400,14800,16000,22000,500,57,13000,25500,", Line(strLines, "1,本店,101"), "store 1 / 101")
        Same(",店舗合計,102,婦人服,35,15,1,20,31,10500,4500,300,6000,9300,17500,7500,500,60,10000,15500,", Line(strLines, ",店舗合計,102"), "店舗合計 / 102")
    End Sub

    Public Sub TestMonthFollowsClosingDay()
        Start(Sub(dlg)
                  ' 店舗合計 alone: no master rows are seeded, so only found data makes lines.
                  dlg.chk1_1.Checked = False
                  dlg.txt日付From.Text = "2026/12/20"
                  PressKey(dlg, Keys.F8)
                  Same(",店舗合計,101,紳士服|,店舗合計,102,婦人服|,店舗合計,201,服飾雑貨", Keys4(Lines()), "the closing day itself reads 202612")
                  dlg.txt日付From.Text = "2026/12/21"
                  PressKey(dlg, Keys.F8)
                  Check(Lines().Length = 0, "nothing written for 202701")
              End Sub)
        Same(Msg(15), Messages.Single(), "nothing found")
    End Sub

    Public Sub TestBrandGroupsByMaker()
        Start(Sub(dlg)
                  dlg.rbn1_2.Checked = True
                  PressKey(dlg, Keys.F8)
                  Dim strLines = Lines()
                  Check(strLines(1).StartsWith("店舗,店舗名称,ﾌﾞﾗﾝﾄﾞ,ﾌﾞﾗﾝﾄﾞ名称,"), "maker heading")
                  Same("1,本店,10,山川アパレル|1,本店,20,海野商事|2,駅前店,10,山川アパレル|2,駅前店,20,海野商事|,店舗合計,10,山川アパレル|,店舗合計,20,海野商事", Keys4(strLines), "maker lines")
                  Check(Line(strLines, ",店舗合計,10").StartsWith(",店舗合計,10,山川アパレル,41,28,1,29,41,"), "maker 10 over both stores")
                  ' 店舗合計 alone: the lines come from the data, their names from the maker master.
                  dlg.chk1_1.Checked = False
                  PressKey(dlg, Keys.F8)
                  Same(",店舗合計,10,山川アパレル|,店舗合計,20,海野商事", Keys4(Lines()), "maker lines not seeded")
              End Sub)
    End Sub

    Public Sub TestSelectionListsFilter()
        Start(Sub(dlg)
                  dlg.gFrm店舗選択.mudtTENPO_SET(1).blnTSEL = False
                  dlg.gFrm季節選択.mudtKISETU_SET(1).blnSEL = False
                  PressKey(dlg, Keys.F8)
                  Dim strLines = Lines()
                  Same("1,本店,101,紳士服|1,本店,102,婦人服|1,本店,201,服飾雑貨|,店舗合計,101,紳士服|,店舗合計,102,婦人服|,店舗合計,201,服飾雑貨", Keys4(strLines), "store 2 gone")
                  Check(Line(strLines, "1,本店,102").StartsWith("1,本店,102,婦人服,0,0,0,0,0,0,"), "season 2's only store 1 / 102 row gone")
                  Check(Line(strLines, ",店舗合計,101").StartsWith(",店舗合計,101,紳士服,10,13,2,7,18,"), "total of 101 = store 1, season 1")
                  ' Nothing ticked in a free list: no master rows and no data.
                  For intI = 0 To dlg.gFrm部門選択.mintBumon_Max - 1
                      dlg.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = False
                  Next
                  PressKey(dlg, Keys.F8)
                  Check(Lines().Length = 0, "nothing written with no 部門 ticked")
              End Sub)
        Same(Msg(15), Messages.Single(), "nothing found")
    End Sub

    Public Sub TestNoCostColumnsWhen下代表示Is0()
        Dim strLines() As String = Nothing
        Start(Sub(dlg)
                  gintIni下代表示 = 0
                  PressKey(dlg, Keys.F8)
                  strLines = Lines()
              End Sub)
        Check(Not strLines(1).Contains("原価)"), "no cost headings")
        Same("1,本店,101,紳士服,14,19,1,11,23,16000,22000,500,57,13000,25500,", Line(strLines, "1,本店,101"), "no cost figures")
    End Sub

    Public Sub TestRefusalsInTheKeyPanel()
        Start(Sub(dlg)
                  dlg.chk1_1.Checked = False
                  dlg.chk1_2.Checked = False
                  PressKey(dlg, Keys.F8)
                  Same(Msg(17), dlg.CntFP.mcntFPstrMsg, "neither store box")
                  dlg.chk1_2.Checked = True
                  FileAnswer = Nothing
                  PressKey(dlg, Keys.F8)
                  Same(Msg(21), dlg.CntFP.mcntFPstrMsg, "file dialog cancelled")
                  FileAnswer = Path.ChangeExtension(CSV, ".txt")
                  File.Delete(FileAnswer)
                  PressKey(dlg, Keys.F8)
                  Same(Msg(22), dlg.CntFP.mcntFPstrMsg, "not a .csv name")
                  Check(Not File.Exists(FileAnswer) And Lines().Length = 0, "nothing written")
              End Sub)
    End Sub

    Public Sub TestCancelledAggregation()
        Start(Sub(dlg)
                  ' 中止 while the aggregation dialog is being shown, before its run starts.
                  AddHandler gFrm集計明細.Shown, Sub() gFrm集計明細.btn中止.PerformClick()
                  PressKey(dlg, Keys.F8)
                  Check(Lines().Length = 0, "nothing written")
              End Sub)
        Same(Msg(3), Messages.Single(), "cancelled")
    End Sub
End Class
