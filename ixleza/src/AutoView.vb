''' <summary>
''' Parses one view from space-separated key:value tokens that add cameras, pick a screen, set a
''' position and start time, and switch on the full and autoplay flags. A token with a bad value is
''' skipped on its own without stopping the parse. The view is kept only if at least one camera
''' parsed.
''' </summary>
Public Class AutoView
    Public cameralist As New List(Of AutoCamera)
    Public screen As Integer
    Public position As AutoPosition
    Public timestamp As Long
    Public full As Boolean
    Public autoplay As Boolean

    Private basetime As DateTime = New DateTime(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc)
    Private tmax As Long = New DateTime(2999, 1, 1, 0, 0, 0, DateTimeKind.Utc).Subtract(basetime).TotalSeconds

    Public Shared Function FromString(ByVal source As String) As AutoView
        Dim tokens As String() = source.Split({" "c}, System.StringSplitOptions.RemoveEmptyEntries)
        If tokens.Length = 0 Then Return Nothing
        Dim retval As New AutoView
        For i As Integer = 0 To tokens.Length - 1 Step 1
            Dim colon As Integer = tokens(i).IndexOf(":"c)
            If colon = -1 Then Continue For
            Dim code As String = tokens(i).Substring(0, colon)
            Dim data As String = tokens(i).Substring(colon + 1)
            Select Case code
                Case "c", "camera"
                    Dim testcamera As AutoCamera = AutoCamera.FromString(data)
                    If testcamera Is Nothing Then Continue For
                    ' Cameras past the hundredth are dropped without error.
                    If retval.cameralist.Count >= 100 Then Continue For
                    retval.cameralist.Add(testcamera)
                Case "s", "screen"
                    Dim testscreen As Integer
                    If Not Integer.TryParse(data, testscreen) Then Continue For
                    If testscreen < 1 OrElse testscreen > 16 Then Continue For
                    retval.screen = testscreen
                Case "p", "position"
                    ' A later position token replaces an earlier one, and an invalid one resets
                    ' position to Nothing.
                    retval.position = AutoPosition.FromString(data)
                Case "t", "timestamp"
                    Dim testseconds As Long
                    If Not Long.TryParse(data, testseconds) Then Continue For
                    If testseconds < 0 Then Continue For
                    If testseconds > retval.tmax Then Continue For
                    ' The number counts seconds after basetime and is stored as a UTC Windows file
                    ' time in 100-nanosecond ticks; values below zero or above tmax leave
                    ' timestamp unchanged.
                    retval.timestamp = retval.basetime.AddSeconds(testseconds).ToFileTimeUtc
                Case "f", "full"
                    retval.full = True
                Case "a", "autoplay"
                    retval.autoplay = True
            End Select
        Next
        If retval.cameralist.Count = 0 Then Return Nothing
        Return retval
    End Function
End Class
