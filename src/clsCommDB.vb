Imports System.Data.OracleClient
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' The common class behind gobjCommDB: settings file, database connection, database date,
''' messages, the file choice and the CSV line writer, and the print sequence.
''' </summary>
Public Class clsCommDB

    Public Structure 初期設定Data
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim Xml下代表示 As String
    End Structure

    Public mstrPATH As String
    Public Xml初期設定 As 初期設定Data
    Public mcnnMate As New OracleConnection
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer
    Public mintPrintSEQ_999 As Integer

    ''' <summary>Reads the settings file INI\初期設定.xml (Shift_JIS); False when it is missing or unreadable.</summary>
    Public Function pfc共通開始(ByVal obj As Object) As Boolean
        Dim strFile As String = mstrPATH & "\INI\初期設定.xml"

        If File.Exists(strFile) = False Then
            Return False
        End If

        Try
            Using stream As New StreamReader(strFile, Encoding.GetEncoding("Shift_JIS"))
                Xml初期設定 = CType(New XmlSerializer(GetType(初期設定Data)).Deserialize(stream), 初期設定Data)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Writes Xml初期設定 back to the settings file.</summary>
    Public Sub psb共通終了()
        Dim serializer As New XmlSerializer(GetType(初期設定Data))

        Using stream As New StreamWriter(mstrPATH & "\INI\初期設定.xml", False, Encoding.GetEncoding("Shift_JIS"))
            serializer.Serialize(stream, Xml初期設定)
        End Using
    End Sub

    ''' <summary>Opens mcnnMate with the connection string Xmlオラクル; False when it cannot.</summary>
    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The database's date and time into mintSYSDATE (yyyymmdd) and mintSYSDATE_Time (hhmmss).</summary>
    Public Sub pfcGetSysdate()
        Dim dtmNow As Date

        Using cmd As New OracleCommand("SELECT CURRENT_TIMESTAMP FROM DUAL", mcnnMate)
            dtmNow = CDate(cmd.ExecuteScalar())
        End Using

        mintSYSDATE = CInt(Format(dtmNow, "yyyyMMdd"))
        mintSYSDATE_Time = CInt(Format(dtmNow, "HHmmss"))
    End Sub

    ''' <summary>The text of the first message numbered intFrom..intTo into mstrMsg_1; False when there is none.</summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Dim objMsg As Object

        Using cmd As New OracleCommand("SELECT MSG_1 FROM MSG WHERE MSG_NO BETWEEN :MSG_FROM AND :MSG_TO ORDER BY MSG_NO", mcnnMate)
            cmd.Parameters.AddWithValue(":MSG_FROM", intFrom)
            cmd.Parameters.AddWithValue(":MSG_TO", intTo)
            objMsg = cmd.ExecuteScalar()
        End Using

        If objMsg Is Nothing OrElse IsDBNull(objMsg) Then
            Return False
        End If

        mstrMsg_1 = CStr(objMsg)
        Return True
    End Function

    ''' <summary>
    ''' Lets the user choose the output file. mintCSV_Write_Status: 0 chosen, 1 cancelled,
    ''' 2 the name does not end with mstrCSV_Write_Filter_Chk, 9 error.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                dlg.AddExtension = False
                dlg.OverwritePrompt = False

                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Return
                End If

                mstrCSV_Write_File_Name = dlg.FileName
                mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)

                If mstrCSV_Write_File_Name.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                    mintCSV_Write_Status = 0
                Else
                    mintCSV_Write_Status = 2
                End If
            End Using
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    ''' <summary>Writes strText as one line (Shift_JIS, CrLf) to mstrCSV_Write_File_Name; overwrites when blnAppend is False.</summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        If strText.EndsWith(vbCrLf) Then
            strText = strText.Substring(0, strText.Length - vbCrLf.Length)
        End If

        Try
            Using stream As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Encoding.GetEncoding("Shift_JIS"))
                stream.Write(strText & vbCrLf)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
