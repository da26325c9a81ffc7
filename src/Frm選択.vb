''' <summary>
''' The five selection forms of the print-range dialog. Each keeps its ticks in its own list.
''' </summary>
Public Class Frm店舗選択
    Inherits Form
    Public Structure TENPO_SET
        Dim intCd As Integer
        Dim blnTSEL As Boolean
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As TENPO_SET
End Class

Public Class Frm部門選択
    Inherits Form
    Public Structure BUMON_SET
        Dim intCd As Integer
        Dim blnBSEL As Boolean
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As BUMON_SET
End Class

Public Class Frm仕入選択
    Inherits Form
    Public Structure SIIRE_SET
        Dim intCd As Integer
        Dim blnSEL As Boolean
    End Structure
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As SIIRE_SET
End Class

Public Class Frmメーカー選択
    Inherits Form
    Public Structure MAKER_SET
        Dim intCd As Integer
        Dim blnSEL As Boolean
    End Structure
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As MAKER_SET
End Class

Public Class Frm季節選択
    Inherits Form
    Public Structure KISETU_SET
        Dim intCd As Integer
        Dim blnSEL As Boolean
    End Structure
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As KISETU_SET
End Class
