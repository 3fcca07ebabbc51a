''' <summary>
''' Logs in as admin and checks what the login fills into the shared context: the group, ids, names,
''' the platform version, a permission, and each server's data and connection. A wrong password and
''' an unreachable address each return their own text.
''' </summary>
Public Class LoginTests
    <Fact>
    Public Sub LoginFillsTheContextFromTheServer()
        Dim context = LoginAs("admin", "admin")
        Assert.Equal("ADMINISTRATOR", context.group)
        Assert.Equal(1001L, context.userinternalid2)
        Assert.Equal("Demo system", context.administratorservername)
        Assert.Equal(0, context.systemversion.CompareTo(New atscommon.PlatformVersion(5, 2, 0)))
        Assert.True(context.security.GetCommonPermission(atscommon.SecurityCommon.CommonPermissions.AlarmProtocol))
        Assert.Equal("False alarm", context.admindataset.EVENTTEXT.Select().First(Function(row) row.id = 1).description)
        Assert.Equal(New Short() {1, 2}, context.serverids)
        Assert.True(context.servers(0).online)
        Assert.True(context.servercommanders(1).IsConnected)
        Assert.Equal("Entrance", context.servers(0).serverdataset.DEVICES.Select().First(Function(row) row.id = 1).name)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrNoServerIsRefusedWithItsText()
        Dim serveraddress As String = Address()
        ' The refused login leaves maincontext Nothing, and port 1 on the local machine gives text
        ' 18 instead of 17.
        Assert.Equal(galvefen.GetText("fObserver", 17), galvefen.Login(serveraddress, "admin", "wrong"))
        Assert.Null(galvefen.maincontext)
        Assert.Equal(galvefen.GetText("fObserver", 18), galvefen.Login("127.0.0.1:1", "admin", "admin"))
    End Sub
End Class
