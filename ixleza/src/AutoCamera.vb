''' <summary>
''' Parses a camera reference of one to three dash-separated parts into a server number, a device
''' number and a meta flag. It returns Nothing on any part that fails to parse or falls outside its
''' range.
''' </summary>
Public Class AutoCamera
    Public serverid As Short
    Public deviceid As Short
    Public metaid As Short

    Public Shared Function FromString(ByVal source As String) As AutoCamera
        Dim tokens As String() = source.Split("-"c)
        If tokens.Length = 0 Then Return Nothing
        Dim third As String = tokens(tokens.Length - 1)
        ' A last part that starts with a letter is read as the trailing option part, which only
        ' matters with two parts: "4-m" gives server 1, device 4 and meta flag 1, while "2-5"
        ' gives server 2, device 5.
        Dim containsaudioconfig As Boolean = (third.Length > 0 AndAlso Char.IsLetter(third(0)))
        Dim t1 As String
        Dim t2 As String
        Dim t3 As String
        If tokens.Length = 1 Then
            t1 = "1"
            t2 = tokens(0)
            t3 = ""
        ElseIf tokens.Length = 3 Then
            t1 = tokens(0)
            t2 = tokens(1)
            t3 = tokens(2)
        ElseIf tokens.Length = 2 Then
            t1 = If(containsaudioconfig, "1", tokens(0))
            t2 = If(containsaudioconfig, tokens(0), tokens(1))
            t3 = If(containsaudioconfig, tokens(1), "")
        Else
            Return Nothing
        End If
        Dim retval As New AutoCamera
        If Not Short.TryParse(t1, retval.serverid) Then Return Nothing
        If Not Short.TryParse(t2, retval.deviceid) Then Return Nothing
        If retval.serverid < 1 OrElse retval.serverid > 9999 Then Return Nothing
        If retval.deviceid < 1 OrElse retval.deviceid > 999 Then Return Nothing
        If t3.Contains("m") Then retval.metaid = 1
        Return retval
    End Function
End Class
