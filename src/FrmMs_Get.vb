Imports System.Data.OracleClient

''' <summary>
''' Staff search list used by Shift+F1 (key 13).
''' </summary>
Public Class FrmMs_Get
    Inherits Form

    Public mcnnMate As OracleConnection
End Class
