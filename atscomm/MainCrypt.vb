Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES (CBC, PKCS7) of UTF-8 text, the cipher text written as Base64. A key or iv of Nothing
''' means the library's default, derived once from a fixed phrase.
''' </summary>
Public NotInheritable Class MainCrypt
    Private Shared ReadOnly defaultkey() As Byte = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("atscomm default key"))
    Private Shared ReadOnly defaultiv() As Byte = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes("atscomm default iv"))

    Public Shared Function EncryptStringToString(ByVal text As String, ByVal key() As Byte, ByVal iv() As Byte) As String
        Using aes As Aes = createcipher(key, iv), encryptor As ICryptoTransform = aes.CreateEncryptor()
            Dim plain() As Byte = Encoding.UTF8.GetBytes(If(text, ""))
            Return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length))
        End Using
    End Function

    ''' <summary>
    ''' Throws FormatException or CryptographicException when text was not made with this key.
    ''' </summary>
    Public Shared Function DecryptStringToString(ByVal text As String, ByVal key() As Byte, ByVal iv() As Byte) As String
        Using aes As Aes = createcipher(key, iv), decryptor As ICryptoTransform = aes.CreateDecryptor()
            Dim cipher() As Byte = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length))
        End Using
    End Function

    Private Shared Function createcipher(ByVal key() As Byte, ByVal iv() As Byte) As Aes
        Dim aes As Aes = Aes.Create()
        aes.Mode = CipherMode.CBC
        aes.Padding = PaddingMode.PKCS7
        aes.Key = If(key, defaultkey)
        aes.IV = If(iv, defaultiv)
        Return aes
    End Function
End Class
