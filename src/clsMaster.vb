Imports System.Data.OracleClient

''' <summary>
''' A master table helper: every one shares the host's connection and gobjCommDB.
''' </summary>
Public Class clsMaster
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class

''' <summary>部門 master (GRUP is its 分類).</summary>
Public Class clsBumon
    Inherits clsMaster

    Public Structure BUMON
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mintGRUP As Integer
        Dim mstrNM As String
    End Structure

    Public mintKaisya As Integer
    Public mudtBUMON(0) As BUMON

    Public Sub sub部門_Clear_All()
    End Sub

    Public Function fnc部門_get() As Boolean
        Return False
    End Function

    Public Sub FncBUMON_DT_Get_Print(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnTotal As Boolean, ByVal strWhere_D1 As String, ByVal strWhere_D2 As String)
    End Sub
End Class

''' <summary>Maker master.</summary>
Public Class clsMaker
    Inherits clsMaster

    Public Structure MAKER
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mstrNM As String
    End Structure

    Public mintKaisya As Integer
    Public mudtMAKER(0) As MAKER

    Public Sub subメーカ_Clear_All()
    End Sub

    Public Function fncメーカ_get() As Boolean
        Return False
    End Function

    Public Sub FncMAKER_DT_Get_Print(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnTotal As Boolean, ByVal strWhere_D1 As String, ByVal strWhere_D2 As String)
    End Sub
End Class

''' <summary>System record: 期首 month and 締日 closing day of the company.</summary>
Public Class clsSystm
    Inherits clsMaster

    Public Structure SYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure

    Public mudtSYSTM(0) As SYSTM

    Public Sub subシステム_Clear_All()
    End Sub

    Public Function fncシステム_get() As Boolean
        Return False
    End Function
End Class
