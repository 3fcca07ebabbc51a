' Turns saved cross-server login entries from delimited text into objects keyed by id. Deserialize
' splits one entry, decrypts its password and stores an MD5 hash of the plaintext. DeserializeList
' splits the whole list at separator level 1, then parses each item at level 0.
Imports System.Collections.Generic

Public Class cInterlogin
    Public id As Integer
    Public name As String
    Public server As String
    Public username As String
    Public plainpassword As String
    Public hashpassword As String

    Public Shared Function Deserialize(ByVal data As String) As cInterlogin
        ' Fields are read by position: id, name, server, username, then encrypted password. Input
        ' with fewer than five parts fails on indexing.
        Dim parts() As String = atscomm.StringHelper.SafeSplit(0, data)
        Dim interlogin As New cInterlogin
        With interlogin
            .id = atscomm.Converter.ToInteger(parts(0), True)
            .name = parts(1)
            .server = parts(2)
            .username = parts(3)
            .plainpassword = atscomm.MainCrypt.DecryptStringToString(parts(4), Nothing, Nothing)
            .hashpassword = atscommon.HashHelper.MD5Hash(.plainpassword)
        End With
        Return interlogin
    End Function

    Public Shared Function DeserializeList(ByVal data As String) As SortedList(Of Integer, cInterlogin)
        Dim ret As New SortedList(Of Integer, cInterlogin)
        ' Empty input returns an empty list without splitting.
        If data = "" Then Return ret
        Dim items() As String = atscomm.StringHelper.SafeSplit(1, data)
        For ctr1 As Integer = 0 To UBound(items)
            Dim item As cInterlogin = cInterlogin.Deserialize(items(ctr1))
            ' SortedList.Add throws if two entries share an id.
            ret.Add(item.id, item)
        Next
        Return ret
    End Function
End Class
