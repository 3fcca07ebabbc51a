''' <summary>
''' Bit flags combined with Or: AUTO and EMPTY can be set together, and NONE (zero) means neither is
''' set.
''' </summary>
<Flags()>
Public Enum EVENTFLAGS
    NONE = 0
    AUTO = 1
    EMPTY = 2
End Enum
