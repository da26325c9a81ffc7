Imports System.Data.OracleClient

''' <summary>
''' A master table helper: every one shares the host's connection and gobjCommDB.
''' </summary>
Public Class clsMaster
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

    ''' <summary>
    ''' Fills dtb with TENPO and strCols of strTable: every store (A, strWhere_D1) x B (strWhere_D2)
    ''' of intKaisya when blnTenpo, and when blnTotal one row per B with TENPO 99999; ordered by
    ''' TENPO and strKey.
    ''' </summary>
    Protected Sub subDT_Get_Print(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnTotal As Boolean, ByVal strWhere_D1 As String, ByVal strWhere_D2 As String, _
                                  ByVal intKaisya As Integer, ByVal strTable As String, ByVal strCols As String, ByVal strKey As String)
        Dim strSQL As String = ""

        If blnTenpo = True Then
            strSQL = "SELECT A.CD AS TENPO, " & strCols & " FROM TENPO A, " & strTable & " B" & _
                " WHERE A.KAISYA = :KAISYA AND B.KAISYA = :KAISYA " & strWhere_D1 & " " & strWhere_D2
        End If
        If blnTotal = True Then
            If strSQL <> "" Then strSQL = strSQL & " UNION ALL "
            strSQL = strSQL & "SELECT 99999 AS TENPO, " & strCols & " FROM " & strTable & " B" & _
                " WHERE B.KAISYA = :KAISYA " & strWhere_D2
        End If
        If strSQL = "" Then
            Return
        End If

        Using cmd As New OracleCommand(strSQL & " ORDER BY TENPO, " & strKey, mcnnMate)
            cmd.Parameters.AddWithValue(":KAISYA", intKaisya)
            Call New OracleDataAdapter(cmd).Fill(dtb)
        End Using
    End Sub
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
        mudtBUMON(0).mintKAISYA = 0
        mudtBUMON(0).mintCD = 0
        mudtBUMON(0).mintGRUP = 0
        mudtBUMON(0).mstrNM = ""
    End Sub

    ''' <summary>Reads the 部門 of mudtBUMON(0)'s company and code; True when found.</summary>
    Public Function fnc部門_get() As Boolean
        Using cmd As New OracleCommand("SELECT NM, BUNRI FROM BUMON WHERE KAISYA = :KAISYA AND CD = :CD", mcnnMate)
            cmd.Parameters.AddWithValue(":KAISYA", mudtBUMON(0).mintKAISYA)
            cmd.Parameters.AddWithValue(":CD", mudtBUMON(0).mintCD)
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtBUMON(0).mintGRUP = CInt(rdr("BUNRI"))
                mudtBUMON(0).mstrNM = rdr("NM").ToString
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Fills dtb with TENPO, BUMON, BUNRI, NAME: every store (A, strWhere_D1) x 部門 (B, strWhere_D2)
    ''' of mintKaisya when blnTenpo, and when blnTotal one row per 部門 with TENPO 99999.
    ''' </summary>
    Public Sub FncBUMON_DT_Get_Print(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnTotal As Boolean, ByVal strWhere_D1 As String, ByVal strWhere_D2 As String)
        subDT_Get_Print(dtb, blnTenpo, blnTotal, strWhere_D1, strWhere_D2, mintKaisya, "BUMON", "B.CD AS BUMON, B.BUNRI AS BUNRI, B.NM AS NAME", "BUMON")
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
        mudtMAKER(0).mintKAISYA = 0
        mudtMAKER(0).mintCD = 0
        mudtMAKER(0).mstrNM = ""
    End Sub

    ''' <summary>Reads the maker of mudtMAKER(0)'s company and code; True when found.</summary>
    Public Function fncメーカ_get() As Boolean
        Using cmd As New OracleCommand("SELECT NM FROM MAKER WHERE KAISYA = :KAISYA AND CD = :CD", mcnnMate)
            cmd.Parameters.AddWithValue(":KAISYA", mudtMAKER(0).mintKAISYA)
            cmd.Parameters.AddWithValue(":CD", mudtMAKER(0).mintCD)
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtMAKER(0).mstrNM = rdr("NM").ToString
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Fills dtb with TENPO, MAKER, NAME: every store (A, strWhere_D1) x maker (B, strWhere_D2)
    ''' of mintKaisya when blnTenpo, and when blnTotal one row per maker with TENPO 99999.
    ''' </summary>
    Public Sub FncMAKER_DT_Get_Print(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnTotal As Boolean, ByVal strWhere_D1 As String, ByVal strWhere_D2 As String)
        subDT_Get_Print(dtb, blnTenpo, blnTotal, strWhere_D1, strWhere_D2, mintKaisya, "MAKER", "B.CD AS MAKER, B.NM AS NAME", "MAKER")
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
        mudtSYSTM(0).mintKAISYA = 0
        mudtSYSTM(0).mintHAJIME = 0
        mudtSYSTM(0).mintSIME = 0
    End Sub

    ''' <summary>Reads 期首 month and 締日 of mudtSYSTM(0)'s company; True when found.</summary>
    Public Function fncシステム_get() As Boolean
        Using cmd As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", mcnnMate)
            cmd.Parameters.AddWithValue(":KAISYA", mudtSYSTM(0).mintKAISYA)
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtSYSTM(0).mintHAJIME = CInt(rdr("HAJIME"))
                mudtSYSTM(0).mintSIME = CInt(rdr("SIME"))
            End Using
        End Using
        Return True
    End Function
End Class
