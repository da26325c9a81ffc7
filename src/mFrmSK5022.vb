' Builds a stock report from a comma-separated screen definition and the aggregation dialog
' gFrm集計明細. Load opens or adopts the database connection and hands it, with gobjCommDB, to every
' master-data helper. It then loads the screen-definition XML and creates the schema of the
' in-memory table gdtbMain. Shown wires gFrmプリント範囲's events to the handlers here, configures its
' header and function keys, shows it modally, and closes this form when it returns. Function keys
' 5 to 8 on that form reach gFrmプリント範囲_Out, which validates the input, runs subプリント実行処理 to fill
' and sort gdtbMain, and only then previews, prints, exports to PDF or writes CSV. The steps share
' module-level globals (gintRbnFlag1/2, gItemData, gdtbMain, mdecRec_Cnt), so their call order is
' fixed.
Imports System.Data.OracleClient
Imports cntFkeyPanel86
Imports cntHaedPanel86

Public Class mFrmSK5022

    ''' <summary>
    ''' True only when Load opened the connection itself. FormClosed closes the connection only in
    ''' that case, so a connection that was already open stays open.
    ''' </summary>
    Dim mblnDBOpen As Boolean
    ''' <summary>
    ''' A path relative to the application folder. subXml_画面定義_Read prefixes it with gstrAPL_PATH,
    ''' and Shown hands the same relative path to the range form.
    ''' </summary>
    Dim mstr画面定義_File As String = "\INI\SK5022_在庫報告書.xml"
    Dim mstrXml画面定義_File As String
    ''' <summary>
    ''' The XML definition is read and written with this one encoding, so the Japanese captions
    ''' round-trip unchanged between subXML_NoFile and subXml_画面定義_Read.
    ''' </summary>
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Each field holds one comma-separated record. Element 0 of every record is a placeholder
    ''' ("Dummy"), so every parser below starts reading at index 1.
    ''' </summary>
    Public mXml画面定義 As New XmlData
    ''' <summary>
    ''' XmlSerializer maps each public field of XmlData to an XML element by name. Renaming a field
    ''' makes existing definition files deserialize with that field left Nothing.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Rows gathered by the last subプリント実行処理, counting both the rows seeded from master data and
    ''' the aggregation rows. Every output branch in gFrmプリント範囲_Out runs only when this is greater
    ''' than zero.
    ''' </summary>
    Dim mdecRec_Cnt As Decimal = 0
    Dim mdecRec_Cnt_M As Decimal = 0
    Dim mdecRec_Cnt_T As Decimal = 0

    Dim mTxtBox As NnsTextBox.NnsTextBox
    Dim mintTag As Integer
    Dim mstrCommand As String
    ''' <summary>
    ''' The last code received by gFrmプリント範囲_Got. A repeated code is ignored until a different one
    ''' arrives.
    ''' </summary>
    Dim mintBakGot_e As Integer

    ''' <summary>
    ''' One-shot flags. Each free-selection list on the range form (codes 102, 104 and 105 in
    ''' gFrmプリント範囲_Got) is built at most once while this form is alive.
    ''' </summary>
    Dim mblnBumonFree_Get As Boolean = False
    Dim mblnMakerFree_Get As Boolean = False
    Dim mblnkisetFree_Get As Boolean = False

    ''' <summary>
    ''' One string per screen element. Dim fields in a Structure are public, which is what lets
    ''' XmlSerializer read and write them.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure

    ''' <summary>
    ''' WinForms and the modal file dialogs used for the CSV and PDF paths need a single-threaded
    ''' apartment on the UI thread.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New mFrmSK5022)
    End Sub

    ''' <summary>
    ''' The operator code, operator level and last CSV folder are copied back into
    ''' gobjCommDB.Xml初期設定 before psb共通終了 runs. That call therefore sees values changed during the
    ''' session, such as a folder chosen in subＣＳＶ書出処理. Format pads to five digits, so operator 12
    ''' becomes "00012".
    ''' </summary>
    Private Sub mFrmSK5022_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.psb共通終了()

        ' Closing is skipped when Load adopted an already-open connection, so that connection
        ' stays open.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' Drops the global references to the helpers and sub-forms after the shared connection has
        ' been dealt with.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing

        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub

    ''' <summary>
    ''' Order matters here. Common start-up must succeed before the database is opened, and the
    ''' connection must exist before it is handed to the helpers. mstrCommand must be read before
    ''' subXml_画面定義_Read, because that method parses it. The gdtbMain schema is built last.
    ''' </summary>
    Private Sub mFrmSK5022_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' On failure End terminates the process at once, so FormClosed and its settings write-back
        ' do not run.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' If the shared connection is closed, the common object opens its own and this form adopts
        ' it, marking itself as owner. If it is already open, it is pushed into the common object
        ' and ownership stays elsewhere.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If

            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every master helper and sub-form receives the same connection object, so all queries in
        ' the session use one connection.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' Each helper also gets the common object, through which it reaches the same shared
        ' services this form uses.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        ' The database system date and time are read once and kept as the session start stamp.
        Call gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time


        ' The INI settings held by the common object are copied into globals. Later code reads the
        ' globals, for example gintIni処理店舗, gintIni下代表示 and gintIniCSV_WRITE_Last.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord

        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示

        ' Command() returns the raw command-line text. subＣｏｍｍａｎｄ項目定義変換処理 later splits it on
        ' commas.
        mstrCommand = Command()

        Call subXml_画面定義_Read()

        ' The system master is cleared and then read for the configured company. The first record
        ' supplies the period start (gint期首) and the closing day (gint締日).
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        Call gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' Creates the columns and the composite primary key of gdtbMain once. Every later pass
        ' clears only its rows.
        Call subMainDataTable_Set()
    End Sub

    ''' <summary>
    ''' Runs once the form is visible. It prepares the range form, shows it modally, and then closes
    ''' this form, so the program lives exactly as long as the range form is open.
    ''' </summary>
    Private Sub FrmSK5022_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intI As Integer

        ' All user interaction happens on gFrmプリント範囲. This form only reacts to its events.
        With gFrmプリント範囲
            ' The handler methods below exist because they are registered here. Removing any of
            ' them breaks these AddHandler lines.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The range form receives the same relative definition path, so both forms work from
            ' one XML file.
            .mstr画面定義_File = mstr画面定義_File

            ReDim .gudtCommandData(gudtCommandData.Length)
            ' Arrays are reference types, so after this assignment the range form and this form
            ' share the same array object. Changes made on either side, such as the default ticks
            ' set below, are visible to both.
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The title is field 17 (Memo1) of definition record 0, Xmlタイトル, with trailing blanks
            ' removed.
            gHeaderTitle = .gudt項目Data(0).mstrMemo1.TrimEnd

            ' Removes full-width and half-width spaces, so "在  庫  報  告  書" shows as "在庫報告書" after
            ' the program id.
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'ヘッダーモジュールを設定する
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName           'メニュー名称
            .CntHP.mcntHP_NAME(2) = gstrVER            'バージョン
            .CntHP.mcntHP_NAME(3) = "店舗番号:"        '固定文字
            ' The "####0" format shows no leading zeros, so store 3 shows as "3".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0") '店舗番号表示
            .CntHP.mcntHP_NAME(5) = "端末番号:"        '固定文字
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"          '固定文字
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")  '担当者コード表示

            ' A printer name appears in header slot 11 only when the definition sets one. The
            ' default definition leaves it empty.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If


            ' Header values take effect only after this display call.
            .CntHP.mcntHP_Disp()

            'Ｆキーモジュールを設定する
            .CntFP.mcntFP_Init()
            '---------------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(0) = True        'ヒント

            ' Each key uses the same group of settings: enabled flag, key label, button caption
            ' and back and fore colours. Indexes 1 to 8 are the first bank.
            .CntFP.mcntFPintF_FUNC(1) = True       '終了(F1)
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(3) = False       '印刷中止
            ' The F3 cancel key starts disabled in the key table.
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(5) = True      '表示 
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(6) = True      '印字
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(7) = True       'ＰＤＦ
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(8) = True       'ＣＳＶ
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
            '----------------------------------------------------------------------------------------
            .CntFP.mcntFPintF_FUNC(13) = False       '担当者検索(F13)
            ' Indexes 13 and 17 carry the labels "F1 " and "F5 ", a second use of those keys. Both
            ' start disabled.
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(13) = System.Drawing.Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False     '設定(F5)
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(17) = System.Drawing.Color.Black


            ' Copies the enabled state of keys 1 to 24 into the form's Fkey array before the key
            ' panel is drawn.
            For intI = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next
            ' The panel is redrawn with display mode 1. gFrmプリント範囲_Out uses the same call after
            ' the settings dialog closes.
            .CntFP.cntsubFP_Disp(1)

            ' The cancel flag starts cleared, so the first gFrmプリント範囲_Lost event is processed
            ' normally.
            .mblnChk_Cancel = False

            ' The operator code is shown again, now padded to five digits: 12 becomes "00012".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")  '担当者コード表示
            .CntHP.mcntHP_Disp()

            ' These assignments follow the display call, so the keys accepted for input include 3,
            ' 13 and 17 even though their table entries were False.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()

            ' Default selections: the first option of radio group 1 and both boxes of check group
            ' 1. In the default definition these are アイテム別, 個別店舗 and 店舗合計.
            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True

            ' Must follow subXml_to_項目Data, which filled gudtCommandData from the command line
            ' during Load.
            Call subCommand_処理()

            ' Blocks until the range form closes. Me.Close then ends the application.
            .ShowDialog()
            Me.Close()
        End With
    End Sub

    ''' <summary>
    ''' Sets gint処理タイプ from the first command-line item. Val reads leading digits, so "3" gives 3,
    ''' "3x" gives 3, "abc" gives 0, and an empty item gives 0.
    ''' </summary>
    Private Sub subCommand_処理()

        If gudtCommandData(1).mstrConnand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = Val(gudtCommandData(1).mstrConnand)
        End If

    End Sub

    ''' <summary>
    ''' Only the designer initialisation runs here. All data setup waits for Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後で追加します。

    End Sub

#Region "Xml画面定義項目を読み込む"
    ''' <summary>
    ''' Loads the screen definition. A missing file is replaced by built-in defaults, which are
    ''' written to disk and then parsed. A file that fails to deserialize shows a message and closes
    ''' the form without parsing anything.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        ' gstrAPL_PATH is set at the start of Load, so this must run after that point.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If System.IO.File.Exists(mstrXml画面定義_File) = True Then
            ' The reader is opened outside Try, so a failure to open the file itself is not caught
            ' here.
            Dim stream As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' デシリアライズする
                mXml画面定義 = CType(serializer.Deserialize(stream), XmlData)

                ' ファイルを閉じる
                stream.Close()

                '**********************************************************************************
                '* Xml変数定義を項目Array変数に移し変える
                '**********************************************************************************

                subXml_to_項目Data()

            Catch e As Exception
                ' The text for message 90 is shown only when FncGET_MSG finds it.
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                ' The stream is closed on the error path too, because the Close inside Try is
                ' skipped when Deserialize throws.
                stream.Close()
                Me.Close()
            End Try
        Else
            ' The defaults are written before parsing, so the next start finds the file.
            subXML_NoFile()

            '**********************************************************************************
            '* Xml変数定義を項目Array変数に移し変える
            '**********************************************************************************

            subXml_to_項目Data()
        End If

    End Sub
    ''' <summary>
    ''' Field layout, as named by the Xml名称 header row: 1 Name, 2 Flag, 3 Key, 4-5 position, 6
    ''' index, 7 tab stop, 8 home, 9 order, 10 note flag, 11 note text, 12 ToTxtFlag, 13-14 initial
    ''' From/To, 15 max bytes, 16 copy flag, 17-18 memos. sub各項目定義変換処理 reads fields 1 to 18 by these
    ''' positions. Numeric fields are zero-padded text and become numbers on assignment: the store
    ''' record's Flag "0010" becomes 10, which the filter builders below treat as a free-selection
    ''' list.
    ''' </summary>
    Private Sub subXML_NoFile()

        '*====================================================================================
        '* 各項目の定義Xmlが無い場合画面定義をする。
        '*====================================================================================

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Field 17 here becomes the window and header title.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,在  庫  報  告  書                   ,                  ,"
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0010,003,0220,0125,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0175,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,対象日付*:     ,0001,001,0220,0175,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000007,00000000,基準日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0400,0000,0000,0007,00000,0000,大分類                ,000000000,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0286,0000,0000,0006,00000,0000,分類                  ,000000000,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,アイテム*:  　 ,0011,006,0220,0225,0003,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,アイテムを設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,ブランド*: ,0011,008,0220,0275,0004,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,ブランドを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0498,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,019,0220,0390,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0220,0582,0000,0000,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' From is blank and To is "zzzzzzzzzzzzzzz", not digits. sub各項目定義変換処理 keeps record 16 as
        ' trimmed strings, and sub集計明細_共通項目作成 compares against the same "zzz…" text.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0436,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0486,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0010,021,0220,0340,0005,0001,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0308,0000,0001,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,年月日２*: ,0000,001,0220,0436,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' Check group layout: 1 group flag, 2 caption, 3-6 location and size, then six groups of
        ' four fields (flag, X, Y, caption) starting at index 7, matching subチェックボックス定義変換処理. In
        ' Xmlチェック1 the first two boxes become chk1_1 and chk1_2, which decide whether per-store
        ' rows, all-store total rows, or both are built.
        mXml画面定義.Xmlチェック1 = "Dummy,1,プリント店舗,220,480,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"

        ' The radio records use the same layout. The leading full-width space only touches element
        ' 0, which no parser reads.
        mXml画面定義.Xmlラジオ1 = "　Dummy,1,集計単位　　,220,410,590,062,1,152,024,アイテム別,1,388,024,ブランド別,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"

        ' Header record A holds the captions for the stock columns. fncCSV_Write_Title reads names
        ' 3 to 8 from it, and names 1 to 4 from record D for the code and name columns.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,ブランド,アイテム,前回棚卸在庫,仕入,移動・振替,原価率,売上,帳簿在庫,棚卸在庫,ロス,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,ｱｲﾃﾑ,ｱｲﾃﾑ名称,ﾌﾞﾗﾝﾄﾞ,ﾌﾞﾗﾝﾄﾞ名称,分類小計,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves header slot 11 unset in Shown.
        mXml画面定義.Xmlプリンター = ""

        ' False means an existing file is overwritten. The file is written with the same encoding
        ' used for reading.
        Dim stream As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        ' シリアル化し、XMLファイルに保存します。
        serializer.Serialize(stream, mXml画面定義)

        ' ファイルを閉じる
        stream.Close()

    End Sub

    ''' <summary>
    ''' Splits each definition record on commas and stores it by position. Item records go to
    ''' gudt項目Data(0..23), check groups to (1..2), radio groups to (1..3) and report headers to
    ''' (1..4). Other code reads these slots by index (for example 1 store, 6 item, 8 brand, 16 品番),
    ''' so the order of calls must not change.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        '======================================================================================================================
        '* 各項目の定義
        '======================================================================================================================

        Dim strData() As String

        ' Parsing record 0 on the next lines writes field 8 into mintHome as well.
        gudt項目Data(0).mintHome = 14 'タイトルのホーム位置が異なる

        ' Split with no limit keeps empty fields, so a trailing comma gives one extra empty
        ' element and field positions stay stable.
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)

        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)

        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)

        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)

        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)

        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)

        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)

        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)

        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)

        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)

        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)

        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)

        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)

        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)

        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)

        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)

        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)

        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)

        '======================================================================================================================
        '* チェックボックスの定義
        '======================================================================================================================

        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Check group 1 is the store print option read as chk1_1 and chk1_2. Group 2 is the
        ' zero-quantity option.
        Call subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        '======================================================================================================================
        '* ラジオボックスの定義
        '======================================================================================================================

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        ' Radio group 1 selects item or brand aggregation. gFrmプリント範囲_Out reads its choice into
        ' gintRbnFlag1 or gintRbnFlag2.
        Call subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        '======================================================================================================================
        '* 帳票ヘッダー定義
        '======================================================================================================================

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Index 1 holds header A, which the CSV title reads for the stock columns. Index 4 holds
        ' header D, used for the code and name captions.
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        '======================================================================================================================
        '* プリンター定義
        '======================================================================================================================

        gstrPrinterNm = mXml画面定義.Xmlプリンター

        '======================================================================================================================
        '* Ｃｏｍｍａｎｄ定義
        '======================================================================================================================

        strData = Split(mstrCommand, ",")
        ' mstrCommand was set in Load before this method runs. Splitting an empty command line
        ' yields one empty element, so gudtCommandData(1) becomes "" and subCommand_処理 sets type
        ' 0.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Fills one check-group slot from the split record. Assignments rely on implicit conversion:
    ''' "0062" becomes 62, and a flag of "1" or "0" becomes True or False. A record with fewer than
    ''' 31 elements raises an index error, and non-numeric text in a numeric field raises a cast
    ''' error.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            ' Element 0 is the placeholder and is skipped on purpose.
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            ' Each box is a group of four fields: enable flag, X, Y and caption. The six groups
            ' start at 7, 11, 15, 19, 23 and 27.
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub

    ''' <summary>
    ''' Same layout and conversions as the check groups, stored in the radio slot given by intI.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub

    ''' <summary>
    ''' Converts one item record into gudt項目Data(intI) using the field positions listed in the Xml名称
    ''' header row.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            ' ToTxtFlag is kept only for Flag 1 (a plain range). Other flags force it to 0. For
            ' the default Xml部門 record, Flag "0011" makes ToTxtFlag 0 even though field 12 reads
            ' "000000001".
            If .mintFlag = 1 Then
                .mintToTxtFlag = strData(12)
            Else
                .mintToTxtFlag = 0
            End If
            ' Slot 16 (品番) keeps its limits as trimmed text, because its default From is blank and
            ' its To is "zzz…". Every other slot converts them to numbers, which would fail on
            ' that text.
            If intI = 16 Then       '品番の時
                .mstrInitFrom = strData(13).Trim
                .mstrInitTo = strData(14).Trim
            Else
                .mlngInitFrom = strData(13)
                .mlngInitTo = strData(14)
            End If
            ' Fields 15 to 18 are copied for every slot, whatever its flag.
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With

    End Sub

    ''' <summary>
    ''' Copies up to five command-line items into gudtCommandData(1..5). Item 0 goes to slot 1, and
    ''' so on. Items beyond the fifth are ignored, and slots with no item keep their earlier value.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        ' Loops to the upper bound of the split array, so a command line with fewer than five
        ' items fills only that many slots.
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies header names 1 to 30 into the chosen header slot. Records need at least 31 elements,
    ''' which the default strings provide through their trailing commas.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

