''' <summary>
''' Splitting of nested field lists. Level 0 separates the fields of one item with "|", level 1
''' separates items with ";". A backslash makes the next character literal, so a field holds "|",
''' ";" or "\" when written as "\|", "\;" or "\\". An item put into a level-1 list is escaped the
''' same way once more, and SafeSplit removes one escaping per level.
''' </summary>
Public NotInheritable Class StringHelper
    Private Const ESCAPE As Char = "\"c
    Private Shared ReadOnly separators() As Char = {"|"c, ";"c}

    ''' <summary>
    ''' Example: SafeSplit(0, "1|a\|b|") gives "1", "a|b" and "". Empty text gives one empty field.
    ''' </summary>
    Public Shared Function SafeSplit(ByVal level As Integer, ByVal text As String) As String()
        Dim separator As Char = separators(level)
        Dim parts As New List(Of String)
        Dim current As New Text.StringBuilder
        Dim i As Integer
        text = If(text, "")
        Do While i < text.Length
            Dim c As Char = text(i)
            If c = ESCAPE AndAlso i + 1 < text.Length Then
                i += 1
                current.Append(text(i))
            ElseIf c = separator Then
                parts.Add(current.ToString)
                current.Length = 0
            Else
                current.Append(c)
            End If
            i += 1
        Loop
        parts.Add(current.ToString)
        Return parts.ToArray
    End Function

    ''' <summary>
    ''' Replaces search with replacement in text, every occurrence when all is True, else the first.
    ''' Nothing text gives "" and an empty search leaves the text as it is.
    ''' </summary>
    Public Shared Function SafeReplace(ByVal text As String, ByVal search As String, ByVal replacement As String, ByVal ignorecase As Boolean, ByVal all As Boolean) As String
        If text Is Nothing Then Return ""
        If String.IsNullOrEmpty(search) Then Return text
        Dim comparison As StringComparison = If(ignorecase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Dim result As New Text.StringBuilder
        Dim start As Integer
        Dim found As Integer = text.IndexOf(search, comparison)
        Do While found > -1
            result.Append(text, start, found - start).Append(replacement)
            start = found + search.Length
            If Not all Then Exit Do
            found = text.IndexOf(search, start, comparison)
        Loop
        Return result.Append(text, start, text.Length - start).ToString
    End Function
End Class
