Imports System.Xml

''' <summary>Shift+F5 設定 (report printer) and Shift+F1 担当者, each with its cancel path.</summary>
Public Class SettingsTests

    Private Shared Function XmlValue(ByVal strFile As String, ByVal strName As String) As String
        Dim doc As New XmlDocument
        doc.Load(strFile)
        ' DocumentElement(strName) returns the first child element of that name. If none exists,
        ' InnerText throws.
        Return doc.DocumentElement(strName).InnerText
    End Function

    ''' <summary>Answers the window of type T: act on it, then click the button captioned strButton.</summary>
    Private Shared Sub Answer(Of T As Form)(ByVal strButton As String, ByVal act As Action(Of T))
        OnWindow = Function(frm)
                       ' Returning False leaves windows of other types unanswered.
                       If Not TypeOf frm Is T Then Return False
                       act(CType(frm, T))
                       ' The button is found by caption; First throws if no button has that
                       ' caption.
                       frm.Controls.OfType(Of Button)().First(Function(b) b.Text = strButton).PerformClick()
                       Return True
                   End Function
    End Sub

    Private Shared Sub TypePrinter(ByVal frm As FrmSK5022_設定, ByVal strName As String)
        ' The text is set on the first ComboBox directly, so a name not in its list can be
        ' entered.
        frm.Controls.OfType(Of ComboBox)().First().Text = strName
    End Sub

    Public Sub TestShiftF5SetsPrinterAndCancelKeepsIt()
        ResetProgram()
        RunProgram(Sub(dlg)
                       Answer(Of FrmSK5022_設定)("OK", Sub(frm) TypePrinter(frm, "PRN-T5"))
                       PressKey(dlg, Keys.F5 Or Keys.Shift)
                       ' The check reads a cleared OnWindow as proof that the form was shown and
                       ' answered.
                       Check(OnWindow Is Nothing, "the settings form shown")
                       Answer(Of FrmSK5022_設定)("キャンセル", Sub(frm) TypePrinter(frm, "OTHER"))
                       ' The cancelled form had "OTHER" typed into it. The three checks below show
                       ' PRN-T5 kept in the variable, the definition file and header slot 11.
                       PressKey(dlg, Keys.F5 Or Keys.Shift)
                       Check(OnWindow Is Nothing, "the settings form shown again")
                       Same("PRN-T5", gstrPrinterNm, "gstrPrinterNm")
                       Same("PRN-T5", XmlValue(DEFINITION, "Xmlプリンター"), "Xmlプリンター")
                       Same("PRN-T5", dlg.CntHP.mcntHP_NAME(11), "header slot 11")
                       PressKey(dlg, Keys.F1)
                   End Sub)
        ' The second start reads back what the first left behind, so slot 11 shows whether the
        ' printer name persisted.
        ResetProgram(True)
        RunProgram(Sub(dlg)
                       Same("PRN-T5", dlg.CntHP.mcntHP_NAME(11), "header slot 11 at the next start")
                       PressKey(dlg, Keys.F1)
                   End Sub)
    End Sub

    Public Sub TestShiftF1PicksStaffAndCancelKeepsIt()
        Dim pick2 As Action(Of FrmMs_Get) = Sub(frm)
                                               For Each itm As ListViewItem In frm.Controls.OfType(Of ListView)().First().Items
                                                   ' Only the item whose code is 2 is selected. CLng
                                                   ' throws on non-numeric item text.
                                                   itm.Selected = (CLng(itm.Text) = 2)
                                               Next
                                           End Sub
        ResetProgram()
        RunProgram(Sub(dlg)
                       Answer("キャンセル", pick2)
                       PressKey(dlg, Keys.F1 Or Keys.Shift)
                       Check(OnWindow Is Nothing, "the staff search shown")
                       ' After the cancel, staff 1 remains, shown zero-padded to five digits as
                       ' "00001".
                       Same(1L, dlg.glngIni担当者, "glngIni担当者 after a cancel")
                       Same("00001", dlg.CntHP.mcntHP_NAME(8), "header slot 8 after a cancel")
                       Answer("選択", pick2)
                       PressKey(dlg, Keys.F1 Or Keys.Shift)
                       Same(2L, dlg.glngIni担当者, "glngIni担当者")
                       Same("00002", dlg.CntHP.mcntHP_NAME(8), "header slot 8")
                       ' F1 ends the run, after which Xml担当者 is read from the settings file.
                       PressKey(dlg, Keys.F1)
                   End Sub)
        Same("00002", XmlValue(SETTINGS, "Xml担当者"), "staff code written back")
    End Sub
End Class