#End Region

#Region "EntryHeader"

    ''' <summary>
    ''' Registered in Shown. It currently takes no action for any field code.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e
        End Select
    End Sub
#End Region

#Region "gFrmプリント範囲_ShownGo"
    ''' <summary>
    ''' Fires when the range form is shown. The header title is redisplayed, and focus goes to the
    ''' store From field.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()
            .txt店舗From.Focus()
        End With
    End Sub

#End Region

#Region "gFrmプリント範囲_Disp_New_Go"
    ''' <summary>
    ''' With 処理店舗 at 99999 (the same value that opens the store range in sub集計明細_共通項目作成), focus goes
    ''' to the 年月日 From field and the store free-selection list is built. Otherwise focus goes to
    ''' the 日付 From field.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then
                .txt年月日From.Focus()
                Call .Sub店舗自由選択()
            Else
                .txt日付From.Focus()
            End If

        End With
    End Sub
#End Region

#Region "gFrmプリント範囲_TxtChg"
    ''' <summary>
    ''' Registered in Shown. Code 0 is the only case listed, and it is empty.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        With gFrmプリント範囲
            Select Case e
                Case 0
            End Select
        End With
    End Sub

#End Region

#Region "gFrmプリント範囲_Lost"
    ''' <summary>
    ''' Can still fire while the forms are being torn down, hence the Nothing check.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        If gFrmプリント範囲 Is Nothing Then
            Exit Sub
        End If

        With gFrmプリント範囲
            If .mblnChk_Cancel = False Then
                Select Case e
                    Case 0
                End Select
            End If
            ' The cancel flag is cleared after every lost-focus event, so one cancel suppresses
            ' exactly one check.
            .mblnChk_Cancel = False
        End With
    End Sub

#End Region

#Region "gFrmプリント範囲_Rbn1Chg"
    ''' <summary>
    ''' The three radio handlers and two check handlers take no action for codes 1 to 5. Option
    ''' state is read directly from the controls in gFrmプリント範囲_Out.
    ''' </summary>
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
#End Region

#Region "gFrmプリント範囲_Rbn2Chg"
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

#End Region

#Region "gFrmプリント範囲_Rbn3Chg"
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

#End Region

#Region "gFrmプリント範囲_Chk1Chg"
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

#End Region

#Region "gFrmプリント範囲_Chk2Chg"
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

#End Region

#Region "gFrmプリント範囲_Got"
    ''' <summary>
    ''' Focus events repeat for the same field, so only a change of code is processed. Codes 102,
    ''' 104 and 105 build the item, brand and season free-selection lists the first time their
    ''' fields get focus.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        If mintBakGot_e <> e Then
            mintBakGot_e = e

            With gFrmプリント範囲
                Select Case e
                    Case 102
                        If mblnBumonFree_Get = False Then
                            Call .Sub部門自由選択()
                            mblnBumonFree_Get = True
                        End If
                    Case 104
                        If mblnMakerFree_Get = False Then
                            Call .Subメーカー自由選択()
                            mblnMakerFree_Get = True
                        End If
                    Case 105
                        If mblnkisetFree_Get = False Then
                            Call .Sub季節自由選択()
                            mblnkisetFree_Get = True
                        End If
                End Select
            End With
        End If

    End Sub

#End Region

#Region "ＣＳＶ書出し処理"
    ''' <summary>
    ''' Writes gdtbMain as CSV after subプリント実行処理 has filled and sorted it. The save dialog runs
    ''' through the common object. Status 0 writes the header lines and then the data. Statuses 1, 2
    ''' and any other value each post a different message.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim strFileName As String       '書出しファイル名
        Dim intRTN As Integer           '書出し関数のリターン

        ' The first status message is posted before the dialog opens.
        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '----------------------------------------------------------------------------
        'ファイルダイアログを表示する
        '----------------------------------------------------------------------------

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' With gintIniCSV_WRITE_Last at 1 the dialog opens in the folder of the last successful
        ' export. Otherwise it opens in the configured CSV folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' The suggested name is the space-stripped title, an underscore, the program id and
        ' ".csv". With the default title it starts "在庫報告書_".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        ' The dialog fills mstrCSV_Write_File_Name and mintCSV_Write_Status, which are read next.
        gobjCommDB.pfcCSV_Write_Main()

        strFileName = gobjCommDB.mstrCSV_Write_File_Name
        intRTN = gobjCommDB.mintCSV_Write_Status

        Select Case intRTN
            Case 0
                ' The header and title lines are written first. Data rows follow only if both
                ' succeed.
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' The last-folder setting changes only after every row was written.
                        ' FormClosed later copies it into the settings.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select


    End Sub

    ''' <summary>
    ''' Writes the first line: the space-stripped title with the program id in parentheses.
    ''' pfcCSV_Write_Item gets False here and True for every later line. The title line follows only
    ''' when this write succeeds.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strString As String

        strString = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf


        With gobjCommDB
            If .pfcCSV_Write_Item(gstrPGMID, False, strString) = True Then
                If fncCSV_Write_Title() = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Builds the column-title line. Its column order must match the row layout in
    ''' fncCSV_Write_Item: store, store name, code, name, five quantity columns, five cost columns
    ''' only when gintIni下代表示 is non-zero, and five retail columns with the 原価率 caption (name 6)
    ''' placed before 売上.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim strString As String = ""

        strString = strString & "店舗,"
        strString = strString & "店舗名称,"

        ' Header D supplies the code and name captions for the selected grouping: names 1-2 for
        ' item (gintRbnFlag1) and names 3-4 for brand (gintRbnFlag2).
        If gintRbnFlag1 = 1 Then
            strString = strString & gudt帳票ヘッダー項目Data(4).mstrHeaderNm1 & ","
            strString = strString & gudt帳票ヘッダー項目Data(4).mstrHeaderNm2 & ","

        ElseIf gintRbnFlag2 = 1 Then
            strString = strString & gudt帳票ヘッダー項目Data(4).mstrHeaderNm3 & ","
            strString = strString & gudt帳票ヘッダー項目Data(4).mstrHeaderNm4 & ","

        End If

        ' Header A names 3, 4, 5, 7 and 8 caption the Z, S, I, U and TY column groups that
        ' fncCSV_Write_Item writes in that order.
        Dim lngI As Integer = 1
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm3 & "（数量) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm4 & "（数量) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm5 & "（数量) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm7 & "（数量) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm8 & "（数量) ,"
        If gintIni下代表示 <> 0 Then
            strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm3 & "（原価) ,"
            strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm4 & "（原価) ,"
            strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm5 & "（原価) ,"
            strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm7 & "（原価) ,"
            strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm8 & "（原価) ,"
        End If
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm3 & "（売価) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm4 & "（売価) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm5 & "（売価) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm6 & ","
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm7 & " （売価) ,"
        strString = strString & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm8 & "（売価) ,"


        With gobjCommDB
            If .pfcCSV_Write_Item(gstrPGMID, True, strString) = True Then
                Return True
            Else
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
                Return False
            End If
        End With

    End Function

    ''' <summary>
    ''' Writes one CSV line per row of gdtbMain in its sorted order and advances the progress bar.
    ''' Numbers use "#0", which rounds to a whole number: 12.6 prints as 13. Returns False and stops
    ''' at the first failed write, leaving earlier lines in the file.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean


        Dim decTen_G_DKEI As Decimal
        Dim decTen_G_UKEI As Decimal
        Dim intI, intCNT As Integer
        ' A one-element key for Find on gdtbTenpo, whose primary key is the store code.
        Dim arrFindKey(0) As Object

        '--------------------------------------------------------------------------------
        '* 出力レコード数をプログレスバーのMAXにセットする
        '--------------------------------------------------------------------------------
        intCNT = gdtbMain.Rows.Count

        ' gdtbTenpo is read from the range form and supplies the store names.
        With gFrmプリント範囲
            Dim rowData As DataRow
            Dim rowFind As DataRow
            Dim strStringData As String

            .CntFP.mcntFPintPbar(0) = intCNT  '最大レコード数をプログレスバーのMAXにセット

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0

            fncCSV_Write_Item = True

            ' Rows are written in the order left by the sort in subプリント実行処理, so each store's rows
            ' stay together and the 99999 total rows come last.
            For intI = 0 To intCNT - 1

                .CntFP.mcntFPintPbar(1) = intI    'レコード数をプログレスバーにセット
                .CntFP.cntsubFP_Disp(6)


                rowData = gdtbMain.Rows(intI)

                strStringData = ""
                ' Store 99999 marks the all-store total rows built by subRowData_Syori. They get
                ' an empty code and the label 店舗合計.
                If CInt(rowData.Item("TENPO")) = 99999 Then
                    strStringData = strStringData & ","
                    strStringData = strStringData & "店舗合計,"
                Else
                    strStringData = strStringData & rowData.Item("TENPO").ToString & ","

                    arrFindKey(0) = CInt(rowData.Item("TENPO"))
                    rowFind = .gdtbTenpo.Rows.Find(arrFindKey)
                    ' An unknown store code gets the text of message 87 as its name. If that
                    ' message is missing, no name field is added and the line has one column
                    ' fewer.
                    If rowFind Is Nothing Then
                        With gobjCommDB

                            If .FncGET_MSG(87, 87) = True Then
                                strStringData = strStringData & .mstrMsg_1 & ","
                            End If

                        End With
                    Else
                        strStringData = strStringData & rowFind.Item("NM").ToString & ","
                    End If

                End If

                strStringData = strStringData & Format(CInt(rowData.Item("CD")), "#0") & ","
                strStringData = strStringData & CStr(rowData.Item("NAME")) & ","
                strStringData = strStringData & Format(CDec(rowData.Item("Z_KOSU")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("S_KOSU")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("I_KOSU")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("U_KOSU")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("TY_KOSU")), "#0") & ","
                ' Cost columns appear only when gintIni下代表示 is non-zero, the same condition
                ' fncCSV_Write_Title uses for their captions.
                If gintIni下代表示 <> 0 Then
                    strStringData = strStringData & Format(CDec(rowData.Item("Z_DKEI")), "#0") & ","
                    strStringData = strStringData & Format(CDec(rowData.Item("S_DKEI")), "#0") & ","
                    strStringData = strStringData & Format(CDec(rowData.Item("I_DKEI")), "#0") & ","
                    strStringData = strStringData & Format(CDec(rowData.Item("U_DKEI")), "#0") & ","
                    strStringData = strStringData & Format(CDec(rowData.Item("TY_DKEI")), "#0") & ","
                End If
                strStringData = strStringData & Format(CDec(rowData.Item("Z_UKEI")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("S_UKEI")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("I_UKEI")), "#0") & ","
                ' The purchase cost total (S_DKEI) over the purchase retail total (S_UKEI) fills
                ' the 原価率 column: a cost of 6,000 over a retail of 10,000 gives 60.
                decTen_G_DKEI = rowData.Item("S_DKEI")
                decTen_G_UKEI = rowData.Item("S_UKEI")

                ' Either value being zero prints 0. That covers a cost with no retail amount and
                ' avoids dividing by zero.
                If decTen_G_DKEI = 0 Or decTen_G_UKEI = 0 Then
                    strStringData = strStringData & CStr(0) & ","
                Else
                    strStringData = strStringData & Format(((decTen_G_DKEI / decTen_G_UKEI) * 100), "#0") & ","
                End If


                strStringData = strStringData & Format(CDec(rowData.Item("U_UKEI")), "#0") & ","
                strStringData = strStringData & Format(CDec(rowData.Item("TY_UKEI")), "#0") & ","


                With gobjCommDB
                    ' The empty Then branch means success simply moves on to the next row.
                    If .pfcCSV_Write_Item(gstrPGMID, True, strStringData) = True Then
                    Else
                        If .FncGET_MSG(20, 20) = True Then
                            MsgBox(.mstrMsg_1)
                        End If
                        fncCSV_Write_Item = False
                        Exit For
                    End If
                End With

            Next

        End With


    End Function
