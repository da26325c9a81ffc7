Imports System.Data.OracleClient
Imports System.Reflection

''' <summary>
''' Runs every Public Sub named Test… of this assembly's classes on the UI thread and ends with
''' the line "N passed, N failed".
''' </summary>
Public Module TestMain
    <STAThread()> _
    Public Function Main(ByVal args() As String) As Integer
        Dim intPass, intFail As Integer
        Dim bytSettings = File.ReadAllBytes(SETTINGS)
        For Each typ In GetType(TestMain).Assembly.GetTypes().OrderBy(Function(t) t.Name)
            For Each mth In typ.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                If Not mth.Name.StartsWith("Test") Then Continue For
                If args.Length > 0 AndAlso Not (typ.Name & "." & mth.Name).Contains(args(0)) Then Continue For
                Try
                    mth.Invoke(If(mth.IsStatic, Nothing, Activator.CreateInstance(typ)), Nothing)
                    intPass += 1
                    Console.WriteLine("ok   " & typ.Name & "." & mth.Name)
                Catch ex As Exception
                    intFail += 1
                    Console.WriteLine("FAIL " & typ.Name & "." & mth.Name & ": " & If(ex.InnerException, ex).ToString())
                End Try
            Next
        Next
        File.WriteAllBytes(SETTINGS, bytSettings)
        Console.WriteLine(intPass & " passed, " & intFail & " failed")
        Return If(intFail = 0, 0, 1)
    End Function
End Module

