''' <summary>
''' Splits a command line into login and view segments, passing the rest of each segment to
''' AutoLogin or AutoView by its first word. The result exists only with a parsed login.
''' </summary>
Public Class Automation
    Public login As AutoLogin
    Public viewlist As New List(Of AutoView)

    Public Shared Function FromString(ByVal source As String) As Automation
        ' Splitting on space-dash keeps camera forms such as "2-5" inside one segment.
        Dim texts As String() = source.Split({" -"}, StringSplitOptions.RemoveEmptyEntries)
        If texts.Length = 0 Then Return Nothing
        Dim retval As New Automation
        For i As Integer = 0 To texts.Length - 1 Step 1
            Dim tokens As String() = texts(i).Split({" "c}, 2)
            If tokens.Length = 0 Then Continue For
            Select Case tokens(0)
                Case "l", "login"
                    ' Only the first login that parses is kept; one that fails leaves login
                    ' Nothing, so a later login segment is still tried.
                    If tokens.Length = 1 OrElse retval.login IsNot Nothing Then Continue For
                    retval.login = AutoLogin.FromString(tokens(1))
                Case "v", "view"
                    If tokens.Length = 1 Then Continue For
                    Dim testview As AutoView = AutoView.FromString(tokens(1))
                    ' Views beyond sixteen are dropped.
                    If testview Is Nothing OrElse retval.viewlist.Count >= 16 Then Continue For
                    retval.viewlist.Add(testview)
            End Select
        Next
        If retval.login Is Nothing Then Return Nothing
        Return retval
    End Function
End Class
