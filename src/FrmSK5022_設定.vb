''' <summary>
''' Settings (Shift+F5): the report printer.
''' </summary>
Public Class FrmSK5022_設定
    Inherits Form
End Class
