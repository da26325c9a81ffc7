Imports System.Data.OracleClient

''' <summary>
''' Program-wide values and the objects every form shares. Load fills the settings copies and the
''' definition arrays; the print-range dialog and the report read them.
''' </summary>
Public Module modSK5022

    '----------------------------------------------------------------------------------------------
    ' Definition structures (filled from INI\SK5022_在庫報告書.xml)
    '----------------------------------------------------------------------------------------------
    Public Structure 項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    Public Structure ボックス項目Data
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure 帳票ヘッダー項目Data
        Dim mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Dim mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Dim mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Dim mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Dim mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Dim mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public Structure CommandData
        Dim mstrConnand As String
    End Structure

    Public Structure ItemData
        Dim intTENPO As Integer
        Dim intCD As Integer
        Dim intGRUP As Integer
        Dim strNAME As String
    End Structure

    '----------------------------------------------------------------------------------------------
    ' Program identity
    '----------------------------------------------------------------------------------------------
    Public gstrPGMID As String = "SK5022"
    Public gstrVER As String = "Ver 1.00"
    Public gstrName As String = "在庫報告書"
    Public gstrAPL_PATH As String
    ''' <summary>
    ''' Joined after gstrPGMID with one space to make the preview window's caption, so a title "X"
    ''' shows as "SK5022 X"; the print and PDF branches do not read it.
    ''' </summary>
    Public gHeaderTitle As String
    Public gstrPrinterNm As String = ""
    ''' <summary>
    ''' Must be set before the report form loads, since Load reads it. 1 shows the report in a
    ''' maximized viewer, 2 prints it, and 3 writes the PDF to gobjCommDB.mstrCSV_Write_File_Name.
    ''' Any other value still runs the report and, like 2 and 3, ends the dialog with OK once it is
    ''' shown. Each load also steps gobjCommDB.mintPrintSEQ_999 to value Mod 999 + 1, so 998 becomes
    ''' 999 and 999 wraps to 1.
    ''' </summary>
    Public gintPrintType As Integer
    Public gint処理タイプ As Integer
    Public gintRbnFlag1, gintRbnFlag2, gintRbnFlag3, gintRbnFlag4 As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    '----------------------------------------------------------------------------------------------
    ' Copies of the settings file
    '----------------------------------------------------------------------------------------------
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer

    '----------------------------------------------------------------------------------------------
    ' Colours of the output keys on the F-key panel (B back colour, F fore colour)
    '----------------------------------------------------------------------------------------------
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    '----------------------------------------------------------------------------------------------
    ' Tables
    '----------------------------------------------------------------------------------------------
    Public gdtbMain As New DataTable
    Public gdtbBumon_Sub As New DataTable
    Public gdtbMaker_Sub As New DataTable
    Public gItemData As ItemData

    '----------------------------------------------------------------------------------------------
    ' Definition arrays (index 0 unused except gudt項目Data(0), the title)
    '----------------------------------------------------------------------------------------------
    Public gudt項目Data(23) As 項目Data
    ''' <summary>
    ''' A VB bound is the highest index, so (23) gives 24 entries: the title at 0 and items 1 to 23.
    ''' Likewise (2) below gives check-box groups 1 and 2, and (3) gives radio groups 1 to 3.
    ''' </summary>
    Public gudtチェックボックス項目Data(2) As ボックス項目Data
    Public gudtラジオボックス項目Data(3) As ボックス項目Data
    ''' <summary>
    ''' Five elements of 30 header names each, of which elements 1 to 4 are used.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目Data
    ''' <summary>
    ''' Indices 0 to 5, with commands at 1 to 5.
    ''' </summary>
    Public gudtCommandData(5) As CommandData

    '----------------------------------------------------------------------------------------------
    ' Shared objects
    '----------------------------------------------------------------------------------------------
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' A plain clsMaster has only its two public fields and a protected list builder. This instance
    ''' and the other plain clsMaster instances below can therefore hold the shared connection and
    ''' gobjCommDB, but cannot run a query themselves. The lookups below use ExecuteReader, so their
    ''' mcnnMate must already be open.
    ''' </summary>
    Public gobjTenpo As New clsMaster
    Public gobjDbnri As New clsMaster
    Public gobjBunri As New clsMaster
    ''' <summary>
    ''' Set mudtBUMON(0).mintKAISYA and mintCD, call fnc部門_get, then read mintGRUP and mstrNM. A
    ''' miss returns False and leaves the previous name and group in place, so clear first. The list
    ''' uses mintKaisya instead. With both flags set, 3 stores and 4 部門 give 12 rows plus 4 rows
    ''' with TENPO 99999, sorted by TENPO then BUMON, so the totals come last.
    ''' </summary>
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsMaster
    Public gobjSiire As New clsMaster
    ''' <summary>
    ''' Same pattern as gobjBumon, using mudtMAKER(0) and only a name; its list rows carry TENPO,
    ''' MAKER and NAME. Filters are appended after the KAISYA conditions, so each non-empty one must
    ''' start with AND. strWhere_D1 filters only the per-store part, while strWhere_D2 filters both
    ''' that part and the 99999 rows.
    ''' </summary>
    Public gobjMaker As New clsMaker
    Public gobjSyohn As New clsMaster
    Public gobjKmf As New clsMaster
    Public gobjClass As New clsMaster
    Public gobjRegmf As New clsMaster
    ''' <summary>
    ''' fncシステム_get looks up mudtSYSTM(0).mintKAISYA alone and fills mintHAJIME and mintSIME. On a
    ''' miss it returns False, so after subシステム_Clear_All both stay 0.
    ''' </summary>
    Public gobjSystm As New clsSystm

    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    ''' <summary>
    ''' Created with the module, before any report data exists. Each report load copies its CntFP
    ''' into gcntFP, so progress goes to this dialog's panel.
    ''' </summary>
    Public gFrmプリント範囲 As New Frmプリント範囲
    ''' <summary>
    ''' The F-key panel the report reports its progress to. It points at the dialog's CntFP
    ''' before a report runs.
    ''' </summary>
    Public gcntFP As cntFkeyPanel86.cntFkeyPanel
    ''' <summary>
    ''' Never opened itself: Load finds it Closed and takes gobjCommDB's connection.
    ''' </summary>
    Public mcnnMate As New OracleConnection

End Module
