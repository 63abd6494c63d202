''' <summary>
''' The program's form. Main hides it at once; the game draws in the window that DxLib_Init opens.
''' </summary>
Public Class Form1
    Inherits Form
End Class