#End Region

#Region "gFrmプリント範囲_Out"
    ''' <summary>
    ''' Passes every row of the aggregation output to subRowData_Syori. Type decides which columns
    ''' subMain_Update adds to, and every type reads gudtOutTable_1.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal Type As Integer)
        Dim intI As Integer
        Dim intCnt As Integer

        With gFrm集計明細
            Select Case Type
                Case 1
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        subRowData_Syori(1, .gudtOutTable_1.Rows(intI))
                    Next
                Case 2
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        subRowData_Syori(2, .gudtOutTable_1.Rows(intI))
                    Next
                Case 3
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        subRowData_Syori(3, .gudtOutTable_1.Rows(intI))
                    Next
            End Select
        End With

    End Sub


    ''' <summary>
    ''' Adds one aggregation row to gdtbMain under the key (store, code). The code is the item or
    ''' the brand, depending on the radio flag. With chk1_1 it adds to the per-store row. With
    ''' chk1_2 it adds the same figures again under store 99999, so that row totals all stores. For
    ''' example, item 12 at stores 3 and 5 adds into (3,12), (5,12) and (99999,12).
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)

        Dim arrFindKey(1) As Object
        Dim rowFind As DataRow

        ' gItemData is shared with subMain_Insert, which reads intTENPO and intCD from it instead
        ' of from its arguments.
        gItemData.intTENPO = dROW.Item("GTENPO")

        If gintRbnFlag1 = 1 Then
            gItemData.intCD = dROW.Item("GBUMON")
        ElseIf gintRbnFlag2 = 1 Then
            gItemData.intCD = dROW.Item("GMAKER")
        End If

        If gFrmプリント範囲.chk1_1.Checked = True Then
            arrFindKey(0) = gItemData.intTENPO
            arrFindKey(1) = gItemData.intCD

            ' The key order (TENPO, CD) matches the primary key set in subMainDataTable_Set.
            rowFind = gdtbMain.Rows.Find(arrFindKey)

            If rowFind Is Nothing Then
                subMain_Insert(intTYpe, dROW)
            Else
                subMain_Update(intTYpe, rowFind, dROW)
            End If
        End If

        If gFrmプリント範囲.chk1_2.Checked = True Then
            ' Overwriting intTENPO means subMain_Insert creates the total row under 99999 rather
            ' than under the source store.
            gItemData.intTENPO = 99999

            arrFindKey(0) = gItemData.intTENPO
            arrFindKey(1) = gItemData.intCD

            rowFind = gdtbMain.Rows.Find(arrFindKey)

            If rowFind Is Nothing Then
                subMain_Insert(intTYpe, dROW)
            Else
                subMain_Update(intTYpe, rowFind, dROW)
            End If


        End If

    End Sub
    ''' <summary>
    ''' Creates the gdtbMain row for the key in gItemData. The name comes from the item master (with
    ''' its group) or the brand master (group 0). If the code is not found, the row gets group 0 and
    ''' the name " ".
    ''' </summary>
    Private Sub subMain_Insert(ByVal intType As Integer, ByVal dRow As DataRow)
        Dim rowINSERT As DataRow

        If gintRbnFlag1 = 1 Then
            With gobjBumon
                .sub部門_Clear_All()
                .mudtBUMON(0).mintKAISYA = gintIni会社
                .mudtBUMON(0).mintCD = gItemData.intCD
                If .fnc部門_get = True Then
                    gItemData.intGRUP = .mudtBUMON(0).mintGRUP
                    gItemData.strNAME = .mudtBUMON(0).mstrNM
                Else
                    gItemData.intGRUP = 0
                    gItemData.strNAME = " "
                End If


            End With
        ElseIf gintRbnFlag2 = 1 Then
            With gobjMaker
                .subメーカ_Clear_All()
                .mudtMAKER(0).mintKAISYA = gintIni会社
                .mudtMAKER(0).mintCD = gItemData.intCD
                If .fncメーカ_get = True Then
                    gItemData.intGRUP = 0
                    gItemData.strNAME = .mudtMAKER(0).mstrNM
                Else
                    gItemData.intGRUP = 0
                    gItemData.strNAME = " "
                End If

            End With
        End If

        ' NewRow gives every Decimal column its default of 0, so the first subMain_Update adds to
        ' zero.
        rowINSERT = gdtbMain.NewRow

        rowINSERT.Item("TENPO") = gItemData.intTENPO
        rowINSERT.Item("CD") = gItemData.intCD
        rowINSERT.Item("GRUP") = gItemData.intGRUP
        rowINSERT.Item("NAME") = gItemData.strNAME


        ' The figures are added before the row joins the table. The row is added only once, and
        ' later calls find it by key.
        Call subMain_Update(intType, rowINSERT, dRow)

        gdtbMain.Rows.Add(rowINSERT)

    End Sub

    ''' <summary>
    ''' Adds one aggregation row's figures to a gdtbMain row. Type 1 fills the stock columns (Z_,
    ''' S_, I_, U_, TY_). Types 2 and 3 add into the TA_ columns from different sources. Each group
    ''' carries quantity (KOSU), cost (DKEI) and retail (UKEI).
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow, ByVal dRow As DataRow)

        Select Case intType
            Case 1
                rowFind.Item("Z_KOSU") = CDec(rowFind.Item("Z_KOSU")) + CDec(dRow.Item("SZAI_TA_KOSU"))
                rowFind.Item("Z_DKEI") = CDec(rowFind.Item("Z_DKEI")) + CDec(dRow.Item("SZAI_TA_DKEI"))
                rowFind.Item("Z_UKEI") = CDec(rowFind.Item("Z_UKEI")) + CDec(dRow.Item("SZAI_TA_UKEI"))

                ' Purchases combine three source columns. For example, a row holding S_KOSU 10
                ' that receives SSIR_B_KOSU 2, SSIR_KOSU 5 and SSIR_N_KOSU -1 ends at 16.
                rowFind.Item("S_KOSU") = CDec(rowFind.Item("S_KOSU")) + CDec(dRow.Item("SSIR_B_KOSU")) _
                                                                      + CDec(dRow.Item("SSIR_KOSU")) _
                                                                      + CDec(dRow.Item("SSIR_N_KOSU"))
                rowFind.Item("S_DKEI") = CDec(rowFind.Item("S_DKEI")) + CDec(dRow.Item("SSIR_B_DKEI")) _
                                                                      + CDec(dRow.Item("SSIR_DKEI")) _
                                                                      + CDec(dRow.Item("SSIR_N_DKEI"))
                rowFind.Item("S_UKEI") = CDec(rowFind.Item("S_UKEI")) + CDec(dRow.Item("SSIR_B_UKEI")) _
                                                                      + CDec(dRow.Item("SSIR_UKEI")) _
                                                                      + CDec(dRow.Item("SSIR_N_UKEI"))

                rowFind.Item("I_KOSU") = CDec(rowFind.Item("I_KOSU")) + CDec(dRow.Item("SIDO_KOSU"))
                rowFind.Item("I_DKEI") = CDec(rowFind.Item("I_DKEI")) + CDec(dRow.Item("SIDO_DKEI"))
                rowFind.Item("I_UKEI") = CDec(rowFind.Item("I_UKEI")) + CDec(dRow.Item("SIDO_UKEI"))

                ' Sales combine two source columns in the same way for quantity, cost and retail.
                rowFind.Item("U_KOSU") = CDec(rowFind.Item("U_KOSU")) + CDec(dRow.Item("SURI_KOSU")) _
                                                                      + CDec(dRow.Item("SURI_N_KOSU"))
                rowFind.Item("U_DKEI") = CDec(rowFind.Item("U_DKEI")) + CDec(dRow.Item("SURI_DKEI")) _
                                                                      + CDec(dRow.Item("SURI_N_DKEI"))
                rowFind.Item("U_UKEI") = CDec(rowFind.Item("U_UKEI")) + CDec(dRow.Item("SURI_UKEI")) _
                                                                      + CDec(dRow.Item("SURI_N_UKEI"))

                rowFind.Item("TY_KOSU") = CDec(rowFind.Item("TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                rowFind.Item("TY_DKEI") = CDec(rowFind.Item("TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                rowFind.Item("TY_UKEI") = CDec(rowFind.Item("TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))

            ' Types 2 and 3 both add to the TA_ columns, so applying both to one row gives their
            ' sum.
            Case 2
                rowFind.Item("TA_KOSU") = CDec(rowFind.Item("TA_KOSU")) + CDec(dRow.Item("TANA_A_KOSU"))
                rowFind.Item("TA_DKEI") = CDec(rowFind.Item("TA_DKEI")) + CDec(dRow.Item("TANA_A_DKEI"))
                rowFind.Item("TA_UKEI") = CDec(rowFind.Item("TA_UKEI")) + CDec(dRow.Item("TANA_A_UKEI"))

            Case 3
                rowFind.Item("TA_KOSU") = CDec(rowFind.Item("TA_KOSU")) + CDec(dRow.Item("EZAI_TA_KOSU"))
                rowFind.Item("TA_DKEI") = CDec(rowFind.Item("TA_DKEI")) + CDec(dRow.Item("EZAI_TA_DKEI"))
                rowFind.Item("TA_UKEI") = CDec(rowFind.Item("TA_UKEI")) + CDec(dRow.Item("EZAI_TA_UKEI"))

        End Select


    End Sub

    ''' <summary>
    ''' Builds the gdtbMain schema: a composite primary key of store and code, then group and name,
    ''' then Decimal columns that all default to 0. It runs once from Load, because adding the same
    ''' columns again would fail.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        Dim colIndex() As DataColumn

        '****************************************************************************
        '************************** Main    *****************************************
        '****************************************************************************

        gdtbMain.Clear()

        ' Two columns make up the key.
        ReDim colIndex(1)



        ' Columns.Add returns the new column, which is kept for the key array.
        colIndex(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        colIndex(1) = gdtbMain.Columns.Add("CD", GetType(Integer))

        gdtbMain.Columns(("TENPO")).DefaultValue = 0
        gdtbMain.Columns(("CD")).DefaultValue = 0

        ' With this key, Rows.Find takes {store, code} and Rows.Add rejects a second row with the
        ' same pair.
        gdtbMain.PrimaryKey = colIndex

        gdtbMain.Columns.Add("GRUP", GetType([Integer]))
        gdtbMain.Columns(("GRUP")).DefaultValue = 0

        gdtbMain.Columns.Add("NAME", GetType([String]))
        gdtbMain.Columns(("NAME")).DefaultValue = ""

        gdtbMain.Columns.Add("Z_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("Z_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("Z_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("Z_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("Z_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("Z_UKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("S_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("S_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("S_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("S_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("S_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("S_UKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("I_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("I_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("I_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("I_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("I_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("I_UKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("U_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("U_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("U_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("U_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("U_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("U_UKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("TY_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("TY_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("TY_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("TY_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("TY_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("TY_UKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("TA_KOSU", GetType([Decimal]))
        gdtbMain.Columns(("TA_KOSU")).DefaultValue = 0
        gdtbMain.Columns.Add("TA_DKEI", GetType([Decimal]))
        gdtbMain.Columns(("TA_DKEI")).DefaultValue = 0
        gdtbMain.Columns.Add("TA_UKEI", GetType([Decimal]))
        gdtbMain.Columns(("TA_UKEI")).DefaultValue = 0

    End Sub


    ''' <summary>
    ''' Dispatches a key pressed on the range form. 17 opens the settings dialog and 1 exits. 5, 6,
    ''' 7 and 8 validate, set the grouping flag, run subプリント実行処理 and then preview, print, write a
    ''' PDF or write CSV, each only when rows were found. The grouping flags are reset on every
    ''' call, so each run reflects the current radio choice.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim intRtn As Integer

        '****************************************************************************
        '************************** プレビュー用　 **********************************
        '****************************************************************************
        Dim FrmRptPrint As New mFrmRptPrint


        ' The progress bar and status message are cleared before any action.
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            gintRbnFlag1 = 0
            gintRbnFlag2 = 0
            gintRbnFlag3 = 0
            gintRbnFlag4 = 0

            Select Case e
                ' The settings dialog is modal, and the key panel is redrawn when it closes.
                Case 17     '設定(F5)
                    Dim frm設定 As FrmSK5022_設定
                    frm設定 = New FrmSK5022_設定
                    frm設定.ShowDialog()
                    frm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)
                ' The operator code is taken from the range form first, so FormClosed writes back
                ' the code in use at exit.
                Case 1      '終了(F1)
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case 5
                    ' The grouping flag must be set before subプリント実行処理, which reads it to choose
                    ' the master list and the grouping column. The same sequence repeats for keys
                    ' 6, 7 and 8.
                    If fnc実行条件チェック() = True Then

                        If gFrmプリント範囲.rbn1_1.Checked = True Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
                            gintRbnFlag2 = 1
                        End If

                        Call subプリント実行処理()
                        ' With no rows the report form is not opened, and subプリント実行処理 has already
                        ' shown its message.
                        If mdecRec_Cnt > 0 Then
                            ' gintPrintType is set before the report form opens: 1 here, 2 for the
                            ' print key, 3 for the PDF key.
                            gintPrintType = 1
                            'プレビューを表示する
                            FrmRptPrint.ShowDialog()
                            FrmRptPrint.Dispose()
                            FrmRptPrint = Nothing
                        End If
                    End If
                Case 6
                    If fnc実行条件チェック() = True Then

                        If gFrmプリント範囲.rbn1_1.Checked = True Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
                            gintRbnFlag2 = 1
                        End If

                        Call subプリント実行処理()
                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()

                            ' Messages 24 and 25 are posted before and after the printing pass,
                            ' and the panel is refreshed each time so they appear while the pass
                            ' runs.
                            gintPrintType = 2
                            '印刷する
                            FrmRptPrint.ShowDialog()
                            FrmRptPrint.Dispose()
                            FrmRptPrint = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()

                        End If
                    End If
                Case 7
                    If fnc実行条件チェック() = True Then

                        If gFrmプリント範囲.rbn1_1.Checked = True Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
                            gintRbnFlag2 = 1
                        End If

                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then

                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The PDF file dialog comes first. The report form runs in mode 3 only
                            ' when that dialog returns status 0.
                            intRtn = subPDFFile_Out()

                            If intRtn = 0 Then
                                gintPrintType = 3
                                FrmRptPrint.ShowDialog()
                                FrmRptPrint.Dispose()
                                FrmRptPrint = Nothing
                            End If
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If


                    End If

                ' CSV export goes through subＣＳＶ書出処理 instead of the report form, and it also needs
                ' rows found.
                Case 8      'CSV
                    If fnc実行条件チェック() = True Then
                        If gFrmプリント範囲.rbn1_1.Checked = True Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
                            gintRbnFlag2 = 1
                        End If

                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
            End Select

        End With
        e = 0

    End Sub

    ''' <summary>
    ''' Returns False and posts message 17 when the range form reports an input error, or when
    ''' neither store option (chk1_1 per store, chk1_2 total) is ticked, because then
    ''' subRowData_Syori would add nothing.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        fnc実行条件チェック = True

        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)

                Return False
            End If

            If .chk1_1.Checked = False And .chk1_2.Checked = False Then


                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False
            End If

        End With

    End Function