''' <summary>
''' Starts the program the way Main does, with fresh globals, and answers the modal windows it
''' opens: message boxes are closed and their texts kept; file dialogs get FileAnswer.
''' </summary>
Public Module Harness
    Public Const CONNECT As String = "Host=localhost;Port=5432;Database=sk5022;Username=sk5022;Password=sk5022"
    Public ReadOnly APP As String = Application.StartupPath
    Public ReadOnly SETTINGS As String = Path.Combine(APP, "INI", "初期設定.xml")
    Public ReadOnly DEFINITION As String = Path.Combine(APP, "INI", "SK5022_在庫報告書.xml")
    Public Messages As New List(Of String)
    ''' <summary>Full path typed into the next file dialog; Nothing cancels it.</summary>
    Public FileAnswer As String
    ''' <summary>Called for each other modal window while the program runs; True once handled.</summary>
    Public OnWindow As Func(Of Form, Boolean)
    Private mstrPristine As String

    ''' <summary>Puts the shipped settings back and makes every global anew, as a fresh start has them.</summary>
    Public Sub ResetProgram(Optional ByVal blnKeepDefinition As Boolean = False)
        If mstrPristine Is Nothing Then mstrPristine = File.ReadAllText(SETTINGS, Text.Encoding.GetEncoding("Shift_JIS"))
        File.WriteAllText(SETTINGS, mstrPristine, Text.Encoding.GetEncoding("Shift_JIS"))
        If Not blnKeepDefinition AndAlso File.Exists(DEFINITION) Then File.Delete(DEFINITION)
        Messages.Clear()
        FileAnswer = Nothing
        OnWindow = Nothing
        gobjCommDB = New clsCommDB
        gobjTenpo = New clsMaster : gobjDbnri = New clsMaster : gobjBunri = New clsMaster
        gobjTanto = New clsMaster : gobjSiire = New clsMaster : gobjSyohn = New clsMaster
        gobjKmf = New clsMaster : gobjClass = New clsMaster : gobjRegmf = New clsMaster
        gobjBumon = New clsBumon : gobjMaker = New clsMaker : gobjSystm = New clsSystm
        gFrmMs_Get = New FrmMs_Get
        gFrm集計明細 = New Frm集計明細
        gFrmプリント範囲 = New Frmプリント範囲
        gdtbMain = New DataTable
        mcnnMate = New OracleConnection
        ReDim gudt項目Data(23)
        ReDim gudtチェックボックス項目Data(2)
        ReDim gudtラジオボックス項目Data(3)
        ReDim gudt帳票ヘッダー項目Data(4)
        ReDim gudtCommandData(5)
    End Sub

    ''' <summary>
    ''' Runs the program until it ends; steps run on the UI thread once the print-range dialog is
    ''' shown. A failure inside the steps closes the dialog and is thrown again here.
    ''' </summary>
    Public Sub RunProgram(ByVal steps As Action(Of Frmプリント範囲))
        Dim exFail As Exception = Nothing
        Dim dlg = gFrmプリント範囲
        Dim started = DateTime.Now
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick, Sub()
                                   If (DateTime.Now - started).TotalSeconds > 120 Then
                                       exFail = New TimeoutException("the program did not end")
                                       Application.Exit()
                                   End If
                                   AnswerWindows()
                               End Sub
        AddHandler dlg.Shown, Sub()
                                  dlg.BeginInvoke(New Action(Sub()
                                                                 Try
                                                                     steps(dlg)
                                                                 Catch ex As Exception
                                                                     exFail = ex
                                                                     dlg.Close()
                                                                 End Try
                                                             End Sub))
                              End Sub
        watch.Start()
        Application.Run(New mFrmSK5022)
        watch.Stop()
        If exFail IsNot Nothing Then Throw New Exception("in the program: " & exFail.Message, exFail)
    End Sub

    Private Sub AnswerWindows()
        For Each frm In Application.OpenForms.Cast(Of Form)().ToList()
            Dim fld = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If fld IsNot Nothing Then
                Messages.Add(CStr(fld.GetValue(frm)))
                frm.Close()
            ElseIf frm.GetType().FullName = "System.Windows.Forms.CommonDialog+DialogForm" Then
                AnswerFileDialog(frm)
            ElseIf OnWindow IsNot Nothing AndAlso frm.Visible AndAlso frm.Modal Then
                If OnWindow(frm) Then OnWindow = Nothing
            End If
        Next
    End Sub

    Private Sub AnswerFileDialog(ByVal frm As Form)
        Dim ctls = frm.Controls.Cast(Of Control)()
        If FileAnswer Is Nothing Then
            CType(ctls.First(Function(c) c.Text = "Cancel"), Button).PerformClick()
        Else
            ctls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileAnswer
            CType(ctls.First(Function(c) TypeOf c Is Button AndAlso (c.Text = "Save" OrElse c.Text = "Open")), Button).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Runs the program at 2026/12/10: every 選択… button is visited as a user tabbing through does
    ''' (the host loads its list then), then steps run and F1 ends it.
    ''' </summary>
    Public Sub RunAt1210(ByVal steps As Action(Of Frmプリント範囲))
        RunProgram(Sub(dlg)
                       dlg.txt日付From.Text = "2026/12/10"
                       For Each btn In Flat(dlg).Where(Function(c) c.Text = "選択…")
                           GetType(Control).GetMethod("OnEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(btn, New Object() {EventArgs.Empty})
                       Next
                       steps(dlg)
                       PressKey(dlg, Keys.F1)
                   End Sub)
    End Sub

    Public Function Flat(ByVal ctl As Control) As IEnumerable(Of Control)
        Return ctl.Controls.Cast(Of Control)().SelectMany(Function(c) Flat(c).Concat({c}))
    End Function

    ''' <summary>The text of message intNo.</summary>
    Public Function Msg(ByVal intNo As Integer) As String
        Using cnn As New OracleConnection(CONNECT)
            cnn.Open()
            Using cmd As New OracleCommand("SELECT MSG_1 FROM MSG WHERE MSG_NO = :MSG_NO", cnn)
                cmd.Parameters.AddWithValue(":MSG_NO", intNo)
                Return CStr(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>Presses a key on a form as the keyboard does (KeyPreview, KeyDown).</summary>
    Public Sub PressKey(ByVal frm As Form, ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {New KeyEventArgs(key)})
    End Sub

    ''' <summary>Runs SQL on the local database.</summary>
    Public Sub RunSql(ByVal strSql As String)
        Using cnn As New OracleConnection(CONNECT)
            cnn.Open()
            Using cmd As New OracleCommand(strSql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Check(ByVal blnOk As Boolean, ByVal strWhat As String)
        If Not blnOk Then Throw New Exception("expected: " & strWhat)
    End Sub

    Public Sub Same(ByVal objWant As Object, ByVal objGot As Object, ByVal strWhat As String)
        If Not Object.Equals(objWant, objGot) Then Throw New Exception(strWhat & ": expected [" & CStr(objWant) & "] got [" & CStr(objGot) & "]")
    End Sub
End Module
