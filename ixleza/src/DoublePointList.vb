' A list of DoublePoint that converts to and from one string of space-separated numbers,
' alternating X and Y.
Imports atscomm

Public Class DoublePointList
    Inherits List(Of DoublePoint)

    Public Overloads Shared Function FromString(ByVal input As String) As DoublePointList
        Dim pieces() As String
        Dim list As New DoublePointList
        Dim posxs, posys As String
        Dim posx, posy As Double

        ' An empty input gives an empty list rather than an error.
        If input = "" Then Return list

        pieces = input.Split
        ' Tokens are taken in pairs, and a trailing odd token is ignored; for example "1 2 3"
        ' yields the single point (1, 2).
        For i As Integer = 0 To pieces.Length \ 2 - 1
            posxs = pieces(2 * i)
            posx = Converter.ToDouble(posxs, True)
            posys = pieces(2 * i + 1)
            posy = Converter.ToDouble(posys, True)

            list.Add(New DoublePoint(posx, posy))
        Next

        Return list
    End Function

    Public Overrides Function ToString() As String
        Dim output As New Text.StringBuilder

        For i As Integer = 0 To Count - 1
            output.Append(MyBase.Item(i).ToString + " ")
        Next

        If output.Length > 0 Then
            ' Removes the space left after the last point, so the output splits back into the same
            ' tokens.
            output.Length -= 1
        End If

        Return output.ToString
    End Function
End Class
