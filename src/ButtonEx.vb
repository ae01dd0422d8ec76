''' <summary>
''' The program's button for dialogs; a plain Windows Forms button.
''' </summary>
Public Class ButtonEx
    Inherits Button
End Class
