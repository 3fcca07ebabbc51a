Imports atscomm

Public Class SystemInterloginTests
    Private Shared Function join(ByVal separator As String, ByVal ParamArray parts() As String) As String
        ' Backslashes are doubled before | and ; are escaped, so the backslashes added by escaping
        ' are not doubled again. For example, "Main|site" becomes "Main\|site".
        Return String.Join(separator, parts.Select(Function(p) p.Replace("\", "\\").Replace("|", "\|").Replace(";", "\;")))
    End Function

    <Fact>
    Public Sub DeserializeListReadsSavedServers()
        Dim first As String = join("|", "7", "Main|site", "srv;1", "op\er", MainCrypt.EncryptStringToString("pä|ss;", Nothing, Nothing))
        Dim second As String = join("|", "2", "Backup", "srv2", "admin", MainCrypt.EncryptStringToString("", Nothing, Nothing))
        ' Values holding separators and backslashes must survive the round trip, and the password
        ' is stored encrypted.
        Dim list = SystemInterlogin.DeserializeList(join(";", first, second))

        ' Entries are keyed by the first field, and the expected keys come out as 2, 7.
        ' hashpassword is the MD5 of the decrypted password.
        Assert.Equal({2, 7}, list.Keys)
        Dim main As SystemInterlogin = list(7)
        Assert.Equal({"Main|site", "srv;1", "op\er", "pä|ss;"}, {main.name, main.server, main.username, main.plainpassword})
        Assert.Equal(atscommon.HashHelper.MD5Hash("pä|ss;"), main.hashpassword)
        Assert.Equal("", list(2).plainpassword)
        Assert.Empty(SystemInterlogin.DeserializeList(""))
        ' Two entries with the same ID make DeserializeList throw ArgumentException, and empty
        ' input gives an empty list.
        Assert.Throws(Of ArgumentException)(Function() SystemInterlogin.DeserializeList(join(";", second, second)))
    End Sub
End Class
