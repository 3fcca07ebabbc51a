''' <summary>
''' Holds four integers parsed from "X,Y,W,H" and accepts them only when Check passes.
''' </summary>
Public Class AutoPosition
    Public X As Integer
    Public Y As Integer
    Public W As Integer
    Public H As Integer

    Public Function Check() As Boolean
        ' X and Y must lie in 0–100 and W and H in 10–100; for example "0,0,5,50" fails because W
        ' is below 10.
        If X < 0 OrElse Y < 0 OrElse W < 10 OrElse H < 10 Then Return False
        If X > 100 OrElse Y > 100 OrElse W > 100 OrElse H > 100 Then Return False
        Return True
    End Function

    Public Shared Function FromString(ByVal source As String) As AutoPosition
        Dim tokens As String() = source.Split(","c)
        If tokens.Length <> 4 Then Return Nothing
        Dim retval As New AutoPosition
        If Not Integer.TryParse(tokens(0), retval.X) Then Return Nothing
        If Not Integer.TryParse(tokens(1), retval.Y) Then Return Nothing
        If Not Integer.TryParse(tokens(2), retval.W) Then Return Nothing
        If Not Integer.TryParse(tokens(3), retval.H) Then Return Nothing
        If Not retval.Check Then Return Nothing
        Return retval
    End Function
End Class
