Imports System.Data.OracleClient

''' <summary>
''' The aggregation dialog: the host sets its parameters and shows it; it runs one aggregation of
''' the stock table into gudtOutTable_1 and closes itself.
''' </summary>
Public Class Frm集計明細
    Inherits Form

    ''' <summary>
    ''' Each non-empty strHinto is copied into the statement straight after SELECT, in array order.
    ''' </summary>
    Public Structure Paraヒント
        Dim strHinto As String
    End Structure
    ''' <summary>
    ''' One filter or grouping item. Its index picks the ZAIKO column through mstr基本列, and when
    ''' blnWhereFlag is set, lngFrom and lngTo bound a BETWEEN range.
    ''' </summary>
    Public Structure Para基本
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
        ''' <summary>place in the grouping: 0 first, 1 second; -1 not grouped</summary>
        Dim intGroup As Integer
    End Structure
    ''' <summary>
    ''' blnGetFlag adds the item's three SUM columns. intTotal41 is the item's weight in the TOT1
    ''' totals when gPara取得(41) is set.
    ''' </summary>
    Public Structure Para取得
        Dim blnGetFlag As Boolean
        Dim intTotal41 As Integer
    End Structure
    ''' <summary>
    ''' Only gPara明細(3) is read in this class, by fnc年月.
    ''' </summary>
    Public Structure Para明細
        Dim blnGetFlag As Boolean
    End Structure

    ''' <summary>
    ''' This connection must already be open when the dialog is shown, because the query runs on it.
    ''' </summary>
    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gintTanaDate As Integer
    Public gParaヒント(10) As Paraヒント
    ''' <summary>
    ''' Items 1 to 29 are read through mstr基本列; item 30 has no column.
    ''' </summary>
    Public gPara基本(30) As Para基本
    Public gPara取得(41) As Para取得
    Public gPara明細(10) As Para明細
    ''' <summary>
    ''' HINBAN is filtered by these two strings, not by gPara基本(26).lngFrom and lngTo.
    ''' </summary>
    Public gstrHINBANFrom As String = ""
    Public gstrHINBANTo As String = ""

    ''' <summary>
    ''' These are the code lists for the IN filters of items 3, 6, 7, 8 and 29. The matching
    ''' Free_MAX value gives how many leading elements are used, and the matching Free flag chooses
    ''' the list instead of the range.
    ''' </summary>
    Public mudtTENPO_SET() As Integer
    Public mudtBUMON_SET() As Integer
    Public mudtSIIRE_SET() As Integer
    Public mudtMAKER_SET() As Integer
    Public mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean

    ''' <summary>
    ''' The host reads this after the dialog closes; it is True when the run was cancelled or
    ''' failed.
    ''' </summary>
    Public gblnCancel As Boolean
    ''' <summary>
    ''' A new table replaces this one at the start of each run.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    Public btn中止 As New Button
    Private lbl見出し As New Label
    Private pbr進捗 As New ProgressBar
    ''' <summary>set by 中止 (button or F3); the run stops at its next check</summary>
    Private mblnCancel As Boolean

    ''' <summary>ZAIKO column of each gPara基本(n); "" where n has no column (1 is the date, read through NENGETU)</summary>
    Private ReadOnly mstr基本列() As String = {"", "", "", "TENPO", "DBNRI", "BUNRI", "BUMON", "SIIRE", "MAKER",
        "KURASU", "SYOHN", "TANTO", "TOKUI", "", "", "REPORT", "", "", "", "ITAKU", "REGI", "", "", "", "", "",
        "HINBAN", "COLOR", "SIZE", "KISETU"}
    ''' <summary>the gPara取得(n) numbers and the ZAIKO items they fetch</summary>
    Private ReadOnly mint取得No() As Integer = {1, 7, 8, 9, 10, 11, 12}
    ''' <summary>
    ''' This array is parallel to mint取得No by position: 取得 1 is SZAI_TA, 7 is SSIR_B, and so on up
    ''' to 12, which is SURI_N.
    ''' </summary>
    Private ReadOnly mstr取得列() As String = {"SZAI_TA", "SSIR_B", "SSIR", "SSIR_N", "SIDO", "SURI", "SURI_N"}
    ''' <summary>
    ''' Each fetched item yields three columns; for example, gPara取得(8) gives SSIR_KOSU, SSIR_DKEI
    ''' and SSIR_UKEI.
    ''' </summary>
    Private ReadOnly mstr区分() As String = {"_KOSU", "_DKEI", "_UKEI"}

    Public Sub New()
        Me.Text = "集計明細"
        Me.Font = New Font("IPAGothic", 9)
        Me.ClientSize = New Size(320, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' With no close box, the dialog closes only when sub集計実行 sets DialogResult.
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        ' KeyPreview lets F3 reach the form's KeyDown handler even while the button has focus.
        Me.KeyPreview = True

        lbl見出し.Text = "データを集計中です。しばらくお待ちください。"
        lbl見出し.SetBounds(12, 12, 296, 20)
        pbr進捗.Style = ProgressBarStyle.Marquee
        pbr進捗.SetBounds(12, 38, 296, 20)
        btn中止.Text = "中止(F3)"
        btn中止.SetBounds(218, 72, 90, 28)
        AddHandler btn中止.Click, AddressOf btn中止_Click
        Me.Controls.AddRange(New Control() {lbl見出し, pbr進捗, btn中止})
    End Sub

    ''' <summary>Resets every parameter: nothing filtered, grouped or fetched, free lists empty.</summary>
    Public Sub subPara_new()
        Dim intI As Integer

        ' ReDim leaves every flag False and every number 0.
        ReDim gParaヒント(10)
        ReDim gPara基本(30)
        ReDim gPara取得(41)
        ReDim gPara明細(10)
        For intI = 0 To UBound(gParaヒント)
            gParaヒント(intI).strHinto = ""
        Next
        For intI = 0 To UBound(gPara基本)
            ' The -1 must be set explicitly, since the default 0 would make every item the first
            ' grouping key.
            gPara基本(intI).intGroup = -1
        Next
        gintDataTableNo = 0
        gintBaraType = 0
        gintTanaDate = 0
        gstrHINBANFrom = ""
        gstrHINBANTo = ""

        ' ReDim to -1 gives empty arrays rather than Nothing.
        ReDim mudtTENPO_SET(-1)
        ReDim mudtBUMON_SET(-1)
        ReDim mudtSIIRE_SET(-1)
        ReDim mudtMAKER_SET(-1)
        ReDim mudtKISETU_SET(-1)
        mintTENPO_Free_MAX = 0 : mintBUMON_Free_MAX = 0 : mintSIIRE_Free_MAX = 0 : mintMAKER_Free_MAX = 0 : mintKISETU_Free_MAX = 0
        mblnTenpoFree = False : mblnBumonFree = False : mblnSiireFree = False : mblnMakerFree = False : mblnKisetuFree = False

        gblnCancel = False
        mblnCancel = False
    End Sub

    ''' <summary>
    ''' The run is posted, not made here, so that a 中止 given while Shown is still being raised
    ''' (by a later Shown handler) is seen before the query starts.
    ''' </summary>
    Private Sub Frm集計明細_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        BeginInvoke(New MethodInvoker(AddressOf sub集計実行))
    End Sub

    Private Sub btn中止_Click(ByVal sender As Object, ByVal e As EventArgs)
        mblnCancel = True
    End Sub

    Private Sub Frm集計明細_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 Then mblnCancel = True
    End Sub

    ''' <summary>Runs the aggregation; 中止 or a database error leave gblnCancel True. Closes the dialog.</summary>
    Private Sub sub集計実行()
        Dim blnOK As Boolean = False

        ' If a cancel comes in the middle of reading, the rows read so far stay in this table.
        gudtOutTable_1 = New DataTable
        Try
            ' A cancel given before the run starts skips the query and is reported as a failure.
            If mblnCancel = False Then blnOK = fnc集計()
        Catch ex As OracleException
            blnOK = False
        End Try
        gblnCancel = Not blnOK
        ' The flag is cleared so the next showing of the same dialog starts without a pending
        ' cancel.
        mblnCancel = False

        Me.DialogResult = If(blnOK, DialogResult.OK, DialogResult.Cancel)
    End Sub

    ''' <summary>Queries the stock table and reads the rows into gudtOutTable_1; False when cancelled.</summary>
    Private Function fnc集計() As Boolean
        Dim strSelect As String = "SELECT "
        Dim strGroup As String = ""
        Dim strWhere As String = " WHERE NENGETU = :NENGETU"
        Dim hstPara As New Hashtable
        Dim colGroup As New ArrayList
        Dim colSum As New ArrayList
        Dim intI, intG, intJ, intCnt, intSet() As Integer
        Dim strCol As String
        Dim decTot As Decimal
        Dim rowNew As DataRow

        For intI = 0 To UBound(gParaヒント)
            If gParaヒント(intI).strHinto <> "" Then strSelect &= gParaヒント(intI).strHinto & " "
        Next

        ' The month filter always applies, taken from gPara基本(1).lngFrom only, whatever its
        ' blnWhereFlag. Item 1 has no column, so the loop below skips it.
        hstPara(":NENGETU") = fnc年月(gPara基本(1).lngFrom)

        For intI = 1 To UBound(mstr基本列)
            strCol = mstr基本列(intI)
            ' Items with no column, such as 1, 2 and 13, never add a filter, even when flagged.
            If gPara基本(intI).blnWhereFlag = False Or strCol = "" Then Continue For

            ' Item 26 (HINBAN) is filtered as a string range and is the only filter not taken from
            ' lngFrom and lngTo.
            If intI = 26 Then
                strWhere &= " AND HINBAN BETWEEN :HINBANF AND :HINBANT"
                hstPara(":HINBANF") = gstrHINBANFrom
                hstPara(":HINBANT") = gstrHINBANTo
            ElseIf fncFree(intI, intSet, intCnt) Then
                ' A ticked list that is empty matches nothing.
                If intCnt = 0 Then
                    ' The condition 1 = 0 keeps the statement valid while returning no rows.
                    strWhere &= " AND 1 = 0"
                Else
                    strWhere &= " AND " & strCol & " IN ("
                    ' Placeholders are numbered from 0: a TENPO list of 5 and 9 gives " AND TENPO
                    ' IN (:TENPO0, :TENPO1)" with :TENPO0 = 5 and :TENPO1 = 9. intCnt comes from
                    ' the Free_MAX count, not from the array length.
                    For intJ = 0 To intCnt - 1
                        strWhere &= If(intJ = 0, "", ", ") & ":" & strCol & intJ
                        hstPara(":" & strCol & intJ) = intSet(intJ)
                    Next
                    strWhere &= ")"
                End If
            Else
                ' For example, SIIRE gives " AND SIIRE BETWEEN :SIIREF AND :SIIRET".
                strWhere &= " AND " & strCol & " BETWEEN :" & strCol & "F AND :" & strCol & "T"
                hstPara(":" & strCol & "F") = gPara基本(intI).lngFrom
                hstPara(":" & strCol & "T") = gPara基本(intI).lngTo
            End If
        Next

        ' Grouped keys in intGroup order, each as G + its column.
        For intG = 0 To UBound(gPara基本)
            ' Scanning the items inside each group position orders the columns by intGroup, and
            ' gaps in the numbering are allowed. Items that share a position come in item order.
            ' With TENPO at 0 and BUMON at 1, the SELECT starts "TENPO AS GTENPO, BUMON AS GBUMON,
            ' " and strGroup is "TENPO, BUMON".
            For intI = 1 To UBound(mstr基本列)
                If gPara基本(intI).intGroup = intG And mstr基本列(intI) <> "" Then
                    strCol = mstr基本列(intI)
                    strSelect &= strCol & " AS G" & strCol & ", "
                    strGroup &= If(strGroup = "", "", ", ") & strCol
                    colGroup.Add(strCol)
                    ' HINBAN keys are strings; every other key is typed as Long.
                    gudtOutTable_1.Columns.Add("G" & strCol, If(intI = 26, GetType(String), GetType(Long)))
                End If
            Next
        Next

        For intI = 0 To UBound(mint取得No)
            If gPara取得(mint取得No(intI)).blnGetFlag Then
                For intJ = 0 To UBound(mstr区分)
                    strCol = mstr取得列(intI) & mstr区分(intJ)
                    colSum.Add(strCol)
                    gudtOutTable_1.Columns.Add(strCol, GetType(Decimal))
                Next
            End If
        Next
        ' The TOT1 columns are not selected from the database; they are computed for each row
        ' while reading.
        If gPara取得(41).blnGetFlag Then
            For intJ = 0 To UBound(mstr区分)
                gudtOutTable_1.Columns.Add("TOT1" & mstr区分(intJ), GetType(Decimal))
            Next
        End If

        For Each strCol In colSum
            strSelect &= "SUM(" & strCol & ") AS " & strCol & ", "
        Next
        ' TrimEnd drops the trailing ", " left after the last column.
        strSelect = strSelect.TrimEnd(" "c, ","c) & " FROM ZAIKO" & strWhere
        ' ORDER BY uses the same keys, so rows arrive sorted by the grouping.
        If strGroup <> "" Then strSelect &= " GROUP BY " & strGroup & " ORDER BY " & strGroup

        ' This lets a click or F3 that is still queued be handled before the query starts.
        Application.DoEvents()
        If mblnCancel Then Return False

        Using cmd As New OracleCommand(strSelect, gcnnMate)
            ' Parameters are bound by name, so the Hashtable's unordered keys need no particular
            ' order.
            For Each strKey As String In hstPara.Keys
                cmd.Parameters.AddWithValue(strKey, hstPara(strKey))
            Next
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                ' intCnt is reused here as the row counter.
                intCnt = 0
                Do While rdr.Read()
                    rowNew = gudtOutTable_1.NewRow
                    For Each strCol In colGroup
                        rowNew("G" & strCol) = rdr("G" & strCol)
                    Next
                    For Each strCol In colSum
                        ' A NULL sum becomes 0, so the TOT1 arithmetic below always has a number
                        ' to work with.
                        rowNew(strCol) = If(IsDBNull(rdr(strCol)), 0D, CDec(rdr(strCol)))
                    Next
                    If gPara取得(41).blnGetFlag Then
                        For intJ = 0 To UBound(mstr区分)
                            decTot = 0
                            For intI = 0 To UBound(mint取得No)
                                If gPara取得(mint取得No(intI)).blnGetFlag Then
                                    ' Each suffix gets a weighted total over the fetched items
                                    ' only. With weight 1 for 取得(1) and -1 for 取得(8), SZAI_TA_KOSU
                                    ' 10 and SSIR_KOSU 4 give TOT1_KOSU = 10 - 4 = 6.
                                    decTot += gPara取得(mint取得No(intI)).intTotal41 * CDec(rowNew(mstr取得列(intI) & mstr区分(intJ)))
                                End If
                            Next
                            rowNew("TOT1" & mstr区分(intJ)) = decTot
                        Next
                    End If
                    gudtOutTable_1.Rows.Add(rowNew)

                    intCnt += 1
                    ' Every 100 rows the UI gets a turn, so 中止 is noticed during long reads.
                    ' Returning here still disposes the reader and the command.
                    If intCnt Mod 100 = 0 Then
                        Application.DoEvents()
                        If mblnCancel Then Return False
                    End If
                Loop
            End Using
        End Using

        ' A final check ensures that a cancel during the last partial batch is not lost.
        Application.DoEvents()
        Return Not mblnCancel
    End Function

    ''' <summary>
    ''' The stock month (yyyymm) of a date (yyyymmdd). 月次 (gPara明細(3)): a day after the closing
    ''' day gint締日 belongs to the next month; 締日 0 or 31 and over is the month end.
    ''' </summary>
    Private Function fnc年月(ByVal lngDate As Long) As Integer
        ' The day is dropped; only the year and month are kept.
        Dim dtm As New Date(CInt(lngDate \ 10000), CInt((lngDate \ 100) Mod 100), 1)

        ' The month moves only with 月次 on and 締日 between 1 and 30. With 締日 20, day 25 moves to the
        ' next month while day 20 stays. AddMonths carries December into January of the next year.
        If gPara明細(3).blnGetFlag And gint締日 > 0 And gint締日 < 31 And lngDate Mod 100 > gint締日 Then
            dtm = dtm.AddMonths(1)
        End If
        ' The result is year * 100 + month, the yyyymm form that is compared with NENGETU.
        Return dtm.Year * 100 + dtm.Month
    End Function

    ''' <summary>True when item intNo filters by its free list; intSet and intMax then hold the list.</summary>
    Private Function fncFree(ByVal intNo As Integer, ByRef intSet() As Integer, ByRef intMax As Integer) As Boolean
        ' Only items 3, 6, 7, 8 and 29 (TENPO, BUMON, SIIRE, MAKER, KISETU) have free lists.
        Select Case intNo
            Case 3 : intSet = mudtTENPO_SET : intMax = mintTENPO_Free_MAX : Return mblnTenpoFree
            Case 6 : intSet = mudtBUMON_SET : intMax = mintBUMON_Free_MAX : Return mblnBumonFree
            Case 7 : intSet = mudtSIIRE_SET : intMax = mintSIIRE_Free_MAX : Return mblnSiireFree
            Case 8 : intSet = mudtMAKER_SET : intMax = mintMAKER_Free_MAX : Return mblnMakerFree
            Case 29 : intSet = mudtKISETU_SET : intMax = mintKISETU_Free_MAX : Return mblnKisetuFree
        End Select
        ' For any other item, intSet and intMax are left unchanged and the caller uses the range
        ' filter.
        Return False
    End Function
End Class
