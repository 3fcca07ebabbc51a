''' <summary>
''' One disk of a recording server; sizes in bytes.
''' </summary>
Public Class cDrive
    Public letter As String
    Public total As Long
    Public free As Long
End Class

''' <summary>
''' Video encoding capabilities of one graphics adapter of a server.
''' </summary>
Public Class GPUCaps
End Class

''' <summary>
''' Time zone of a server.
''' </summary>
Public Class TimeZoneInfo
End Class

''' <summary>
''' Protection state of one device.
''' </summary>
Public Class ProtectController
End Class

''' <summary>
''' A user-defined event source and the colour it is shown in.
''' </summary>
Public Class CustomObject
    Public id As Integer
    Public user As String
    Public color As Drawing.Color
End Class

Public NotInheritable Class cCommon
    ''' <summary>
    ''' True when the password holds a lowercase and an uppercase letter, a digit and another
    ''' character. The length is checked by the caller.
    ''' </summary>
    Public Shared Function IsStrongPassword(ByVal password As String) As Boolean
        Dim lower, upper, digit, other As Boolean
        For Each c As Char In If(password, "")
            If Char.IsLower(c) Then
                lower = True
            ElseIf Char.IsUpper(c) Then
                upper = True
            ElseIf Char.IsDigit(c) Then
                digit = True
            Else
                other = True
            End If
        Next
        Return lower AndAlso upper AndAlso digit AndAlso other
    End Function
End Class
