''' <summary>
''' The list every selection form shows: "code name" lines with a tick each, 全選択 / 全解除, OK (the
''' ticks go back into the form's list) and キャンセル (nothing changes). The five forms below only
''' tell it how to reach their own list. Public only because the forms are.
''' </summary>
Public MustInherit Class Frm選択
    Inherits Form

    ''' <summary>
    ''' Rows are shown by position: item n of the box is entry n of the data. OK relies on this when
    ''' it writes the ticks back.
    ''' </summary>
    Private mclbList As New CheckedListBox

    ''' <summary>
    ''' These three accessors are the whole contract with a subclass. fncMax is the entry count, and
    ''' fncText and pblnSel are called only with indexes 0 to fncMax() - 1.
    ''' </summary>
    Friend MustOverride Function fncMax() As Integer
    Friend MustOverride Function fncText(ByVal intI As Integer) As String
    Friend MustOverride Property pblnSel(ByVal intI As Integer) As Boolean

    Public Sub New()
        Dim btn As Button
        Dim intI As Integer
        ' Button order matters. Each button's index becomes its Tag, and subBtn_Click acts on 0
        ' 全選択, 1 全解除, 2 OK and 3 キャンセル.
        Dim strBtn() As String = {"全選択", "全解除", "OK", "キャンセル"}

        ' "Frm店舗選択" gives the caption "店舗選択".
        Me.Text = Mid(Me.GetType.Name, 4)
        Me.Font = New Font("IPAGothic", 10.5F)
        Me.ClientSize = New Size(380, 480)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        mclbList.SetBounds(10, 10, 360, 420)
        ' A single click toggles a tick instead of first selecting the row.
        mclbList.CheckOnClick = True
        Me.Controls.Add(mclbList)

        For intI = 0 To 3
            btn = New Button
            btn.Text = strBtn(intI)
            btn.Tag = intI
            ' Buttons sit 92 pixels apart below the list, at x = 10, 102, 194 and 286. The last
            ' one ends at 371, inside the 380-wide client area.
            btn.SetBounds(10 + intI * 92, 440, 85, 30)
            AddHandler btn.Click, AddressOf subBtn_Click
            Me.Controls.Add(btn)
            ' Esc presses キャンセル and so runs Case 3 of subBtn_Click.
            If intI = 3 Then Me.CancelButton = btn
        Next
    End Sub

    ''' <summary>The list is filled each time the form is shown, from the ticks kept now.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Dim intI As Integer

        ' The base call comes first so that VisibleChanged handlers still run.
        MyBase.OnVisibleChanged(e)
        ' Only showing the form refills the box; hiding it leaves the box as it is. Ticks reach
        ' the data only on OK, so after キャンセル the next showing displays the kept ticks again.
        If Me.Visible Then
            ' The same form can be shown many times, so the box must be cleared; otherwise the
            ' entries would be appended again.
            mclbList.Items.Clear()
            For intI = 0 To fncMax() - 1
                mclbList.Items.Add(fncText(intI), pblnSel(intI))
            Next
        End If
    End Sub

    Private Sub subBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intI As Integer

        ' Tag is read late-bound from Object; it holds the button index set in New.
        Select Case CInt(sender.Tag)
            Case 0, 1
                For intI = 0 To mclbList.Items.Count - 1
                    ' The value is True only for 全選択 (Tag 0), so 全解除 (Tag 1) unticks every row.
                    ' Only the box changes here, not the data.
                    mclbList.SetItemChecked(intI, (sender.Tag = 0))
                Next
            Case 2
                For intI = 0 To mclbList.Items.Count - 1
                    ' Position intI in the box is entry intI of the data, as filled in
                    ' OnVisibleChanged.
                    pblnSel(intI) = mclbList.GetItemChecked(intI)
                Next
                ' When the form was opened with ShowDialog, setting DialogResult closes it and
                ' returns this value to the caller.
                Me.DialogResult = DialogResult.OK
            Case 3
                Me.DialogResult = DialogResult.Cancel
        End Select
    End Sub

    ''' <summary>How many entries are ticked.</summary>
    Friend Function fncSel_Count() As Integer
        Dim intI As Integer

        ' The count comes from the kept data, so ticks changed on screen but not confirmed with OK
        ' are not counted. With fncMax() 0 the result is 0.
        For intI = 0 To fncMax() - 1
            If pblnSel(intI) Then fncSel_Count += 1
        Next
    End Function
End Class

''' <summary>
''' The caller fills mudtTENPO_SET and mintTenpo_Max before showing the form, and reads blnTSEL back
''' after OK.
''' </summary>
Public Class Frm店舗選択
    Inherits Frm選択
    Public Structure TENPO_SET
        Dim intCd As Integer
        Dim strNm As String
        Dim blnTSEL As Boolean
    End Structure
    ''' <summary>
    ''' This is the number of entries in use. mudtTENPO_SET must hold at least this many elements,
    ''' since indexes up to mintTenpo_Max - 1 are read.
    ''' </summary>
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As TENPO_SET

    Friend Overrides Function fncMax() As Integer
        Return mintTenpo_Max
    End Function

    Friend Overrides Function fncText(ByVal intI As Integer) As String
        ' The text is the code, one space, then the name: code 12 with name "A" gives "12 A".
        Return mudtTENPO_SET(intI).intCd & " " & mudtTENPO_SET(intI).strNm
    End Function

    Friend Overrides Property pblnSel(ByVal intI As Integer) As Boolean
        Get
            Return mudtTENPO_SET(intI).blnTSEL
        End Get
        Set(ByVal value As Boolean)
            ' The array element is written in place, so the tick stays in the caller's array.
            mudtTENPO_SET(intI).blnTSEL = value
        End Set
    End Property
End Class

''' <summary>
''' Same pattern as Frm店舗選択, over mudtBUMON_SET and mintBumon_Max; the tick field here is blnBSEL.
''' </summary>
Public Class Frm部門選択
    Inherits Frm選択
    Public Structure BUMON_SET
        Dim intCd As Integer
        Dim strNm As String
        Dim blnBSEL As Boolean
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As BUMON_SET

    Friend Overrides Function fncMax() As Integer
        Return mintBumon_Max
    End Function

    Friend Overrides Function fncText(ByVal intI As Integer) As String
        Return mudtBUMON_SET(intI).intCd & " " & mudtBUMON_SET(intI).strNm
    End Function

    Friend Overrides Property pblnSel(ByVal intI As Integer) As Boolean
        Get
            Return mudtBUMON_SET(intI).blnBSEL
        End Get
        Set(ByVal value As Boolean)
            mudtBUMON_SET(intI).blnBSEL = value
        End Set
    End Property
End Class

''' <summary>
''' Same pattern over mudtSiire_SET and mintSiire_Max, with blnSEL as the tick field.
''' </summary>
Public Class Frm仕入選択
    Inherits Frm選択
    Public Structure SIIRE_SET
        Dim intCd As Integer
        Dim strNm As String
        Dim blnSEL As Boolean
    End Structure
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As SIIRE_SET

    Friend Overrides Function fncMax() As Integer
        Return mintSiire_Max
    End Function

    Friend Overrides Function fncText(ByVal intI As Integer) As String
        Return mudtSiire_SET(intI).intCd & " " & mudtSiire_SET(intI).strNm
    End Function

    Friend Overrides Property pblnSel(ByVal intI As Integer) As Boolean
        Get
            Return mudtSiire_SET(intI).blnSEL
        End Get
        Set(ByVal value As Boolean)
            mudtSiire_SET(intI).blnSEL = value
        End Set
    End Property
End Class

''' <summary>
''' Same pattern over mudtmaker_SET and mintmaker_Max.
''' </summary>
Public Class Frmメーカー選択
    Inherits Frm選択
    Public Structure MAKER_SET
        Dim intCd As Integer
        Dim strNm As String
        Dim blnSEL As Boolean
    End Structure
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As MAKER_SET

    Friend Overrides Function fncMax() As Integer
        Return mintmaker_Max
    End Function

    Friend Overrides Function fncText(ByVal intI As Integer) As String
        Return mudtmaker_SET(intI).intCd & " " & mudtmaker_SET(intI).strNm
    End Function

    Friend Overrides Property pblnSel(ByVal intI As Integer) As Boolean
        Get
            Return mudtmaker_SET(intI).blnSEL
        End Get
        Set(ByVal value As Boolean)
            mudtmaker_SET(intI).blnSEL = value
        End Set
    End Property
End Class

''' <summary>
''' Same pattern over mudtKISETU_SET and mintKISETU_Max.
''' </summary>
Public Class Frm季節選択
    Inherits Frm選択
    Public Structure KISETU_SET
        Dim intCd As Integer
        Dim strNm As String
        Dim blnSEL As Boolean
    End Structure
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As KISETU_SET

    Friend Overrides Function fncMax() As Integer
        Return mintKisetu_Max
    End Function

    Friend Overrides Function fncText(ByVal intI As Integer) As String
        Return mudtKISETU_SET(intI).intCd & " " & mudtKISETU_SET(intI).strNm
    End Function

    Friend Overrides Property pblnSel(ByVal intI As Integer) As Boolean
        Get
            Return mudtKISETU_SET(intI).blnSEL
        End Get
        Set(ByVal value As Boolean)
            mudtKISETU_SET(intI).blnSEL = value
        End Set
    End Property
End Class
