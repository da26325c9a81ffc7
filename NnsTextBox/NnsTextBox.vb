''' <summary>
''' A TextBox whose entry is limited by its length in Shift_JIS bytes.
''' </summary>
Public Class NnsTextBox
    Inherits TextBox

    ''' <summary>Largest entry in Shift_JIS bytes; 0 leaves it unlimited.</summary>
    Public Property MaxByte As Integer

    Private Shared mencSJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>True while the text is set by code, which is never cut.</summary>
    Private mblnCode As Boolean
    ''' <summary>The text before the latest change.</summary>
    Private mstrOld As String = ""

    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            mblnCode = True
            MyBase.Text = value
            mblnCode = False
        End Set
    End Property

    ''' <summary>
    ''' When the user's typing or pasting makes the text longer and past MaxByte, cuts what was
    ''' inserted to what still fits, keeping the unchanged text on both sides. A longer text set by
    ''' code stays, and may be overtyped without growing.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Dim strNew As String = MyBase.Text
        Dim intNew As Integer = mencSJIS.GetByteCount(strNew)
        If Not mblnCode AndAlso MaxByte > 0 AndAlso intNew > MaxByte AndAlso intNew > mencSJIS.GetByteCount(mstrOld) Then
            Dim intPre As Integer = 0
            Dim intSuf As Integer = 0
            Do While intPre < strNew.Length AndAlso intPre < mstrOld.Length AndAlso strNew(intPre) = mstrOld(intPre)
                intPre += 1
            Loop
            Do While intSuf < strNew.Length - intPre AndAlso intSuf < mstrOld.Length - intPre AndAlso
                     strNew(strNew.Length - 1 - intSuf) = mstrOld(mstrOld.Length - 1 - intSuf)
                intSuf += 1
            Loop
            Dim strHead As String = strNew.Substring(0, intPre)
            Dim strTail As String = strNew.Substring(strNew.Length - intSuf)
            Dim strIns As String = strNew.Substring(intPre, strNew.Length - intPre - intSuf)
            Dim intLimit As Integer = Math.Max(MaxByte, mencSJIS.GetByteCount(strHead & strTail))
            Do While mencSJIS.GetByteCount(strHead & strIns & strTail) > intLimit
                strIns = strIns.Remove(strIns.Length - 1)
            Loop
            Text = strHead & strIns & strTail
            SelectionStart = strHead.Length + strIns.Length
            Return
        End If
        mstrOld = strNew
        MyBase.OnTextChanged(e)
    End Sub
End Class
