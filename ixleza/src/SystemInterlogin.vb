' Reads saved server logins from a nested delimited string into objects keyed by id.
' DeserializeList splits the whole string with SafeSplit level 1 into item strings, and
' Deserialize splits each item with level 0 into fields: id, name, server, username and an
' encrypted password.
Imports atscomm
Imports atscommon

''' <summary>
''' Representation of saved servers in a user configuration.
''' </summary>
Public Class SystemInterlogin
    Public id As Integer
    Public name As String
    Public server As String
    Public username As String
    Public plainpassword As String
    Public hashpassword As String

    Public Shared Function Deserialize(ByVal data As String) As SystemInterlogin
        Dim parts() As String

        ' At least five fields are expected, and the fifth holds the encrypted password.
        parts = StringHelper.SafeSplit(0, data)
        Dim item As New SystemInterlogin
        item.id = Converter.ToInteger(parts(0), True)
        item.name = parts(1)
        item.server = parts(2)
        item.username = parts(3)
        ' The decrypted password is kept, and its MD5 hash is derived from it right away, so both
        ' always belong to the same value.
        item.plainpassword = MainCrypt.DecryptStringToString(parts(4), Nothing, Nothing)
        item.hashpassword = HashHelper.MD5Hash(item.plainpassword)

        Return item
    End Function

    Public Shared Function DeserializeList(ByVal data As String) As SortedList(Of Integer, SystemInterlogin)
        Dim list As New SortedList(Of Integer, SystemInterlogin)
        Dim itemsraw() As String
        Dim item As SystemInterlogin

        ' An empty string gives an empty list without splitting.
        If data = "" Then Return list

        itemsraw = StringHelper.SafeSplit(1, data)
        For i As Integer = 0 To itemsraw.Length - 1
            item = Deserialize(itemsraw(i))
            ' SortedList.Add throws on a duplicate key, so two items with the same id make the
            ' whole call fail.
            list.Add(item.id, item)
        Next

        Return list
    End Function
End Class
