Imports System.Data.OracleClient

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

    Public Function pfc共通開始(ByVal obj As Object) As Boolean
        Return False
    End Function

    Public Sub psb共通終了()
    End Sub

    Public Function pfcDBOpen() As Boolean
        Return False
    End Function

    Public Sub pfcGetSysdate()
    End Sub

    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Return False
    End Function

    Public Sub pfcCSV_Write_Main()
    End Sub

    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Return False
    End Function
End Class