#End Region

    ''' <summary>
    ''' Translates the range form's fields into filters on gFrm集計明細.gPara基本. The item slot and the
    ''' parameter slot differ for several fields (item 12 to 9, 9 to 10, 10 to 12, 14 to 15, 13 to
    ''' 19, 15 to 20). A filter is set only when the range is narrower than "From 0, To at or above
    ''' the field's maximum". When ToTxtFlag is not 1, only From is used: 部門 10 to 20 gives 10..10.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細
            ' Flag 0 means the store field takes no part. Flags 10 and 11 pass the ticked stores
            ' from the free-selection list. Any other non-zero flag uses the typed range.
            If gudt項目Data(1).mintFlag <> 0 Then
                ' Store filtering from the screen applies only when 処理店舗 is 99999. Otherwise the
                ' filter is fixed to the configured store, for example 3..3.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()
                    Else
                        ' From 0 with To of 99999 or more means all stores, so the WHERE flag is
                        ' turned off.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If

                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗

                End If
            End If

            ' For this field and several others below, only Flag 1 (typed range) builds a filter.
            ' Flags 10 and 11 are handled only for store, item, supplier, brand and season.
            If gudt項目Data(4).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)

                    End If
                End If
            End If

            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then

                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            ' The item field uses the free-selection list with flag 10 or 11. The default
            ' definition sets 11, so the ticked items are passed.
            If gudt項目Data(6).mintFlag <> 0 Then
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    Call sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(7).mintFlag <> 0 Then
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then
                    Call sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If

            ' The クラス field (item slot 12) fills parameter slot 9.
            If gudt項目Data(12).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    .gPara基本(9).blnWhereFlag = True
                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If
                End If
            End If


            ' The product range is also compared in Long, against 13 nines.
            If gudt項目Data(9).mintFlag <> 0 Then
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True
                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If
                End If
            End If

            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(11).blnWhereFlag = True
                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If
                End If
            End If

            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(12).blnWhereFlag = True
                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If
                End If
            End If

            If gudt項目Data(13).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt委託From.Text) = 0 And CLng(gFrmプリント範囲.txt委託To.Text) = 999999999 Then
                Else
                    .gPara基本(19).blnWhereFlag = True
                    If gudt項目Data(13).mintToTxtFlag = 1 Then
                        .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託To.Text)
                    Else
                        .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託From.Text)
                    End If
                End If
            End If

            If gudt項目Data(14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else
                    .gPara基本(15).blnWhereFlag = True
                    If gudt項目Data(14).mintToTxtFlag = 1 Then
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(15).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True
                    If gudt項目Data(15).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    End If
                End If
            End If

            ' The 品番 text is compared as a string. A blank From with a To at or beyond
            ' "zzzzzzzzzzzzzzz" means no filter, and any other entry goes to gstrHINBANFrom/To
            ' instead of gPara基本.
            If gudt項目Data(16).mintFlag = 1 Then
                If gFrmプリント範囲.txt品番From.Text = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then
                Else
                    .gPara基本(26).blnWhereFlag = True
                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番to.Text
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If
            End If

            If gudt項目Data(17).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                Else
                    .gPara基本(27).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                Else
                    .gPara基本(28).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                    End If
                End If
            End If


            ' Season also supports the free-selection list. Its default record uses flag 10.
            If gudt項目Data(19).mintFlag <> 0 Then
                If gudt項目Data(19).mintFlag = 10 Or gudt項目Data(19).mintFlag = 11 Then
                    Call sub季節_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then
                    Else
                        .gPara基本(29).blnWhereFlag = True
                        If gudt項目Data(19).mintToTxtFlag = 1 Then
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節To.Text)
                        Else
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節From.Text)
                        End If
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Copies the ticked stores from the store selection form into gFrm集計明細, in list order, and
    ''' records how many were copied. For example, five stores with positions 1 and 3 ticked give
    ''' SET(0) and SET(1) and a MAX of 2. With nothing ticked the set stays empty and MAX is 0, but
    ''' the WHERE flag is still on.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()
        Dim intI, intC, intTenpoMax As Integer

        intTenpoMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細
            intC = -1
            .gPara基本(3).blnWhereFlag = True
            ' ReDim to -1 leaves an empty array, so no entries from an earlier run survive.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            ' ReDim Preserve grows the array by one for each ticked entry.
            For intI = 0 To intTenpoMax - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                    intC = intC + 1
                    .mintTENPO_Free_MAX = intC + 1
                    ReDim Preserve .mudtTENPO_SET(intC)
                    .mudtTENPO_SET(intC) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' The same copy for the item selection list into parameter slot 6.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()
        Dim intI, intC, intBumonMax As Integer

        intBumonMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細
            intC = -1
            .gPara基本(6).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For intI = 0 To intBumonMax - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                    intC = intC + 1
                    .mintBUMON_Free_MAX = intC + 1
                    ReDim Preserve .mudtBUMON_SET(intC)
                    .mudtBUMON_SET(intC) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' The same copy for the supplier selection list into parameter slot 7.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()
        Dim intI, intC, intSiireMax As Integer

        intSiireMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細
            intC = -1
            .gPara基本(7).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True

            For intI = 0 To intSiireMax - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).blnSEL = True Then
                    intC = intC + 1
                    .mintSIIRE_Free_MAX = intC + 1
                    ReDim Preserve .mudtSIIRE_SET(intC)
                    .mudtSIIRE_SET(intC) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' The same copy for the brand selection list into parameter slot 8.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()
        Dim intI, intC, intMakerMax As Integer


        intMakerMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細
            intC = -1
            .gPara基本(8).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For intI = 0 To intMakerMax - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).blnSEL = True Then
                    intC = intC + 1
                    .mintMAKER_Free_MAX = intC + 1
                    ReDim Preserve .mudtMAKER_SET(intC)
                    .mudtMAKER_SET(intC) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).intCd
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' The same copy for the season selection list into parameter slot 29.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()
        Dim intI, intC, intKisetuMax As Integer


        intKisetuMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrm集計明細
            intC = -1
            .gPara基本(29).blnWhereFlag = True
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True

            For intI = 0 To intKisetuMax - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).blnSEL = True Then
                    intC = intC + 1
                    .mintKISETU_Free_MAX = intC + 1
                    ReDim Preserve .mudtKISETU_SET(intC)
                    .mudtKISETU_SET(intC) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).intCd
                End If
            Next
        End With
    End Sub

