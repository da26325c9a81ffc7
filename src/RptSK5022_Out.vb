''' <summary>
''' Prints a per-store report from the global table gdtbMain through the ActiveReports event cycle.
''' DataInitialize fills the search-condition and heading labels, hides or renames columns by the
''' option flags, and registers the unbound fields; FetchData then copies one gdtbMain row per call
''' into those fields until the row count read at construction is reached. Detail_Format sets a
''' bookmark and the row shading and adds the row's purchase amounts to subgroup and store sums,
''' which GrpFSUB_Format and GrpFTENPO_Format turn into cost rates and zero. The condition block is
''' built by collecting the chosen ranges from gFrmプリント範囲 into a DataTable, sorting it by POSY and
''' laying it into up to ten numbered label sets. gdtbMain must be filled before the report is
''' created, and gintRbnFlag1 and gintRbnFlag2 select the headings and bookmark wording.
''' </summary>
Public Class RptSK5022_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Index of the next gdtbMain row FetchData reads; it starts at 0, rises by one per delivered
    ''' row and is never reset, so one instance prints the table once. Detail_Format reads the row
    ''' at mintI - 1.
    ''' </summary>
    Private mintI As Integer = 0
    ''' <summary>
    ''' Shading counter for Detail_Format, where even values shade the row. DataInitialize and each
    ''' subgroup footer set it back to 0, so the starting value 1 is replaced before any row prints.
    ''' </summary>
    Private i As Integer = 1
    Private mintGyo As Integer               '行数
    Private mintDataMax As Integer           'データ数
    ''' <summary>
    ''' Read by the field initializer when the report object is built, so gdtbMain must already hold
    ''' its rows; rows added later are not printed. It bounds FetchData and becomes the progress bar
    ''' maximum.
    ''' </summary>
    Private mintDitailMax As Integer = gdtbMain.Rows.Count    'データ数
    Private mintMaxPage As Integer           '最終ページ
    Private mintPage As Integer              'ページ数

    Private mbln1LinePrint As Boolean        '印刷フラグ 
    Private mintSeq As Integer
    Private mintTenpo As Integer
    Private mintInitFlag As Integer
    ''' <summary>
    ''' Purchase amounts (S_UKEI and S_DKEI) summed over the rows printed since the last subgroup
    ''' footer; GrpFSUB_Format divides them into the subgroup cost rate.
    ''' </summary>
    Private mdecSsir_Ukei_Sub As Decimal
    Private mdecSsir_Dkei_Sub As Decimal
    ''' <summary>
    ''' The same sums over the rows since the last store footer, read by GrpFTENPO_Format; they grow
    ''' in step with the subgroup sums but are zeroed only at store breaks.
    ''' </summary>
    Private mdecSsir_Ukei_Tenpo As Decimal
    Private mdecSsir_Dkei_Tenpo As Decimal
    ''' <summary>
    ''' Holds the row just printed, set in Detail_Format from mintI - 1.
    ''' </summary>
    Private Row_M As DataRow

    Public Sub New()
        MyBase.New()
        ' VB runs field initializers right after MyBase.New, so the mintDitailMax count has
        ' already been taken when this line runs.
        InitializeReport()
    End Sub

    ''' <summary>
    ''' Fills the search-condition block of the heading. The chosen ranges go into a new table that
    ''' is reordered by POSY, so the label slots follow POSY rather than the item number, and the
    ''' two radio-box captions are then written into lbl11 and lbl12.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        Dim dtbTitle As New DataTable
        Dim intI As Integer
        Dim intPutRow As Integer
        Dim dtvSort As DataView
        Dim dtbSort_kari As DataTable
        ' A sort expression with no direction, so the view orders rows by ascending POSY.
        Dim sort As String = " POSY "

        subdtbTilet_New_Set(dtbTitle)
        ' Sub検索条件格納 adds one before each row it adds, so starting at -1 leaves intI as the index
        ' of the last row: three rows give 2, none gives -1.
        intI = -1
        Sub検索条件格納(dtbTitle, intI)
        dtvSort = dtbTitle.DefaultView
        ' Clone copies the five columns but no rows; the sorted copy is filled below.
        dtbSort_kari = dtbTitle.Clone()
        dtvSort.Sort = sort
        ' Iterating the view yields rows in POSY order, and ImportRow copies each into the clone
        ' in that order. Example: rows added with POSY 30, 10, 20 land in the clone as 10, 20, 30,
        ' so the POSY 10 row fills label set 1.
        For Each dtvSort_kari As DataRowView In dtvSort
            dtbSort_kari.ImportRow(dtvSort_kari.Row)
        Next
        ' From here on only the sorted copy holds the conditions.
        dtbTitle.Clear()

        dtbTitle = dtbSort_kari
        ' intI equals the sorted table's row count minus one, since sorting neither adds nor drops
        ' rows; with -1 the loop inside does nothing and no condition label is shown.
        Sub検索条件設定(dtbTitle, intI)
        dtbTitle = Nothing

        'Sheet7検索条件
        For intPutRow = 1 To 2
            ' Entry 1 of gudtラジオボックス項目Data goes to lbl11 and entry 2 to lbl12; no other entry is
            ' read here.
            Select Case intPutRow

                Case 1
                    ' The label is shown only when its entry's mintFlag is 1; any other value
                    ' leaves it untouched.
                    With gudtラジオボックス項目Data(intPutRow)
                        If .mintFlag = 1 Then
                            Me.lbl11.Visible = True

                            ' The first of gintRbnFlag1 to gintRbnFlag4 that equals 1 picks the
                            ' caption, joined to the group-box name by two spaces, e.g. name "A"
                            ' with flag 3 set gives "A  " followed by mstrchkNm3. If none is 1 the
                            ' label is made visible with its text unchanged. Both entries read the
                            ' same four global flags.
                            If gintRbnFlag1 = 1 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                            ElseIf gintRbnFlag2 = 1 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                            ElseIf gintRbnFlag3 = 1 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                            ElseIf gintRbnFlag4 = 1 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                            End If

                        End If
                    End With
                Case 2
                    ' Same rule as entry 1, written to lbl12.
                    With gudtラジオボックス項目Data(intPutRow)
                        If .mintFlag = 1 Then
                            Me.lbl12.Visible = True
                            If gintRbnFlag1 = 1 Then
                                Me.lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                            ElseIf gintRbnFlag2 = 1 Then
                                Me.lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                            ElseIf gintRbnFlag3 = 1 Then
                                Me.lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                            ElseIf gintRbnFlag4 = 1 Then
                                Me.lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                            End If
                        End If
                    End With

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Gives an empty table the five columns used for conditions. Clear removes rows only, so the
    ''' table passed in must have no columns yet; adding a column name that already exists throws.
    ''' </summary>
    Private Sub subdtbTilet_New_Set(ByRef dtbtitle As DataTable)


        dtbtitle.Clear()
        dtbtitle.Columns.Add("NAME", GetType(System.String))
        dtbtitle.Columns.Add("POSY", GetType(System.Int32))
        dtbtitle.Columns.Add("FROM", GetType(System.String))
        ' Callers write this column as "TO"; column lookup by name falls back to a
        ' case-insensitive match, so that still resolves to this column.
        dtbtitle.Columns.Add("To", GetType(System.String))
        dtbtitle.Columns.Add("TOFLAG", GetType(System.Int32))

        ' NewRow copies these defaults into each new row, so a cell left unset reads as "" or 0
        ' rather than DBNull, which keeps the CInt on TOFLAG in Sub検索条件設定 from failing.
        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0


    End Sub

    ''' <summary>
    ''' Adds one row to dtbTitle for each print-range item whose flag asks for it, in item order,
    ''' and bumps intJ before each add so the caller gets the last row index. A row carries the
    ''' item's name, its POSY, the From and To text of the item's range textboxes and whether the To
    ''' side prints.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        Dim drTitle As DataRow

        ' Each pass reads gudt項目Data(intItem) and compares mintFlag; values other than 1, 10 or 11
        ' add nothing for that item.
        For intItem As Integer = 1 To 20
            With gFrmプリント範囲
                Select Case intItem

                    Case 1
                        ' Flag 1 records a From/To range; TOFLAG copies mintToTxtFlag, and only a
                        ' 1 there makes Sub検索条件設定 show the To label and its separator.
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            ' Replace removes every "*" from the name, e.g. "*Store" prints as
                            ' "Store".
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt店舗From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt店舗To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Flags 10 and 11 record a free choice instead of a range: FROM holds the
                        ' fixed text 自由選択, TO is empty and TOFLAG is 0, so only the name and that
                        ' text print. Items 1, 6, 7, 8 and 19 check for it.
                        If .gudt項目Data(intItem).mintFlag = 10 Or .gudt項目Data(intItem).mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = "自由選択"
                            drTitle.Item("TO") = ""
                            drTitle.Item("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    ' Items 2 to 5, 9 to 18 and 20 only handle the range form (flag 1); flag 10 or
                    ' 11 on them adds no row.
                    Case 2
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt年月From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt年月To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 3
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt日付From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt日付To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If

                    Case 4
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt大分類From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt大分類To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 5
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt分類From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt分類To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 6
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt部門From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt部門To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Same free-choice row as item 1, here for item 6; items 7, 8 and 19
                        ' repeat it.
                        If .gudt項目Data(intItem).mintFlag = 10 Or .gudt項目Data(intItem).mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = "自由選択"
                            drTitle.Item("TO") = ""
                            drTitle.Item("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 7
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt仕入先To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        If .gudt項目Data(intItem).mintFlag = 10 Or .gudt項目Data(intItem).mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = "自由選択"
                            drTitle.Item("TO") = ""
                            drTitle.Item("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 8
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        If .gudt項目Data(intItem).mintFlag = 10 Or .gudt項目Data(intItem).mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = "自由選択"
                            drTitle.Item("TO") = ""
                            drTitle.Item("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 9
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt商品From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt商品To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 10
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt得意先From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt得意先To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 11
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt担当者From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt担当者To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 12
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtクラスTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 13
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt委託From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt委託To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 14
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtレポートTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 15
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtレジTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 16
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt品番From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt品番to.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 17
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtカラーTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 18
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txtサイズTo.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 19
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt季節From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt季節To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        If .gudt項目Data(intItem).mintFlag = 10 Or .gudt項目Data(intItem).mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = "自由選択"
                            drTitle.Item("TO") = ""
                            drTitle.Item("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 20
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt年月日From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt年月日To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 21
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt年月日２To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 22
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt年月日３To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 23
                        If .gudt項目Data(intItem).mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle.Item("POSY") = .gudt項目Data(intItem).mintPosY
                            drTitle.Item("NAME") = Replace(.gudt項目Data(intItem).mstrName, "*", "")
                            drTitle.Item("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            drTitle.Item("TO") = gFrmプリント範囲.txt年月日４To.Text
                            drTitle.Item("TOFLAG") = .gudt項目Data(intItem).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If


                End Select
            End With
        Next


    End Sub


    ''' <summary>
    ''' Copies sorted condition rows 0 to intmax into the numbered label sets: row 0 into lbl1, row
    ''' 1 into lbl2, up to row 9 into lbl10. Labels are only switched on here, never off.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)

        Dim drTitle As DataRow

        ' intmax is an index, not a count, and must be below dtbTitle.Rows.Count or Rows(intRow)
        ' throws; the caller passes row count minus one.
        For intRow As Integer = 0 To intmax

            drTitle = dtbTitle.Rows(intRow)

            ' Rows past index 9 match no Case, so an eleventh condition or later is read but not
            ' printed.
            Select Case intRow
                Case 0
                    ' When TOFLAG is 1 the To label and the Kara label beside it appear; with 0
                    ' the row prints as name and From only, which is how free-choice rows show.
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl1Kara.Visible = True
                        lbl1To.Visible = True
                        Me.lbl1To.Text = drTitle.Item("TO")
                    End If
                    ' Name and From print for each row that has a slot.
                    lbl1.Visible = True
                    lbl1From.Visible = True
                    Me.lbl1.Text = drTitle.Item("NAME")
                    Me.lbl1From.Text = drTitle.Item("FROM")
                Case 1
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl2Kara.Visible = True
                        lbl2To.Visible = True
                        Me.lbl2To.Text = drTitle.Item("TO")
                    End If
                    lbl2.Visible = True
                    lbl2From.Visible = True
                    Me.lbl2.Text = drTitle.Item("NAME")
                    Me.lbl2From.Text = drTitle.Item("FROM")
                Case 2
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl3Kara.Visible = True
                        lbl3To.Visible = True
                        Me.lbl3To.Text = drTitle.Item("TO")
                    End If
                    lbl3.Visible = True
                    lbl3From.Visible = True
                    Me.lbl3.Text = drTitle.Item("NAME")
                    Me.lbl3From.Text = drTitle.Item("FROM")
                Case 3
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl4Kara.Visible = True
                        lbl4To.Visible = True
                        Me.lbl4To.Text = drTitle.Item("TO")
                    End If
                    lbl4.Visible = True
                    lbl4From.Visible = True
                    Me.lbl4.Text = drTitle.Item("NAME")
                    Me.lbl4From.Text = drTitle.Item("FROM")
                Case 4
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl5Kara.Visible = True
                        lbl5To.Visible = True
                        Me.lbl5To.Text = drTitle.Item("TO")
                    End If
                    lbl5.Visible = True
                    lbl5From.Visible = True
                    Me.lbl5.Text = drTitle.Item("NAME")
                    Me.lbl5From.Text = drTitle.Item("FROM")
                Case 5
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl6Kara.Visible = True
                        lbl6To.Visible = True
                        Me.lbl6To.Text = drTitle.Item("TO")
                    End If
                    lbl6.Visible = True
                    lbl6From.Visible = True
                    Me.lbl6.Text = drTitle.Item("NAME")
                    Me.lbl6From.Text = drTitle.Item("FROM")
                Case 6
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl7Kara.Visible = True
                        lbl7To.Visible = True
                        Me.lbl7To.Text = drTitle.Item("TO")
                    End If
                    lbl7.Visible = True
                    lbl7From.Visible = True
                    Me.lbl7.Text = drTitle.Item("NAME")
                    Me.lbl7From.Text = drTitle.Item("FROM")
                Case 7
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl8Kara.Visible = True
                        lbl8To.Visible = True
                        Me.lbl8To.Text = drTitle.Item("TO")
                    End If
                    lbl8.Visible = True
                    lbl8From.Visible = True
                    Me.lbl8.Text = drTitle.Item("NAME")
                    Me.lbl8From.Text = drTitle.Item("FROM")
                Case 8
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl9Kara.Visible = True
                        lbl9To.Visible = True
                        Me.lbl9To.Text = drTitle.Item("TO")
                    End If
                    lbl9.Visible = True
                    lbl9From.Visible = True
                    Me.lbl9.Text = drTitle.Item("NAME")
                    Me.lbl9From.Text = drTitle.Item("FROM")
                Case 9
                    If CInt(drTitle.Item("TOFLAG")) = 1 Then
                        lbl10Kara.Visible = True
                        lbl10To.Visible = True
                        Me.lbl10To.Text = drTitle.Item("TO")
                    End If
                    lbl10.Visible = True
                    lbl10From.Visible = True
                    Me.lbl10.Text = drTitle.Item("NAME")
                    Me.lbl10From.Text = drTitle.Item("FROM")

            End Select

        Next
    End Sub

    ''' <summary>
    ''' Runs once before any FetchData. The labels and section sizes are set first, then the unbound
    ''' fields are registered so FetchData can assign them, then the per-run values (program id,
    ''' version, sequence, print time) that FetchData never overwrites.
    ''' </summary>
    Private Sub RptSK5022_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        'パラメータ設定
        Call sub検索条件設定処理()
        ' Fills the column headings lblH1 to lblH8.
        Call subヘッダー項目設定処理()

        '----------------------------
        '①テキストボックスの中身設定
        'TITLE
        '----------------------------
        If gintRbnFlag1 = 1 Then
            ' Department mode takes the subtotal caption from header entry 4, name 5; otherwise
            ' lblSUB_TOTAL keeps its designed text.
            Me.lblSUB_TOTAL.Text = gudt帳票ヘッダー項目Data(4).mstrHeaderNm5
        End If
        ' With gintIni下代表示 at 0 the report prints one money column per figure instead of two: the
        ' UKEI labels, the cost-rate labels and the lblPERCENT labels are hidden at detail,
        ' subgroup and store level, and the remaining DKEI headings are renamed 売価. FetchData
        ' matches this by filling the DKEI fields from the UKEI data columns, so the shown column
        ' holds the UKEI amounts.
        If gintIni下代表示 = 0 Then
            ' Section heights are set to these fixed values only in this mode; otherwise the
            ' designed heights stay.
            Detail.Height = 0.349
            GrpFSUB.Height = 0.45
            GrpFTENPO.Height = 0.45

            Me.lblH6.Visible = False
            Me.lblCOST_RATE.Visible = False
            Me.lblCOST_RATE_SUB.Visible = False
            Me.lblCOST_RATE_TENPO.Visible = False
            Me.lblPERCENT.Visible = False
            Me.lblPERCENT_SUB.Visible = False
            Me.lblPERCENT_TENPO.Visible = False
            Me.lblTITLE_UKEI.Visible = False
            Me.lblZEN_TANA_UKEI.Visible = False
            Me.lblSIIRE_UKEI.Visible = False
            Me.lblIDOFURI_UKEI.Visible = False
            Me.lblURI_UKEI.Visible = False
            Me.lblKEISAN_UKEI.Visible = False
            Me.lblTITLE_UKEI_SUB.Visible = False
            Me.lblZEN_TANA_UKEI_SUB.Visible = False
            Me.lblSIIRE_UKEI_SUB.Visible = False
            Me.lblIDOFURI_UKEI_SUB.Visible = False
            Me.lblURI_UKEI_SUB.Visible = False
            Me.lblKEISAN_UKEI_SUB.Visible = False
            Me.lblTITLE_UKEI_TENPO.Visible = False
            Me.lblZEN_TANA_UKEI_TENPO.Visible = False
            Me.lblSIIRE_UKEI_TENPO.Visible = False
            Me.lblIDOFURI_UKEI_TENPO.Visible = False
            Me.lblURI_UKEI_TENPO.Visible = False
            Me.lblKEISAN_UKEI_TENPO.Visible = False

            Me.lblTITLE_DKEI.Text = "売価"
            Me.lblTITLE_DKEI_SUB.Text = "売価"
            Me.lblTITLE_DKEI_TENPO.Text = "売価"

        End If

        ' Flags other than 1 and 2 leave GrpFSUB's visibility as designed. The subgroup sums and
        ' the shading reset both happen in GrpFSUB_Format.
        If gintRbnFlag1 = 1 Then
            ' The subtotal footer is switched on in department mode and off in maker mode.
            GrpFSUB.Visible = True
        ElseIf gintRbnFlag2 = 1 Then
            GrpFSUB.Visible = False
        End If
        ' The store footer shows in every mode.
        GrpFTENPO.Visible = True

        'フィールド追加
        Me.Fields.Add("PGMID")              'ＰＧＭＩＤ
        Me.Fields.Add("VER")                'Ｖｅｒ
        Me.Fields.Add("SEQ")                'ページ№
        Me.Fields.Add("DATE")               '印字日時
        Me.Fields.Add("TITLE")              'タイトル
        Me.Fields.Add("TENPO")
        Me.Fields.Add("TENPOCD")
        Me.Fields.Add("TENPONM")
        Me.Fields.Add("SUB_CD")
        Me.Fields.Add("CD")
        Me.Fields.Add("NM")
        Me.Fields.Add("ZEN_TANA_UKEI")
        Me.Fields.Add("ZEN_TANA_DKEI")
        Me.Fields.Add("ZEN_TANA_KOSU")
        Me.Fields.Add("SIIRE_UKEI")
        Me.Fields.Add("SIIRE_DKEI")
        Me.Fields.Add("SIIRE_KOSU")
        Me.Fields.Add("IDOFURI_UKEI")
        Me.Fields.Add("IDOFURI_DKEI")
        Me.Fields.Add("IDOFURI_KOSU")
        Me.Fields.Add("COST_RATE")
        Me.Fields.Add("URI_UKEI")
        Me.Fields.Add("URI_DKEI")
        Me.Fields.Add("URI_KOSU")
        Me.Fields.Add("KEISAN_UKEI")
        Me.Fields.Add("KEISAN_DKEI")
        Me.Fields.Add("KEISAN_KOSU")
        Me.Fields.Add("ZITU_UKEI")
        Me.Fields.Add("ZITU_DKEI")
        Me.Fields.Add("ZITU_KOSU")
        Me.Fields.Add("LOSUU_UKEI")
        Me.Fields.Add("LOSUU_DKEI")
        Me.Fields.Add("LOSUU_KOSU")
        Me.Fields.Add("SUB_TOTAL_CD")
        Me.Fields.Add("SUB_TOTAL_NM")

        '変数イニシャライズ
        i = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        'フィールドをセット
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' "#######0" prints the whole number without separators and with at least one digit, e.g.
        ' 7 as "7".
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The literal prefix and the 年, 月 and 日 characters pass through the format; a run at
        ' 9:05:03 prints the time part as 09:05:03.
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
        ' Slot 0 gets the row count as the progress maximum; FetchData writes the running count
        ' into slot 1.
        gcntFP.mcntFPintPbar(0) = mintDitailMax

    End Sub

    ''' <summary>
    ''' Called once per detail row. It reads row mintI and formats every money and quantity field
    ''' as text.
    ''' </summary>
    Private Sub RptSK5022_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        Dim drMain As DataRow
        Dim DrY As DataRow
        Dim objKEY(0) As Object
        Dim decSsir_UKEI As Decimal
        Dim decSsir_DKEI As Decimal

        ' mintI runs from 0 to mintDitailMax - 1: with 3 rows it reads 0, 1 and 2, and the fourth
        ' call sees 3 > 2 and ends the data. An empty table gives 0 > -1 on the first call, so no
        ' detail row prints.
        If mintI > mintDitailMax - 1 Then
            eArgs.EOF = True            '終端(EOF)フラグをTrueにセットする
            Exit Sub
        End If

        ' Cleared first so a store whose name lookup fails does not carry the previous row's name.
        Me.Fields("TENPONM").Value = ""             '店舗名をクリアしておく
        drMain = gdtbMain.Rows(mintI)

        'タイトル、日時、店舗セット
        Me.Fields("TITLE").Value = gHeaderTitle
        Me.Fields("TENPO").Value = drMain.Item("TENPO")

        ' Store code 99999 marks the all-stores total row: it prints with no code and the fixed
        ' name " 全店合計" in place of a master lookup.
        If CInt(drMain.Item("TENPO")) = 99999 Then
            Me.Fields("TENPOCD").Value = ""
            Me.Fields("TENPONM").Value = " 全店合計"
        Else
            ' "####0" prints the code without separators, e.g. 1234 as "1234".
            Me.Fields("TENPOCD").Value = Format(drMain.Item("TENPO"), "####0")
            ' Rows.Find needs gdtbTenpo to have a primary key; the one-element key array matches a
            ' single-column key holding the store code as Integer.
            objKEY(0) = CInt(drMain("TENPO"))
            DrY = gFrmプリント範囲.gdtbTenpo.Rows.Find(objKEY)
            ' A code missing from gdtbTenpo falls back to the text gobjCommDB supplies in
            ' mstrMsg_1, and only when FncGET_MSG returns True; otherwise the name stays empty.
            If DrY Is Nothing Then
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        Me.Fields("TENPONM").Value = .mstrMsg_1
                    End If
                End With
            Else
                Me.Fields("TENPONM").Value = DrY.Item("NM").ToString()
            End If
        End If

        'データセット
        Me.Fields("CD").Value = Format(CInt(drMain.Item("CD")), "###0")
        Me.Fields("SUB_CD").Value = CStr(drMain.Item("GRUP"))
        Me.Fields("NM").Value = CStr(drMain.Item("NAME"))
        ' The DKEI fields come from the UKEI columns when gintIni下代表示 is 0 and from the DKEI
        ' columns otherwise, matching the column layout chosen in DataInitialize.
        If gintIni下代表示 = 0 Then
            'デフォルト
            Me.Fields("ZEN_TANA_DKEI").Value = Format(CDec(drMain.Item("Z_UKEI")), "##,###,###,##0")
            Me.Fields("SIIRE_DKEI").Value = Format(CDec(drMain.Item("S_UKEI")), "##,###,###,##0")
            Me.Fields("IDOFURI_DKEI").Value = Format(CDec(drMain.Item("I_UKEI")), "##,###,###,##0")
            Me.Fields("URI_DKEI").Value = Format(CDec(drMain.Item("U_UKEI")), "##,###,###,##0")
            Me.Fields("KEISAN_DKEI").Value = Format(CDec(drMain.Item("TY_UKEI")), "##,###,###,##0")
            Me.Fields("ZITU_DKEI").Value = Format(CDec(drMain.Item("TA_UKEI")), "##,###,###,##0")
            ' LOSUU is TA minus TY, so TA 1000 against TY 1200 prints "-200".
            Me.Fields("LOSUU_DKEI").Value = Format(CDec(drMain.Item("TA_UKEI")) - CDec(drMain.Item("TY_UKEI")), "##,###,###,##0")
        Else
            Me.Fields("ZEN_TANA_DKEI").Value = Format(CDec(drMain.Item("Z_DKEI")), "##,###,###,##0")
            Me.Fields("SIIRE_DKEI").Value = Format(CDec(drMain.Item("S_DKEI")), "##,###,###,##0")
            Me.Fields("IDOFURI_DKEI").Value = Format(CDec(drMain.Item("I_DKEI")), "##,###,###,##0")
            Me.Fields("URI_DKEI").Value = Format(CDec(drMain.Item("U_DKEI")), "##,###,###,##0")
            Me.Fields("KEISAN_DKEI").Value = Format(CDec(drMain.Item("TY_DKEI")), "##,###,###,##0")
            Me.Fields("ZITU_DKEI").Value = Format(CDec(drMain.Item("TA_DKEI")), "##,###,###,##0")
            Me.Fields("LOSUU_DKEI").Value = Format(CDec(drMain.Item("TA_DKEI")) - CDec(drMain.Item("TY_DKEI")), "##,###,###,##0")
        End If

        ' The UKEI and KOSU fields are filled the same way in both modes; in mode 0 only their
        ' labels are hidden.
        Me.Fields("ZEN_TANA_UKEI").Value = Format(CDec(drMain.Item("Z_UKEI")), "##,###,###,##0")
        Me.Fields("ZEN_TANA_KOSU").Value = Format(CDec(drMain.Item("Z_KOSU")), "##,###,###,##0")

        decSsir_UKEI = 0
        decSsir_DKEI = 0

        ' The purchase cost and retail of the row give its cost rate. The subgroup and store
        ' running totals are added in Detail_Format, when the row prints.
        decSsir_DKEI = CDec(drMain.Item("S_DKEI"))
        decSsir_UKEI = CDec(drMain.Item("S_UKEI"))

        Me.Fields("SIIRE_UKEI").Value = Format(CDec(drMain.Item("S_UKEI")), "##,###,###,##0")
        Me.Fields("SIIRE_KOSU").Value = Format(CDec(drMain.Item("S_KOSU")), "##,###,###,##0")
        Me.Fields("IDOFURI_UKEI").Value = Format(CDec(drMain.Item("I_UKEI")), "##,###,###,##0")
        Me.Fields("IDOFURI_KOSU").Value = Format(CDec(drMain.Item("I_KOSU")), "##,###,###,##0")
        ' The cost rate is purchase DKEI over purchase UKEI times 100. Either side being 0 prints
        ' "0.00", which also keeps the Decimal division from throwing on a zero divisor.
        If decSsir_DKEI = 0 Or decSsir_UKEI = 0 Then
            Me.Fields("COST_RATE").Value = Format(0, "####0.00")
        Else
            ' "####0.00" rounds to two places: S_DKEI 600 over S_UKEI 900 gives 66.666..., printed
            ' "66.67".
            Me.Fields("COST_RATE").Value = Format(((decSsir_DKEI / decSsir_UKEI)) * 100, "####0.00")
        End If

        Me.Fields("URI_UKEI").Value = Format(CDec(drMain.Item("U_UKEI")), "##,###,###,##0")
        Me.Fields("URI_KOSU").Value = Format(CDec(drMain.Item("U_KOSU")), "##,###,###,##0")
        Me.Fields("KEISAN_UKEI").Value = Format(CDec(drMain.Item("TY_UKEI")), "##,###,###,##0")
        Me.Fields("KEISAN_KOSU").Value = Format(CDec(drMain.Item("TY_KOSU")), "##,###,###,##0")
        Me.Fields("ZITU_UKEI").Value = Format(CDec(drMain.Item("TA_UKEI")), "##,###,###,##0")
        Me.Fields("ZITU_KOSU").Value = Format(CDec(drMain.Item("TA_KOSU")), "##,###,###,##0")
        Me.Fields("LOSUU_UKEI").Value = Format(CDec(drMain.Item("TA_UKEI")) - CDec(drMain.Item("TY_UKEI")), "##,###,###,##0")
        Me.Fields("LOSUU_KOSU").Value = Format(CDec(drMain.Item("TA_KOSU")) - CDec(drMain.Item("TY_KOSU")), "##,###,###,##0")

        ' Advanced only after the row is fully read; Detail_Format relies on mintI - 1 being the
        ' row just delivered.
        mintI = mintI + 1
        ' Running count for the progress display, redrawn by cntsubFP_Disp.
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)

        ' Tells the engine a record was supplied, so it formats a detail row and calls FetchData
        ' again.
        eArgs.EOF = False

    End Sub

    ''' <summary>
    ''' Adds the row's purchase figures to the running totals, a bookmark for the row, and
    ''' alternates the row shading.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        '---------------------------
        '１）中付け文字列
        '---------------------------
        If gintRbnFlag1 = 1 Then
            ' The bookmark text comes from the bound labels, which already show the current row;
            ' the backslash nests the department entry under its store entry, e.g.
            ' "(店舗：12)name\(部門：5)name". With neither flag set no bookmark is added.
            Detail.AddBookmark("(店舗：" & lblTENPO.Text & ")" & lblTENPONM.Text & _
                                "\(部門：" & lblCD.Text & ")" & lblNM.Text)

        ElseIf gintRbnFlag2 = 1 Then
            ' Maker mode uses the same two-level text with the ﾒｰｶｰ caption.
            Detail.AddBookmark("(店舗：" & lblTENPO.Text & ")" & lblTENPONM.Text & _
                                "\(ﾒｰｶｰ：" & lblCD.Text & ")" & lblNM.Text)
        End If

        ' The row printed (mintI - 1) adds its purchase cost and retail into the subgroup and store
        ' running totals here, not in FetchData: the next row is fetched before the footers that
        ' close a group format, so it must not count yet. The footers turn the totals into cost
        ' rates and then zero them.
        Row_M = gdtbMain.Rows(mintI - 1)
        ' Each printed row adds to both levels, so a store's sums cover all of its subgroups while
        ' a subgroup's restart at each subgroup footer.
        mdecSsir_Dkei_Sub = mdecSsir_Dkei_Sub + CDec(Row_M.Item("S_DKEI"))
        mdecSsir_Ukei_Sub = mdecSsir_Ukei_Sub + CDec(Row_M.Item("S_UKEI"))
        mdecSsir_Dkei_Tenpo = mdecSsir_Dkei_Tenpo + CDec(Row_M.Item("S_DKEI"))
        mdecSsir_Ukei_Tenpo = mdecSsir_Ukei_Tenpo + CDec(Row_M.Item("S_UKEI"))

        ' Shading alternates from the reset: i = 0 shades, 1 leaves the default, 2 shades, so each
        ' subgroup's first row is shaded.
        If i Mod 2 = 0 Then
            Detail.BackColor = Color.Gainsboro
        Else
            ' Nothing assigns the default Color value, Color.Empty, so the row has no fill of its
            ' own.
            Detail.BackColor = Nothing
        End If

        i = i + 1

    End Sub

    ''' <summary>
    ''' Sets the column headings from gudt帳票ヘッダー項目Data: lblH1 and lblH2 from entry 4 (names 1 and 2
    ''' in department mode, 3 and 4 in maker mode) and lblH3 to lblH8 from entry 1, names 3 to 8.
    ''' With neither flag set, lblH1 and lblH2 keep their designed text.
    ''' </summary>
    Private Sub subヘッダー項目設定処理()

        Dim intI As Integer
        intI = 1

        If gintRbnFlag1 = 1 Then
            Me.lblH1.Text = gudt帳票ヘッダー項目Data(4).mstrHeaderNm1
            Me.lblH2.Text = gudt帳票ヘッダー項目Data(4).mstrHeaderNm2
        ElseIf gintRbnFlag2 = 1 Then
            Me.lblH1.Text = gudt帳票ヘッダー項目Data(4).mstrHeaderNm3
            Me.lblH2.Text = gudt帳票ヘッダー項目Data(4).mstrHeaderNm4
        End If
        Me.lblH3.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3
        Me.lblH4.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4
        Me.lblH5.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm5
        Me.lblH6.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm6
        Me.lblH7.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7
        Me.lblH8.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8

    End Sub

    ''' <summary>
    ''' Prints the subgroup cost rate as a ratio of sums, not an average of row rates: rows with
    ''' purchases 300/500 and 450/1000 give 750 / 1500 × 100 = "50.00", although their own rates are
    ''' 60.00 and 45.00.
    ''' </summary>
    Private Sub GrpFSUB_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFSUB.Format
        ' A zero sum on either side prints "0.00" and avoids dividing by zero.
        If mdecSsir_Ukei_Sub = 0 Or mdecSsir_Dkei_Sub = 0 Then
            lblCOST_RATE_SUB.Text = Format(0, "####0.00")
        Else
            lblCOST_RATE_SUB.Text = Format(((mdecSsir_Dkei_Sub / mdecSsir_Ukei_Sub)) * 100, "####0.00")
        End If
        ' Zeroing here starts the next subgroup's sums from the row after this footer.
        mdecSsir_Ukei_Sub = 0
        mdecSsir_Dkei_Sub = 0
        ' Restarting the counter makes the next subgroup's first row shaded again.
        i = 0
    End Sub

    ''' <summary>
    ''' Same ratio-of-sums rate for the whole store, over the rows since the previous store footer.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        If mdecSsir_Ukei_Tenpo = 0 Or mdecSsir_Dkei_Tenpo = 0 Then
            lblCOST_RATE_TENPO.Text = Format(0, "####0.00")
        Else
            lblCOST_RATE_TENPO.Text = Format(((mdecSsir_Dkei_Tenpo / mdecSsir_Ukei_Tenpo)) * 100, "####0.00")
        End If
        ' Zeroed for the next store; the shading counter is left to GrpFSUB_Format.
        mdecSsir_Ukei_Tenpo = 0
        mdecSsir_Dkei_Tenpo = 0
    End Sub
End Class
