''' <summary>
''' One edge of an OverRectangle: a thin control filled with its BackColor that takes the mouse for
''' resizing.
''' </summary>
Public Class OverLine
    Inherits Control
End Class