#Region "ＰＤＦ書出し処理"
    ''' <summary>
    ''' Shows the save dialog for the PDF through the common object and posts a message for the
    ''' status it returns. The caller prints to PDF only when the returned status is 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        Dim strFileName As String       '書出しファイル名
        Dim intRTN As Integer           '書出し関数のリターン

        '----------------------------------------------------------------------------
        'ファイルダイアログを表示する
        '----------------------------------------------------------------------------

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        ' The CSV dialog settings are reused with the PDF folder, name, filter and extension.
        gobjCommDB.pfcCSV_Write_Main()

        strFileName = gobjCommDB.mstrCSV_Write_File_Name
        intRTN = gobjCommDB.mintCSV_Write_Status

        Select Case intRTN
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End Select
        ' The caller tests this status against 0.
        Return intRTN
    End Function
#End Region

#Region "subプリント実行処理"
    ''' <summary>
    ''' Fills gdtbMain for every output key. First the rows are cleared and optionally seeded from
    ''' master data. Then gFrm集計明細 is configured and run modally, its output is folded in, and the
    ''' table is replaced by a copy sorted by store, group and code. Progress steps 1 to 6 mark the
    ''' stages. On cancel, message 3 is shown and mdecRec_Cnt is reset to 0, which stops output in
    ''' gFrmプリント範囲_Out.
    ''' </summary>
    Private Sub subプリント実行処理()

        Dim strdtbOrder As String = "TENPO , GRUP , CD "
        ' intHIDUKE, declared next, is the 日付 From text with slashes removed, converted to
        ' Integer. It is the date passed in parameter slot 1. Text that is not numeric after
        ' removing slashes raises a cast error.
        Dim blnFlag As Boolean = True
        '前日の日付を抽出するため
        Dim intHIDUKE As Integer = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))

        '***************************************************************************************************
        '2005.09.09　集計モジュール追加により、レベルは２階層増えた

        Dim dtvSort As DataView
        ' The sort uses a DataView of gdtbMain and an empty clone with the same columns and key.
        Dim dtbWORK As DataTable
        Dim drv As DataRowView

        ' The bar's maximum is 6, one step per stage of this method.
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 6  'レベル数をプログレスバーのMAXにセット
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)  'プログレス表示
            '-----------------------------------------------------------------------------
            '処理中表示
            '-----------------------------------------------------------------------------
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then 'データを取得中です。しばらくお待ちください。
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            .CntFP.cntsubFP_Disp(5)

        End With

        ' Counting starts over on every run.
        mdecRec_Cnt = 0
        '*************************************************
        '*集計テーブル展開
        '*************************************************


        gdtbMain.Clear()

        '-----------------------------------------------------------------------------------------------------------
        '* 部門・メーカーの一覧を先に作成
        '-----------------------------------------------------------------------------------------------------------
        If gudt項目Data(0).mintFlag = 1 Then
            ' Seeding happens only for per-store output (chk1_1) when title record Flag is 1.
            ' Every item or brand from the master list then gets a row, even with no movement.
            If gFrmプリント範囲.chk1_1.Checked = True Then
                If gintRbnFlag1 = 1 Then
                    gobjBumon.mintKaisya = gintIni会社
                    Call subMainTable_New_Set_Bumon()
                ElseIf gintRbnFlag2 = 1 Then
                    gobjMaker.mintKaisya = gintIni会社
                    Call subMainTable_New_Set_maker()
                End If

                ' Seeded rows count toward mdecRec_Cnt, so output can go ahead even when the
                ' aggregation returns no rows.
                mdecRec_Cnt = mdecRec_Cnt + gdtbMain.Rows.Count
            End If
        End If

        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 2
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        '*****************************************************************************************
        '2005.09.09　ここから集計モジュールをコール
        '   使用データテーブル　'１　在庫　　２　Temp　３　maker_zaiko（First_Date用）'４　売上　'５　分類
        '   Temp用についてはチーム勝手に使用可で定義はないものとする
        '   Firstの日付はＨＩＮＴから抽出

        With gFrm集計明細
            ' subPara_new runs before any parameter is set. The data table number, stock type and
            ' date type follow, and optimizer hints go into slots 4, 6 and 8.
            Call .subPara_new()

            '-----------------------------------------------------------------------
            'パラメータの設定
            '-----------------------------------------------------------------------
            .gintDataTableNo = 1                            '使用するデータテーブル

            ' 在庫処理区分　0=デフォルト　1=発注数　9=全在庫
            .gintBaraType = 1

            ' 在庫計上日付　0=なし　1=日次　2=月次
            .gintTanaDate = 0

            'ヒント句のセット
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ "
            .gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ "
            .gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ "

            'WHEREの設定
            Call sub集計明細_共通項目作成()

            ' The date limits are stored while the WHERE flag stays off.
            .gPara基本(1).blnWhereFlag = False
            .gPara基本(1).lngFrom = intHIDUKE
            .gPara基本(1).lngTo = intHIDUKE

            'グルーピングの設定

            '店舗
            .gPara基本(3).intGroup = 0

            'ラジオによるチェンジ
            If gintRbnFlag1 = 1 Then
                ' Store grouping stays at 0. The item or brand slot is grouped according to the
                ' radio flag set in gFrmプリント範囲_Out.
                .gPara基本(6).intGroup = 1  '部門

            ElseIf gintRbnFlag2 = 1 Then
                .gPara基本(8).intGroup = 1  'メーカー

            End If

            '計算項目
            '前年
            .gPara取得(41).blnGetFlag = True
            '現在在庫
            .gPara取得(1).blnGetFlag = True : .gPara取得(1).intTotal41 = 1
            ' 今回仕入
            .gPara取得(7).blnGetFlag = True : .gPara取得(7).intTotal41 = 1
            ' Slots 7 to 10 carry intTotal41 1, and slots 11 and 12 carry -1.
            .gPara取得(8).blnGetFlag = True : .gPara取得(8).intTotal41 = 1
            .gPara取得(9).blnGetFlag = True : .gPara取得(9).intTotal41 = 1
            .gPara取得(10).blnGetFlag = True : .gPara取得(10).intTotal41 = 1
            .gPara取得(11).blnGetFlag = True : .gPara取得(11).intTotal41 = -1
            .gPara取得(12).blnGetFlag = True : .gPara取得(12).intTotal41 = -1
            '*****************************************************************************************

            '明細項目
            .gPara明細(1).blnGetFlag = True     '商品
            ' The product, store and monthly detail levels are switched on for the output.
            .gPara明細(2).blnGetFlag = True     '店舗

            .gPara明細(3).blnGetFlag = True     '月次

            ' Runs the aggregation modally. Its output table is read only after it closes, and
            ' only when gblnCancel is False.
            .ShowDialog()

            If .gblnCancel = False Then


                ' Aggregation rows are added to the seeded count, not substituted for it.
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 3
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)


                ' Only type 1 is applied, filling the stock columns of gdtbMain.
                Call subdtbData_To_dtbMain_Syori(1)

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 4
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            Else
                blnFlag = False
            End If

        End With


        With gFrmプリント範囲

            If blnFlag Then
                .CntFP.mcntFPintPbar(1) = 5
                .CntFP.cntsubFP_Disp(6)

                If blnFlag Then

                    ' DefaultViewの取得.
                    dtvSort = gdtbMain.DefaultView
                    ' テーブルの複製.
                    dtbWORK = gdtbMain.Clone()


                    ' The sort keys are store, then group, then code. For example, rows (5,2,30),
                    ' (3,1,40) and (99999,1,40) come out as store 3, then 5, then 99999.
                    dtvSort.Sort = strdtbOrder


                    ' ImportRow copies each row in view order, so the clone holds the rows already
                    ' sorted.
                    For Each drv In dtvSort
                        '--------------------------------------------------------------------------
                        ' 並べ替えた順に複製テーブルへ取り込む
                        '--------------------------------------------------------------------------
                        dtbWORK.ImportRow(drv.Row)
                    Next


                    ' gdtbMain then points to the sorted clone. Later code such as the CSV writer
                    ' reads this new table.
                    gdtbMain.Clear()
                    gdtbMain = dtbWORK

                    ' With no rows at all, message 15 is shown and focus returns to the first
                    ' editable range field.
                    If mdecRec_Cnt = 0 Then

                        With gobjCommDB

                            If .FncGET_MSG(15, 15) = True Then
                                MsgBox(.mstrMsg_1)
                            End If
                        End With

                        If .txt店舗From.Enabled = True Then
                            .txt店舗From.Focus()

                        Else
                            .txt日付From.Focus()

                        End If

                        .CntFP.mcntFPintPbar(1) = 0
                        .CntFP.cntsubFP_Disp(6)

                    End If

                End If

            End If
        End With

        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 6
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        ' A cancelled aggregation shows message 3. The count is forced to 0 here so that no output
        ' step runs.
        If blnFlag = False Then

            With gobjCommDB
                If .FncGET_MSG(3, 3) = True Then
                    MsgBox(.mstrMsg_1)
                End If
                mdecRec_Cnt = 0
            End With
        End If

        ' Clears the status message once the pass ends.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

    End Sub
