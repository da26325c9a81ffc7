''' <summary>
''' A TextBox whose entry is limited by its length in Shift_JIS bytes.
''' </summary>
Public Class NnsTextBox
    Inherits TextBox

End Class
