Imports System.Data.OracleClient

''' <summary>
''' The aggregation dialog: the host sets its parameters and shows it; it runs one aggregation of
''' the stock table into gudtOutTable_1 and closes itself.
''' </summary>
Public Class Frm集計明細
    Inherits Form

    Public Structure Paraヒント
        Dim strHinto As String
    End Structure
    Public Structure Para基本
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
        ''' <summary>place in the grouping: 0 first, 1 second; -1 not grouped</summary>
        Dim intGroup As Integer
    End Structure
    Public Structure Para取得
        Dim blnGetFlag As Boolean
        Dim intTotal41 As Integer
    End Structure
    Public Structure Para明細
        Dim blnGetFlag As Boolean
    End Structure

    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gintTanaDate As Integer
    Public gParaヒント(10) As Paraヒント
    Public gPara基本(30) As Para基本
    Public gPara取得(41) As Para取得
    Public gPara明細(10) As Para明細
    Public gstrHINBANFrom As String = ""
    Public gstrHINBANTo As String = ""

    Public mudtTENPO_SET() As Integer
    Public mudtBUMON_SET() As Integer
    Public mudtSIIRE_SET() As Integer
    Public mudtMAKER_SET() As Integer
    Public mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean

    Public gblnCancel As Boolean
    Public gudtOutTable_1 As New DataTable

    Public Sub subPara_new()
    End Sub
End Class