#End Region

#Region "部門 SubTable作成処理"
    ''' <summary>
    ''' Builds two SQL condition fragments, one on A.CD for stores and one on B.CD for items, and
    ''' then fetches the item list into gdtbBumon_Sub. CInt then CStr normalises typed codes, so
    ''' "0003" becomes 3. Flags 10 and 11 build an IN list that starts with 0, so it is never empty:
    ''' ticking stores 3 and 12 gives " AND A.CD IN ( 0 ,3,12 ) ".
    ''' </summary>
    Private Sub subMainTable_New_Set_Bumon()
        Dim intI, intCount As Integer
        Dim strWhere_D1, strWhere_D2 As String

        strWhere_D1 = ""
        strWhere_D2 = ""

        ' The store range applies for Flag 1, or for any non-zero flag when 処理店舗 is not 99999. In
        ' that second case From is used for both limits.
        With gFrmプリント範囲

            '2005.09.06 使用可能店舗スクリプトの修正
            If gudt項目Data(1).mintFlag = 1 Or (gudt項目Data(1).mintFlag <> 0 And gintIni処理店舗 <> 99999) Then
                If gintIni処理店舗 = 99999 Then
                    strWhere_D1 = " AND A.CD BETWEEN  " & CStr(CInt(.txt店舗From.Text)) & _
                     " AND " & CStr(CInt(.txt店舗To.Text))
                Else

                    strWhere_D1 = " AND A.CD BETWEEN  " & CStr(CInt(.txt店舗From.Text)) & _
                    " AND " & CStr(CInt(.txt店舗From.Text))
                End If
            Else
                intCount = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
                ' Other flags, including 0, leave the store condition empty, so no store
                ' restriction is sent.
                If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then

                    strWhere_D1 = " AND A.CD IN ( 0 "
                    For intI = 0 To intCount - 1

                        If .gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                            strWhere_D1 = strWhere_D1 & "," & Format(.gFrm店舗選択.mudtTENPO_SET(intI).intCd, "####")
                        End If

                    Next

                    strWhere_D1 = strWhere_D1 & " ) "

                End If
            End If

            ' The item condition uses the typed range only for Flag 1. The default definition uses
            ' 11, which takes the IN-list branch.
            If gudt項目Data(6).mintFlag = 1 Then

                strWhere_D2 = " AND B.CD BETWEEN  " & CStr(CInt(.txt部門From.Text)) & _
                    " AND " & CStr(CInt(.txt部門To.Text))
            Else
                intCount = gFrmプリント範囲.gFrm部門選択.mintBumon_Max


                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    strWhere_D2 = " AND B.CD IN ( 0 "
                    For intI = 0 To intCount - 1

                        If .gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                            strWhere_D2 = strWhere_D2 & "," & Format(.gFrm部門選択.mudtBUMON_SET(intI).intCd, "####")
                        End If
                    Next

                    strWhere_D2 = strWhere_D2 & " ) "

                End If


            End If

            ' The sub-table is cleared before the fetch, so rows from an earlier run do not carry
            ' over.
            gdtbBumon_Sub.Clear()

            ' The two store options are passed along with the fragments.
            Call gobjBumon.FncBUMON_DT_Get_Print(gdtbBumon_Sub, .chk1_1.Checked, .chk1_2.Checked _
                              , strWhere_D1, strWhere_D2)

            ' The rows fetched are merged into gdtbMain.
            subMainTable_New_Set_Bumon_Sub()

        End With


    End Sub

    ''' <summary>
    ''' Adds a gdtbMain row for each (TENPO, BUMON) pair in the fetched list that is not already
    ''' present, with group taken from BUNRI and the name from NAME. Duplicate pairs in the list
    ''' produce one row, and all figures start at their column default of 0.
    ''' </summary>
    Private Sub subMainTable_New_Set_Bumon_Sub()

        Dim intI, intCount As Integer
        Dim rowBumon_Sub, rowFind As DataRow
        Dim arrFindKey(1) As Object


        intCount = gdtbBumon_Sub.Rows.Count


        For intI = 0 To intCount - 1
            rowBumon_Sub = gdtbBumon_Sub.Rows(intI)

            arrFindKey(0) = CInt(rowBumon_Sub.Item("TENPO"))
            arrFindKey(1) = CInt(rowBumon_Sub.Item("BUMON"))

            ' The key order is store then code, matching the gdtbMain primary key.
            rowFind = gdtbMain.Rows.Find(arrFindKey)

            If rowFind Is Nothing Then

                rowFind = gdtbMain.NewRow

                rowFind.Item("TENPO") = CInt(rowBumon_Sub.Item("TENPO"))
                rowFind.Item("CD") = CInt(rowBumon_Sub.Item("BUMON"))
                rowFind.Item("GRUP") = CInt(rowBumon_Sub.Item("BUNRI"))
                rowFind.Item("NAME") = CStr(rowBumon_Sub.Item("NAME"))

                gdtbMain.Rows.Add(rowFind)
            End If
        Next

    End Sub
#End Region

#Region "メーカー SubTable作成処理"
    ''' <summary>
    ''' The brand version of subMainTable_New_Set_Bumon. It uses the same store fragment on A.CD, a
    ''' brand fragment on B.CD built from the brand range or the ticked brands, and fills
    ''' gdtbMaker_Sub.
    ''' </summary>
    Private Sub subMainTable_New_Set_maker()
        Dim intI, intCount As Integer
        Dim strWhere_D1, strWhere_D2 As String

        strWhere_D1 = ""
        strWhere_D2 = ""

        With gFrmプリント範囲

            '2005.09.06 使用可能店舗スクリプトの修正
            If gudt項目Data(1).mintFlag = 1 Or (gudt項目Data(1).mintFlag <> 0 And gintIni処理店舗 <> 99999) Then
                If gintIni処理店舗 = 99999 Then
                    strWhere_D1 = " AND A.CD BETWEEN  " & CStr(CInt(.txt店舗From.Text)) & _
                     " AND " & CStr(CInt(.txt店舗To.Text))
                Else

                    strWhere_D1 = " AND A.CD BETWEEN  " & CStr(CInt(.txt店舗From.Text)) & _
                    " AND " & CStr(CInt(.txt店舗From.Text))
                End If
            Else
                intCount = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
                If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then

                    strWhere_D1 = " AND A.CD IN ( 0 "
                    For intI = 0 To intCount - 1

                        If .gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                            strWhere_D1 = strWhere_D1 & "," & Format(.gFrm店舗選択.mudtTENPO_SET(intI).intCd, "####")
                        End If

                    Next

                    strWhere_D1 = strWhere_D1 & " ) "

                End If
            End If

            ' The brand condition uses the typed range only for Flag 1. The default definition
            ' uses 11, which takes the IN-list branch.
            If gudt項目Data(8).mintFlag = 1 Then

                strWhere_D2 = " AND B.CD BETWEEN  " & CStr(CInt(.txtメーカーFrom.Text)) & _
                    " AND " & CStr(CInt(.txtメーカーTo.Text))
            Else
                intCount = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max


                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    strWhere_D2 = " AND B.CD IN ( 0 "
                    For intI = 0 To intCount - 1

                        If .gFrmメーカー選択.mudtmaker_SET(intI).blnSEL = True Then
                            strWhere_D2 = strWhere_D2 & "," & Format(.gFrmメーカー選択.mudtmaker_SET(intI).intCd, "####")
                        End If
                    Next

                    strWhere_D2 = strWhere_D2 & " ) "

                End If


            End If

            gdtbMaker_Sub.Clear()

            Call gobjMaker.FncMAKER_DT_Get_Print(gdtbMaker_Sub, .chk1_1.Checked, .chk1_2.Checked _
                              , strWhere_D1, strWhere_D2)

            ' The rows fetched are merged into gdtbMain with the same skip-if-present rule used
            ' for items.
            subMainTable_New_Set_Maker_Sub()

        End With


    End Sub

    ''' <summary>
    ''' Adds a gdtbMain row for each (TENPO, MAKER) pair not yet present. Duplicate pairs collapse
    ''' into one row.
    ''' </summary>
    Private Sub subMainTable_New_Set_Maker_Sub()

        Dim intI, intCount As Integer
        Dim rowMaker_Sub, rowFind As DataRow
        Dim arrFindKey(1) As Object


        intCount = gdtbMaker_Sub.Rows.Count


        For intI = 0 To intCount - 1
            rowMaker_Sub = gdtbMaker_Sub.Rows(intI)

            arrFindKey(0) = CInt(rowMaker_Sub.Item("TENPO"))
            arrFindKey(1) = CInt(rowMaker_Sub.Item("MAKER"))

            rowFind = gdtbMain.Rows.Find(arrFindKey)

            If rowFind Is Nothing Then

                rowFind = gdtbMain.NewRow

                rowFind.Item("TENPO") = CInt(rowMaker_Sub.Item("TENPO"))
                rowFind.Item("CD") = CInt(rowMaker_Sub.Item("MAKER"))
                ' Brand rows have no group, so they sort only by store and code.
                rowFind.Item("GRUP") = 0
                rowFind.Item("NAME") = CStr(rowMaker_Sub.Item("NAME"))

                gdtbMain.Rows.Add(rowFind)
            End If
        Next

    End Sub

#End Region

End Class
