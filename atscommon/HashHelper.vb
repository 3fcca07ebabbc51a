Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class HashHelper
    ''' <summary>
    ''' Lowercase hex of the MD5 of the UTF-8 text, e.g. "abc" gives
    ''' 900150983cd24fb0d6963f7d28e17f72.
    ''' </summary>
    Public Shared Function MD5Hash(ByVal text As String) As String
        Dim hash As New StringBuilder(32)
        Using md5 As MD5 = MD5.Create()
            For Each b As Byte In md5.ComputeHash(Encoding.UTF8.GetBytes(If(text, "")))
                hash.Append(b.ToString("x2"))
            Next
        End Using
        Return hash.ToString
    End Function
End Class
