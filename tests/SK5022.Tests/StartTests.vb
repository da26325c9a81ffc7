Imports System.Xml

''' <summary>Start, the dialog built from the definitions, F1 and the settings write-back.</summary>
Public Class StartTests

    Private Shared Function SettingValue(ByVal strName As String) As String
        Dim doc As New XmlDocument
        doc.Load(SETTINGS)
        ' This is the same lookup as XmlValue, fixed to the settings file.
        Return doc.DocumentElement(strName).InnerText
    End Function

    Public Sub TestFirstStartWritesDefinitionsAndBuildsDialog()
        ResetProgram()
        RunProgram(Sub(dlg)
                       ' After ResetProgram, the definition file only exists if this start wrote
                       ' it.
                       Check(File.Exists(DEFINITION), "the definition file written at the first start")
                       Same("在  庫  報  告  書", dlg.CntHP.mcntHP_NAME(0), "title")
                       Same(gstrVER, dlg.CntHP.mcntHP_NAME(2), "version")
                       Same("00001", dlg.CntHP.mcntHP_NAME(8), "staff")
                       Same("表示", dlg.CntFP.mcntFPstrB_NAME(5), "F5")
                       Same("設定", dlg.CntFP.mcntFPstrB_NAME(17), "Shift+F5")
                       ' And, unlike AndAlso, evaluates every Fkey call.
                       Check(dlg.Fkey(1) And dlg.Fkey(8) And dlg.Fkey(13) And Not dlg.Fkey(2), "keys")
                       Same(Format(DateTime.Today, "yyyy/MM/dd"), dlg.txt日付From.Text, "対象日付")
                       Check(dlg.txt日付From.Visible And Not dlg.txt日付To.Visible And Not dlg.txt店舗From.Visible, "date box alone, store as a selection")
                       Check(dlg.chk1_1.Checked And dlg.chk1_2.Checked And dlg.rbn1_1.Checked And Not dlg.rbn1_2.Checked, "ticked defaults")
                       Same("ブランド別", dlg.rbn1_2.Text, "second radio")
                       ' Two stores are listed, and store 1's selection flag is checked next.
                       Same(2, dlg.gFrm店舗選択.mintTenpo_Max, "stores listed")
                       Check(dlg.gFrm店舗選択.mudtTENPO_SET(1).blnTSEL, "stores ticked")
                       PressKey(dlg, Keys.F1)
                   End Sub)
        ' A later start reads the file: a caption changed in it shows.
        File.WriteAllText(DEFINITION, File.ReadAllText(DEFINITION, Text.Encoding.GetEncoding("Shift_JIS")).Replace("対象日付", "基準日"), Text.Encoding.GetEncoding("Shift_JIS"))
        ResetProgram(True)
        RunProgram(Sub(dlg)
                       Same("基準日*:     ", gudt項目Data(3).mstrName, "caption read from the file")
                       PressKey(dlg, Keys.F1)
                   End Sub)
    End Sub

    Public Sub TestF1WritesStaffAndCsvFolderBack()
        ResetProgram()
        RunProgram(Sub(dlg)
                       ' 42 is expected back as "00042", the five-digit form.
                       dlg.glngIni担当者 = 42
                       gstrIniCSV_WRITE_PATHLast = "/tmp/last"
                       PressKey(dlg, Keys.F1)
                   End Sub)
        Same("00042", SettingValue("Xml担当者"), "staff code written back")
        Same("/tmp/last", SettingValue("XmlCSV_WRITE_PATHLast"), "last CSV folder written back")
    End Sub

    Public Sub TestEntryCheckSetsAndClearsError()
        ResetProgram()
        RunProgram(Sub(dlg)
                       dlg.txt日付From.Focus()
                       ' Month 13 is invalid. Moving focus away from the box is what triggers the
                       ' check.
                       dlg.txt日付From.Text = "20261340"
                       dlg.rbn1_1.Focus()
                       Check(dlg.mblnERR_On, "a wrong date sets the error")
                       ' FncGET_MSG loads message 11 into mstrMsg_1, which the panel text is
                       ' compared against.
                       gobjCommDB.FncGET_MSG(11, 11)
                       Same(gobjCommDB.mstrMsg_1, dlg.CntFP.mcntFPstrMsg, "message 11")
                       ' F8 is pressed while the error is set and is expected to be refused with
                       ' message 17.
                       PressKey(dlg, Keys.F8)
                       gobjCommDB.FncGET_MSG(17, 17)
                       Same(gobjCommDB.mstrMsg_1, dlg.CntFP.mcntFPstrMsg, "the run refused with message 17")
                       dlg.txt日付From.Focus()
                       ' A valid date entered as 20261210 is redisplayed as 2026/12/10 and clears
                       ' the error.
                       dlg.txt日付From.Text = "20261210"
                       dlg.rbn1_1.Focus()
                       Check(Not dlg.mblnERR_On, "a right date clears the error")
                       Same("2026/12/10", dlg.txt日付From.Text, "the date shown as yyyy/MM/dd")
                       PressKey(dlg, Keys.F1)
                   End Sub)
    End Sub

    Public Sub TestMissingSettingsFileAndUnknownMessage()
        Dim obj As New clsCommDB
        ' The folder does not exist, so the settings file cannot be found there.
        obj.mstrPATH = Path.Combine(Path.GetTempPath(), "sk5022-none")
        Check(Not obj.pfc共通開始(Nothing), "no start without the settings file")
        obj.mstrPATH = APP
        ' With And, pfcDBOpen runs even if pfc共通開始 returns False.
        Check(obj.pfc共通開始(Nothing) And obj.pfcDBOpen(), "start and open")
        Check(obj.FncGET_MSG(37, 37), "message 37 found")
        Same("データを取得中です。しばらくお待ちください。", obj.mstrMsg_1, "message 37")
        ' A number outside the message table makes FncGET_MSG return False.
        Check(Not obj.FncGET_MSG(9999, 9999), "an unknown message number is not found")
        ' The connection opened by pfcDBOpen is closed here so it is not left open.
        obj.mcnnMate.Close()
    End Sub
End Class
