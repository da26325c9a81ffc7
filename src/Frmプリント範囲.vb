Imports System.Data.OracleClient

''' <summary>
''' The print-range dialog the user works in. Its controls exist from the constructor; the layout is
''' built from the definition arrays when it loads.
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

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

    Public mstr画面定義_File As String
    Public gudtCommandData() As CommandData
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    Public gudt項目Data() As 項目Data
    Public CntHP As New cntHaedPanel86.cntHaedPanel
    Public CntFP As New cntFkeyPanel86.cntFkeyPanel
    Public Fkey(24) As Boolean
    Public mblnChk_Cancel As Boolean
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long
    Public gobjCommDB As clsCommDB
    Public mcnnMate As OracleConnection
    Public gdtbTenpo As New DataTable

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
    Public chk1_1, chk1_2 As New CheckBox
    Public rbn1_1, rbn1_2 As New RadioButton

    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    Public Sub subFkey_Function()
    End Sub

    Public Sub Sub店舗自由選択()
    End Sub

    Public Sub Sub部門自由選択()
    End Sub

    Public Sub Subメーカー自由選択()
    End Sub

    Public Sub Sub季節自由選択()
    End Sub
End Class
