Imports System.Data.OracleClient

''' <summary>
''' The print-range dialog the user works in. Its controls exist from the constructor; the layout is
''' built from the definition arrays when it loads.
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' Events for the host form: ShownGo then Disp_New_Go on Shown, Out with the key number 1..24
    ''' (except 13), TxtIn on Enter in a box, Lost after a box's check, Got with the item 1..23 or
    ''' 100 plus the selection number, Txtchg with the item, and the Chk/Rbn events with the box
    ''' number 1..6.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    ''' <summary>
    ''' The settings dialog appends this name to gstrAPL_PATH to find the definition file it reads
    ''' and rewrites.
    ''' </summary>
    Public mstr画面定義_File As String
    Public gudtCommandData() As CommandData
    ''' <summary>
    ''' Indexed 1..2 and 1..3 by Load; subBox_Changed writes every tick back into the _Chk fields,
    ''' so these arrays always hold the current state of the boxes.
    ''' </summary>
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    ''' <summary>
    ''' Indexed 1..23 in the order of mtxtFrom/mtxtTo; the host must fill it before the form loads.
    ''' </summary>
    Public gudt項目Data() As 項目Data
    Public CntHP As New cntHaedPanel86.cntHaedPanel
    Public CntFP As New cntFkeyPanel86.cntFkeyPanel
    ''' <summary>
    ''' Indexed 1..24; subFkey ignores a key whose entry is False, and subFkey_Function copies the
    ''' array to the key panel, so the host calls it after every change.
    ''' </summary>
    Public Fkey(24) As Boolean
    ''' <summary>
    ''' While True, a check that passes leaves mblnERR_On set, so an error message already shown is
    ''' kept.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Set by subTxt_Chk on a failed check; while True, entering a box or a selection button does
    ''' not replace the message line.
    ''' </summary>
    Public mblnERR_On As Boolean
    ''' <summary>
    ''' Taken from modSK5022 on Load and replaced when key 13 picks a staff member.
    ''' </summary>
    Public glngIni担当者 As Long
    Public gobjCommDB As clsCommDB
    ''' <summary>
    ''' Must be usable before Load, since Load reads the store master through it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Keyed on CD by Load, so a store row can be found by its code; the CD values must be unique.
    ''' </summary>
    Public gdtbTenpo As New DataTable

    ''' <summary>
    ''' Every box starts hidden; Load shows only those its definition places.
    ''' </summary>
    Public txt店舗From As New NnsTextBox.NnsTextBox
    Public txt店舗To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox
    Public txt年月To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox
    Public txt日付To As New NnsTextBox.NnsTextBox
    Public txt大分類From As New NnsTextBox.NnsTextBox
    Public txt大分類To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox
    Public txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox
    Public txt部門To As New NnsTextBox.NnsTextBox
    Public txt仕入先From As New NnsTextBox.NnsTextBox
    Public txt仕入先To As New NnsTextBox.NnsTextBox
    Public txtメーカーFrom As New NnsTextBox.NnsTextBox
    Public txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox
    Public txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox
    Public txt得意先To As New NnsTextBox.NnsTextBox
    Public txt担当者From As New NnsTextBox.NnsTextBox
    Public txt担当者To As New NnsTextBox.NnsTextBox
    Public txtクラスFrom As New NnsTextBox.NnsTextBox
    Public txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt委託From As New NnsTextBox.NnsTextBox
    Public txt委託To As New NnsTextBox.NnsTextBox
    Public txtレポートFrom As New NnsTextBox.NnsTextBox
    Public txtレポートTo As New NnsTextBox.NnsTextBox
    Public txtレジFrom As New NnsTextBox.NnsTextBox
    Public txtレジTo As New NnsTextBox.NnsTextBox
    Public txt品番From As New NnsTextBox.NnsTextBox
    Public txt品番to As New NnsTextBox.NnsTextBox
    Public txtカラーFrom As New NnsTextBox.NnsTextBox
    Public txtカラーTo As New NnsTextBox.NnsTextBox
    Public txtサイズFrom As New NnsTextBox.NnsTextBox
    Public txtサイズTo As New NnsTextBox.NnsTextBox
    Public txt季節From As New NnsTextBox.NnsTextBox
    Public txt季節To As New NnsTextBox.NnsTextBox
    Public txt年月日From As New NnsTextBox.NnsTextBox
    Public txt年月日To As New NnsTextBox.NnsTextBox
    Public txt年月日２From As New NnsTextBox.NnsTextBox
    Public txt年月日２To As New NnsTextBox.NnsTextBox
    Public txt年月日３From As New NnsTextBox.NnsTextBox
    Public txt年月日３To As New NnsTextBox.NnsTextBox
    Public txt年月日４From As New NnsTextBox.NnsTextBox
    Public txt年月日４To As New NnsTextBox.NnsTextBox
    ''' <summary>
    ''' Each name gets its own instance; these are boxes 1 and 2 of check group 1, and the radio
    ''' buttons boxes 1 and 2 of radio group 1.
    ''' </summary>
    Public chk1_1, chk1_2 As New CheckBox
    Public rbn1_1, rbn1_2 As New RadioButton

    ''' <summary>
    ''' The five selection lists; mfrmSel indexes them by selection number, and the Sub…自由選択 methods
    ''' fill four of them.
    ''' </summary>
    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    ''' <summary>The item's From/To boxes by item index 1..23 (0 unused).</summary>
    Private mtxtFrom(), mtxtTo() As NnsTextBox.NnsTextBox
    ''' <summary>Rows 1..2 the check groups, rows 3..5 the radio groups; boxes 1..6 each.</summary>
    Private mctlBox(5, 6) As ButtonBase
    ''' <summary>Selection n (1 店舗, 2 部門, 3 仕入先, 4 メーカー, 5 季節): its item, form and count label.</summary>
    Private mintSelItem() As Integer = {0, 1, 6, 7, 8, 19}
    ''' <summary>
    ''' Indexed 1..5 like mintSelItem; entry 0 is Nothing.
    ''' </summary>
    Private mfrmSel() As Frm選択
    ''' <summary>
    ''' A label exists only for a selection whose item got a 選択 button in Load; the others stay
    ''' Nothing, which subSel_Disp skips.
    ''' </summary>
    Private mlblSel(5) As Label
    ''' <summary>Holds what the definitions place, at the form's own coordinates, behind the panels.</summary>
    Private mpnlMain As New Panel
    ''' <summary>The item whose box has the focus, 0 when none.</summary>
    Private mintCurItem As Integer
    ''' <summary>
    ''' Set by the first Load so that later Load events build nothing twice.
    ''' </summary>
    Private mblnLoaded As Boolean

    Public Sub New()
        Dim intI, intK As Integer

        ' The constructor only creates and indexes the controls; placing, sizing and wiring of the
        ' item boxes waits for Load, because the definition arrays are read there.
        Me.Font = New Font("IPAGothic", 10.5F)
        Me.Size = New Size(1024, 768)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True

        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        ' The panel is anchored rather than docked, so it keeps covering the whole client area,
        ' and SendToBack leaves the header and key panels drawn over its edges.
        mpnlMain.SetBounds(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
        mpnlMain.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Controls.Add(mpnlMain)
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
        mpnlMain.SendToBack()
        ' Clicks on the key panel take the same path as F-keys pressed on the keyboard.
        AddHandler CntFP.FkeyClick, AddressOf subFkey

        ' Slot 0 is Nothing so that an item's index in gudt項目Data selects its boxes directly; for
        ' example index 16 gives the 品番 boxes and 19 the 季節 boxes.
        mtxtFrom = New NnsTextBox.NnsTextBox() {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, _
            txt分類From, txt部門From, txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, _
            txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom, txtサイズFrom, _
            txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From}
        mtxtTo = New NnsTextBox.NnsTextBox() {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, _
            txt分類To, txt部門To, txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To, _
            txtクラスTo, txt委託To, txtレポートTo, txtレジTo, txt品番to, txtカラーTo, txtサイズTo, _
            txt季節To, txt年月日To, txt年月日２To, txt年月日３To, txt年月日４To}
        For intI = 1 To 23
            ' The item index in Tag is how the shared Enter, Leave, KeyDown and TextChanged
            ' handlers know which item raised them.
            mtxtFrom(intI).Tag = intI
            mtxtTo(intI).Tag = intI
            mtxtFrom(intI).Visible = False
            mtxtTo(intI).Visible = False
            mpnlMain.Controls.Add(mtxtFrom(intI))
            mpnlMain.Controls.Add(mtxtTo(intI))
        Next

        For intI = 1 To 5
            For intK = 1 To 6
                If intI = 1 And intK <= 2 Then
                    mctlBox(intI, intK) = If(intK = 1, chk1_1, chk1_2)
                ElseIf intI = 3 And intK <= 2 Then
                    mctlBox(intI, intK) = If(intK = 1, rbn1_1, rbn1_2)
                ElseIf intI <= 2 Then
                    mctlBox(intI, intK) = New CheckBox
                Else
                    mctlBox(intI, intK) = New RadioButton
                End If
                ' Group and box packed in one number: radio group 2, box 3 is row 4, so Tag 43,
                ' which subBox_Changed splits back with \ 10 and Mod 10; this holds because there
                ' are at most six boxes.
                mctlBox(intI, intK).Tag = intI * 10 + intK
                mctlBox(intI, intK).AutoSize = True
            Next
        Next

        ' Must stay in the order of mintSelItem: 1 店舗, 2 部門, 3 仕入先, 4 メーカー, 5 季節.
        mfrmSel = New Frm選択() {Nothing, gFrm店舗選択, gFrm部門選択, gFrm仕入選択, gFrmメーカー選択, gFrm季節選択}
    End Sub

#Region "Layout"
    ''' <summary>
    ''' Builds the screen from gudt項目Data(1..23) and the check and radio group definitions, and
    ''' loads the store master into gdtbTenpo.
    ''' </summary>
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim intI, intK, intW, intSel As Integer
        Dim blnFixed As Boolean
        Dim lbl As Label
        Dim btn As Button
        Dim gbx As GroupBox
        Dim udtBox As ボックス項目Data

        ' Mono raises Load again each time the dialog is shown; the screen is built once.
        If mblnLoaded Then Exit Sub
        mblnLoaded = True

        ' The host copies this back into its own staff code on F1.
        glngIni担当者 = modSK5022.glngIni担当者
        gdtbTenpo = fncMaster_Get("TENPO")
        ' Setting PrimaryKey lets rows be found by code with Rows.Find.
        gdtbTenpo.PrimaryKey = New DataColumn() {gdtbTenpo.Columns("CD")}

        For intI = 1 To 23
            With gudt項目Data(intI)
                ' 品番 keeps its limits as text; date items start at the start date.
                If intI = 16 Then
                    mtxtFrom(intI).Text = .mstrInitFrom
                    mtxtTo(intI).Text = .mstrInitTo
                ElseIf .mintNoteFlag = 2 Then
                    ' The start date is an eight-digit number; the pattern inserts slashes after
                    ' the fourth and sixth digits.
                    mtxtFrom(intI).Text = Format(gintSTART_Date, "0000/00/00")
                    mtxtTo(intI).Text = mtxtFrom(intI).Text
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
                ' Date boxes keep MaxByte 0 and so are not cut by length.
                If .mintNoteFlag <> 2 Then
                    mtxtFrom(intI).MaxByte = .mintNnsMaxByte
                    mtxtTo(intI).MaxByte = .mintNnsMaxByte
                End If

                ' A fixed processing store shows its code in both boxes, which cannot be changed.
                blnFixed = (intI = 1 And gintIni処理店舗 <> 99999)
                If blnFixed Then
                    mtxtFrom(intI).Text = CStr(gintIni処理店舗)
                    mtxtTo(intI).Text = mtxtFrom(intI).Text
                    mtxtFrom(intI).Enabled = False
                    mtxtTo(intI).Enabled = False
                End If

                ' The caption is right-aligned and ends 10 px before mintPosX (190 minus a width
                ' of 180).
                If .mintFlag = 1 Or .mintFlag = 10 Or .mintFlag = 11 Then
                    lbl = New Label
                    lbl.Text = .mstrName.Trim
                    lbl.TextAlign = ContentAlignment.MiddleRight
                    lbl.SetBounds(.mintPosX - 190, .mintPosY, 180, 24)
                    mpnlMain.Controls.Add(lbl)
                End If

                ' IndexOf returns -1 when the item has no selection list, and slot 0 holds 0,
                ' which no item index equals, so intSel > 0 only for items 1, 6, 7, 8 and 19.
                intSel = Array.IndexOf(mintSelItem, intI)
                ' Flags 10 and 11 show a 選択 button and a count label in place of the boxes, which
                ' stay hidden; a fixed store skips the button and its boxes are shown by the
                ' ElseIf below.
                If (.mintFlag = 10 Or .mintFlag = 11) And intSel > 0 And Not blnFixed Then
                    btn = New Button
                    btn.Text = "選択…"
                    btn.Tag = intSel
                    ' mintIndex*10 for From and mintIndex*10+1 for To keeps To right after From in
                    ' the tab order, and groups at 900 plus the group number come after the items.
                    btn.TabIndex = .mintIndex * 10
                    btn.SetBounds(.mintPosX, .mintPosY - 2, 100, 28)
                    AddHandler btn.Enter, AddressOf subSel_Enter
                    AddHandler btn.Click, AddressOf subSel_Click
                    mpnlMain.Controls.Add(btn)
                    mlblSel(intSel) = New Label
                    mlblSel(intSel).SetBounds(.mintPosX + 110, .mintPosY + 2, 120, 24)
                    mpnlMain.Controls.Add(mlblSel(intSel))
                ElseIf .mintFlag = 1 Or (.mintFlag <> 0 And blnFixed) Then
                    If .mintNoteFlag = 2 Then
                        intW = 110
                    Else
                        ' Ten pixels per byte plus 16, with at least 3 bytes: mintNnsMaxByte 5
                        ' gives 66 px, and 0 or 1 gives 46 px.
                        intW = Math.Max(.mintNnsMaxByte, 3) * 10 + 16
                    End If
                    mtxtFrom(intI).SetBounds(.mintPosX, .mintPosY, intW, 24)
                    mtxtFrom(intI).TabIndex = .mintIndex * 10
                    mtxtFrom(intI).TabStop = (.mintTabStop = 1)
                    mtxtFrom(intI).Visible = True
                    ' The To box and its ～ sit to the right of From, 30 px past its end and the
                    ' same width.
                    If .mintToTxtFlag = 1 Or blnFixed Then
                        lbl = New Label
                        lbl.Text = "～"
                        lbl.SetBounds(.mintPosX + intW + 4, .mintPosY + 2, 24, 24)
                        mpnlMain.Controls.Add(lbl)
                        mtxtTo(intI).SetBounds(.mintPosX + intW + 30, .mintPosY, intW, 24)
                        mtxtTo(intI).TabIndex = .mintIndex * 10 + 1
                        mtxtTo(intI).TabStop = mtxtFrom(intI).TabStop
                        mtxtTo(intI).Visible = True
                    End If
                End If
            End With

            ' Handlers are attached even to hidden boxes; a hidden box cannot take focus, so they
            ' fire only for boxes on screen or text set by code.
            AddHandler mtxtFrom(intI).Enter, AddressOf subTxt_Enter
            AddHandler mtxtTo(intI).Enter, AddressOf subTxt_Enter
            AddHandler mtxtFrom(intI).Leave, AddressOf subTxt_Leave
            AddHandler mtxtTo(intI).Leave, AddressOf subTxt_Leave
            AddHandler mtxtFrom(intI).KeyDown, AddressOf subTxt_KeyDown
            AddHandler mtxtTo(intI).KeyDown, AddressOf subTxt_KeyDown
            AddHandler mtxtFrom(intI).TextChanged, AddressOf subTxt_Changed
            AddHandler mtxtTo(intI).TextChanged, AddressOf subTxt_Changed
        Next

        ' Check groups 1..2 and radio groups 1..3: flag 1 shows the group and box k shows when its
        ' flag is set; every box starts as its definition says, shown or not.
        For intI = 1 To 5
            ' Rows 1..2 read the check definitions, rows 3..5 the radio definitions 1..3.
            If intI <= 2 Then
                udtBox = gudtチェックボックス項目Data(intI)
            Else
                udtBox = gudtラジオボックス項目Data(intI - 2)
            End If
            gbx = Nothing
            ' Without flag 1 no group is made, but the boxes still get their state, text and
            ' handlers, so their _Chk values stay usable by the host.
            If udtBox.mintFlag = 1 Then
                gbx = New GroupBox
                gbx.Text = udtBox.mstrGbxNm.Trim
                gbx.TabIndex = 900 + intI
                gbx.SetBounds(udtBox.mintLocationX, udtBox.mintLocationY, udtBox.mintSizeWidth, udtBox.mintSizeHeight)
                mpnlMain.Controls.Add(gbx)
            End If
            For intK = 1 To 6
                ' ButtonBase has no Checked, so the call is late-bound through Object; it runs
                ' before the handler is attached, so the starting state raises no event.
                CObj(mctlBox(intI, intK)).Checked = fncBox(udtBox, "mblnchkNm" & intK & "_Chk")
                mctlBox(intI, intK).Text = CStr(fncBox(udtBox, "mstrchkNm" & intK)).Trim
                If gbx IsNot Nothing AndAlso fncBox(udtBox, "mblnchkNm" & intK & "Flag") = True Then
                    mctlBox(intI, intK).Location = New Point(fncBox(udtBox, "mintchkNm" & intK & "_X"), fncBox(udtBox, "mintchkNm" & intK & "_Y"))
                    gbx.Controls.Add(mctlBox(intI, intK))
                End If
                If intI <= 2 Then
                    AddHandler CType(mctlBox(intI, intK), CheckBox).CheckedChanged, AddressOf subBox_Changed
                Else
                    AddHandler CType(mctlBox(intI, intK), RadioButton).CheckedChanged, AddressOf subBox_Changed
                End If
            Next
        Next

        subSel_Disp()
    End Sub

    ''' <summary>
    ''' Reads a public field of the definition by name, such as "mintchkNm3_X"; a name with no such
    ''' field makes GetField return Nothing and the call fails.
    ''' </summary>
    Private Function fncBox(ByVal udtBox As ボックス項目Data, ByVal strField As String) As Object
        Return GetType(ボックス項目Data).GetField(strField).GetValue(udtBox)
    End Function

    ''' <summary>Keeps mblnchkNm{k}_Chk up to date and raises the group's event (a radio's only when chosen).</summary>
    Private Sub subBox_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag 43 gives group 4 (radio group 2) and box 3.
        Dim intG As Integer = sender.Tag \ 10
        Dim intK As Integer = sender.Tag Mod 10
        Dim objBox As Object

        If intG <= 2 Then
            ' The element is put into an Object, changed through reflection and stored back, so
            ' the change reaches the array even if ボックス項目Data is a structure.
            objBox = gudtチェックボックス項目Data(intG)
            GetType(ボックス項目Data).GetField("mblnchkNm" & intK & "_Chk").SetValue(objBox, sender.Checked)
            gudtチェックボックス項目Data(intG) = objBox
        Else
            objBox = gudtラジオボックス項目Data(intG - 2)
            GetType(ボックス項目Data).GetField("mblnchkNm" & intK & "_Chk").SetValue(objBox, sender.Checked)
            gudtラジオボックス項目Data(intG - 2) = objBox
            ' Choosing a radio also unticks the one before, which raises this handler too; only
            ' the newly chosen button reaches the event.
            If sender.Checked = False Then Exit Sub
        End If

        Select Case intG
            Case 1
                RaiseEvent Frmプリント範囲_Chk1Chg(intK)
            Case 2
                RaiseEvent Frmプリント範囲_Chk2chg(intK)
            Case 3
                RaiseEvent Frmプリント範囲_Rbn1Chg(intK)
            Case 4
                RaiseEvent Frmプリント範囲_Rbn2Chg(intK)
            Case 5
                RaiseEvent Frmプリント範囲_Rbn3Chg(intK)
        End Select
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
        ' The host always gets ShownGo before Disp_New_Go.
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    ''' <summary>
    ''' The host form is disabled, and Mono ignores Close on a disabled form. When ShowDialog has
    ''' ended (Mono then drops this handle) the open forms are enabled, so that the host's Me.Close
    ''' after ShowDialog ends the program.
    ''' </summary>
    Private Sub Frmプリント範囲_HandleDestroyed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleDestroyed
        Dim frm As Form

        For Each frm In Application.OpenForms
            frm.Enabled = True
        Next
    End Sub
#End Region

#Region "Boxes"
    Private Sub subMsg(ByVal strMsg As String)
        CntFP.mcntFPstrMsg = strMsg
        ' Refreshes only the message area of the key panel.
        CntFP.cntsubFP_Disp(5)
    End Sub

    ''' <summary>Shows the item's help text; an error message stays up until a check passes again.</summary>
    Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' Kept so that an F-key pressed while the box has focus can check it first, since Leave
        ' has not fired yet.
        mintCurItem = sender.Tag
        If mblnERR_On = False Then subMsg(gudt項目Data(mintCurItem).mstrMemo1.Trim)
        RaiseEvent Frmプリント範囲_Got(sender.Tag)
    End Sub

    Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' Cleared before the check, so a message raised by the check is not tied to a box that is
        ' being left.
        mintCurItem = 0
        subTxt_Chk(sender.Tag)
        RaiseEvent Frmプリント範囲_Lost(sender.Tag)
    End Sub

    Private Sub subTxt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps Enter from reaching the box; focus moves to the next tab stop
            ' inside the panel, wrapping after the last one.
            e.SuppressKeyPress = True
            mpnlMain.SelectNextControl(sender, True, True, True, True)
            RaiseEvent Frmプリント範囲_TxtIn(sender.Tag)
        End If
    End Sub

    Private Sub subTxt_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Also fires when code sets Text, such as the date reformat in subTxt_Chk.
        RaiseEvent Frmプリント範囲_Txtchg(sender.Tag)
    End Sub

    ''' <summary>
    ''' Checks the item's shown boxes: numbers within mlngInitFrom..mlngInitTo (message 10), dates as
    ''' yyyymmdd or yyyy/MM/dd (message 11; shown as yyyy/MM/dd when right), From not above To
    ''' (message 12). Sets mblnERR_On when wrong, clears it when right unless mblnChk_Cancel.
    ''' </summary>
    Private Sub subTxt_Chk(ByVal intItem As Integer)
        Dim intMsg, intJ As Integer
        Dim lngNo As Long
        Dim dteDate As Date
        Dim strText As String
        ' Index 0 is From, 1 is To, which matches mintToTxtFlag as the loop's upper bound.
        Dim txt() As NnsTextBox.NnsTextBox = {mtxtFrom(intItem), mtxtTo(intItem)}

        With gudt項目Data(intItem)
            ' With mintToTxtFlag 0 only From is checked.
            For intJ = 0 To .mintToTxtFlag
                ' Slashes are removed only for the date test; numbers are parsed from the text as
                ' typed.
                strText = Replace(txt(intJ).Text, "/", "")
                If .mintNoteFlag = 2 Then
                    If strText.Length = 8 And Date.TryParseExact(strText, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dteDate) Then
                        ' The eight digits fit in an Integer, and the NnsTextBox Text setter
                        ' leaves code-set text uncut.
                        txt(intJ).Text = Format(CInt(strText), "0000/00/00")
                    Else
                        ' intMsg keeps the last failure found, so an error in To replaces one in
                        ' From.
                        intMsg = 11
                    End If
                ElseIf intItem <> 16 Then
                    If Long.TryParse(txt(intJ).Text, lngNo) = False OrElse lngNo < .mlngInitFrom OrElse lngNo > .mlngInitTo Then
                        intMsg = 10
                    End If
                End If
            Next

            ' The order test runs only when each box passed on its own.
            If intMsg = 0 And .mintToTxtFlag = 1 Then
                If .mintNoteFlag = 2 Or intItem = 16 Then
                    ' Compared as text: for dates in the fixed yyyy/MM/dd form text order equals
                    ' date order.
                    If txt(0).Text > txt(1).Text Then intMsg = 12
                ElseIf CLng(txt(0).Text) > CLng(txt(1).Text) Then
                    intMsg = 12
                End If
            End If
        End With

        If intMsg <> 0 Then
            ' When the message lookup fails the message area is redrawn with the text it already
            ' had.
            If gobjCommDB.FncGET_MSG(intMsg, intMsg) = True Then
                CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
            End If
            CntFP.cntsubFP_Disp(5)
            mblnERR_On = True
        ElseIf mblnChk_Cancel = False Then
            mblnERR_On = False
        End If
    End Sub
#End Region

#Region "Function keys"
    ''' <summary>F1..F12 give keys 1..12, Shift+F1..F12 keys 13..24.</summary>
    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview lets the form see F-keys before the focused box does; F1..F12 are consecutive
        ' key codes, so Shift+F3 gives 3 + 12 = 15.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            e.Handled = True
            e.SuppressKeyPress = True
            subFkey(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    ''' <summary>
    ''' An enabled key: 13 picks the staff member here, every other key goes to the host. The box
    ''' being typed in is checked first, so that mblnERR_On is current.
    ''' </summary>
    Private Sub subFkey(ByVal intKey As Integer)
        ' Fkey must have 25 slots, as keys 1..24 index it directly.
        If Fkey(intKey) = False Then Exit Sub

        If mintCurItem <> 0 Then subTxt_Chk(mintCurItem)

        If intKey = 13 Then
            ' gFrmMs_Get is shown again each time and reloads its list on becoming visible; Cancel
            ' leaves glngIni担当者 unchanged.
            If gFrmMs_Get.ShowDialog() = DialogResult.OK Then
                glngIni担当者 = gFrmMs_Get.mlngCD
                ' Slot 8 is the value next to the third caption; the staff code is padded to five
                ' digits, so 42 shows as 00042.
                CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                CntHP.mcntHP_Disp()
            End If
        Else
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
    End Sub

    ''' <summary>Shows the keys Fkey() enables on the F-key panel.</summary>
    Public Sub subFkey_Function()
        Dim intI As Integer

        For intI = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub
#End Region

#Region "Selection lists"
    Private Sub subSel_Enter(ByVal sender As Object, ByVal e As EventArgs)
        mintCurItem = 0
        ' Tag here is the selection number 1..5, which mintSelItem turns into the item for the
        ' help text.
        If mblnERR_On = False Then subMsg(gudt項目Data(mintSelItem(sender.Tag)).mstrMemo1.Trim)
        ' Adding 100 keeps selection buttons apart from items 1..23: the 部門 button raises 102.
        RaiseEvent Frmプリント範囲_Got(100 + sender.Tag)
    End Sub

    Private Sub subSel_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Modal with this form as owner; the counts are redrawn after it closes, whatever it
        ' returned.
        mfrmSel(sender.Tag).ShowDialog(Me)
        subSel_Disp()
    End Sub

    ''' <summary>Shows how many entries of each shown selection list are ticked.</summary>
    Private Sub subSel_Disp()
        Dim intI As Integer

        For intI = 1 To 5
            If mlblSel(intI) IsNot Nothing Then
                ' The counts come from the list form itself, through fncSel_Count and fncMax.
                mlblSel(intI).Text = mfrmSel(intI).fncSel_Count & " / " & mfrmSel(intI).fncMax & " 件"
            End If
        Next
    End Sub

    ''' <summary>CD and NM of a master table of company gintIni会社, ordered by CD.</summary>
    Private Function fncMaster_Get(ByVal strTable As String) As DataTable
        Dim dtb As New DataTable
        ' Only the company is bound as a parameter; the table name is part of the SQL text.
        Dim cmd As New OracleCommand("SELECT CD, NM FROM " & strTable & " WHERE KAISYA = :KAISYA ORDER BY CD", mcnnMate)

        Dim adp As New OracleDataAdapter(cmd)

        cmd.Parameters.AddWithValue(":KAISYA", gintIni会社)
        ' Each call queries the database again; nothing is cached.
        adp.Fill(dtb)
        Return dtb
    End Function

    Public Sub Sub店舗自由選択()
        Dim intI As Integer
        ' Reloads the store master and replaces the whole list, with every store ticked.
        Dim dtb As DataTable = fncMaster_Get("TENPO")

        With gFrm店舗選択
            .mintTenpo_Max = dtb.Rows.Count
            ' With no rows this is ReDim to -1, which gives an empty array, so the loop is skipped
            ' and the count reads 0.
            ReDim .mudtTENPO_SET(.mintTenpo_Max - 1)
            For intI = 0 To .mintTenpo_Max - 1
                .mudtTENPO_SET(intI).intCd = dtb.Rows(intI).Item("CD")
                .mudtTENPO_SET(intI).strNm = dtb.Rows(intI).Item("NM").ToString
                .mudtTENPO_SET(intI).blnTSEL = True
            Next
        End With
        subSel_Disp()
    End Sub

    Public Sub Sub部門自由選択()
        Dim intI As Integer
        ' Same pattern for 部門: the list is replaced by all departments, every one ticked.
        Dim dtb As DataTable = fncMaster_Get("BUMON")

        With gFrm部門選択
            .mintBumon_Max = dtb.Rows.Count
            ReDim .mudtBUMON_SET(.mintBumon_Max - 1)
            For intI = 0 To .mintBumon_Max - 1
                .mudtBUMON_SET(intI).intCd = dtb.Rows(intI).Item("CD")
                .mudtBUMON_SET(intI).strNm = dtb.Rows(intI).Item("NM").ToString
                .mudtBUMON_SET(intI).blnBSEL = True
            Next
        End With
        subSel_Disp()
    End Sub

    Public Sub Subメーカー自由選択()
        Dim intI As Integer
        ' Same pattern for メーカー, with every maker ticked.
        Dim dtb As DataTable = fncMaster_Get("MAKER")

        With gFrmメーカー選択
            .mintmaker_Max = dtb.Rows.Count
            ReDim .mudtmaker_SET(.mintmaker_Max - 1)
            For intI = 0 To .mintmaker_Max - 1
                .mudtmaker_SET(intI).intCd = dtb.Rows(intI).Item("CD")
                .mudtmaker_SET(intI).strNm = dtb.Rows(intI).Item("NM").ToString
                .mudtmaker_SET(intI).blnSEL = True
            Next
        End With
        subSel_Disp()
    End Sub

    Public Sub Sub季節自由選択()
        Dim intI As Integer
        ' Same pattern for 季節, with every season ticked.
        Dim dtb As DataTable = fncMaster_Get("KISETU")

        With gFrm季節選択
            .mintKisetu_Max = dtb.Rows.Count
            ReDim .mudtKISETU_SET(.mintKisetu_Max - 1)
            For intI = 0 To .mintKisetu_Max - 1
                .mudtKISETU_SET(intI).intCd = dtb.Rows(intI).Item("CD")
                .mudtKISETU_SET(intI).strNm = dtb.Rows(intI).Item("NM").ToString
                .mudtKISETU_SET(intI).blnSEL = True
            Next
        End With
        subSel_Disp()
    End Sub
#End Region
End Class
