Imports System.Collections.Generic

Public Class cInterlogin
    Public id As Integer
    Public name As String
    Public server As String
    Public username As String
    Public plainpassword As String
    Public hashpassword As String

    ''' <summary>
    ''' Expects at least five level-0 fields: id, name, server, username and the encrypted password.
    ''' hashpassword is the MD5 hash of the decrypted password.
    ''' </summary>
    Public Shared Function Deserialize(ByVal data As String) As cInterlogin
        Dim data2() As String = atscomm.StringHelper.SafeSplit(0, data)
        Dim interlogin As New cInterlogin
        With interlogin
            .id = atscomm.Converter.ToInteger(data2(0), True)
            .name = data2(1)
            .server = data2(2)
            .username = data2(3)
            .plainpassword = atscomm.MainCrypt.DecryptStringToString(data2(4), Nothing, Nothing)
            .hashpassword = atscommon.HashHelper.MD5Hash(.plainpassword)
        End With
        Return interlogin
    End Function

    Public Shared Function DeserializeList(ByVal data As String) As SortedList(Of Integer, cInterlogin)
        Dim ret As New SortedList(Of Integer, cInterlogin)
        ' An empty string yields an empty list instead of one blank entry.
        If data = "" Then Return ret
        Dim data2() As String = atscomm.StringHelper.SafeSplit(1, data)
        For ctr1 As Integer = 0 To UBound(data2)
            Dim item As cInterlogin = cInterlogin.Deserialize(data2(ctr1))
            ' SortedList.Add throws on a duplicate id, so each id may appear only once.
            ret.Add(item.id, item)
        Next
        Return ret
    End Function
End Class
