''' <summary>
''' Holds a single Short cursor value in a public, mutable field.
''' </summary>
Public Structure MetaCursorInfo
    Public cursor As Short
End Structure
