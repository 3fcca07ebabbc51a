''' <summary>
''' Combinable grid style bits: List Or Inset gives 3, and None (zero) means no style.
''' </summary>
<Flags()>
Public Enum SkinGridStyle
    None = 0
    List = 1
    Inset = 2
End Enum
