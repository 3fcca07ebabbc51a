''' <summary>
''' Bit flags for a cell's kinds, powers of two so they combine.
''' </summary>
Public Enum CELLSTATE
    ISMEDIA = 1
    ISEVENT = 2
    ISBOOKMARK = 4
End Enum
