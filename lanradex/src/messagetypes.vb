''' <summary>
''' Kinds of message ucMsgTextBox shows, each with its icon.
''' </summary>
Public Enum messagetypes
    clear
    information
    warning
    critical
End Enum
