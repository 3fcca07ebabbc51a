''' <summary>
''' Reads administrator, user and password from space-separated key:value tokens, accepting short or
''' long keys, and yields Nothing unless all three end up non-empty.
''' </summary>
Public Class AutoLogin
    Public administrator As String
    Public user As String
    Public password As String

    Public Shared Function FromString(ByVal source As String) As AutoLogin
        Dim tokens As String() = source.Split({" "c}, System.StringSplitOptions.RemoveEmptyEntries)
        If tokens.Length < 3 Then Return Nothing
        Dim retval As New AutoLogin
        For i As Integer = 0 To tokens.Length - 1 Step 1
            Dim colon As Integer = tokens(i).IndexOf(":"c)
            If colon = -1 Then Continue For
            Dim code As String = tokens(i).Substring(0, colon)
            ' Only the first colon splits, so a password may itself contain colons; a repeated key
            ' overwrites the earlier value.
            Dim data As String = tokens(i).Substring(colon + 1)
            Select Case code
                Case "u", "user" : retval.user = data
                Case "p", "password" : retval.password = data
                Case "a", "administrator" : retval.administrator = data
            End Select
        Next
        ' A key never given leaves its field Nothing, which VB compares equal to "", so it fails
        ' here too.
        If retval.user = "" OrElse retval.password = "" OrElse retval.administrator = "" Then Return Nothing
        Return retval
    End Function
End Class
