''' <summary>
''' Checks that Automation.FromString reads u:, p: and a: after -l as the login, and each -v as a
''' view: c:2-12-m gives server 2, device 12 and meta 1, s: gives the screen, the third p: number
''' gives the width, and f: gives full screen. Each line in the second test, empty text included,
''' yields Nothing.
''' </summary>
Public Class AutomationTests
    <Fact>
    Public Sub LoginWithViewsIsParsed()
        Dim result = Automation.FromString("ixleza.exe -l u:admin p:secret a:127.0.0.1:8000 -v c:2-12-m s:3 p:10,20,30,40 f: -v c:5")
        Assert.NotNull(result)
        Assert.Equal("admin", result.login.user)
        Assert.Equal("secret", result.login.password)
        Assert.Equal("127.0.0.1:8000", result.login.administrator)
        Assert.Equal(2, result.viewlist.Count)
        Dim camera = result.viewlist(0).cameralist(0)
        Assert.Equal({2S, 12S, 1S}, {camera.serverid, camera.deviceid, camera.metaid})
        Assert.Equal(3, result.viewlist(0).screen)
        Assert.Equal(30, result.viewlist(0).position.W)
        Assert.True(result.viewlist(0).full)
        Assert.Equal(1S, result.viewlist(1).cameralist(0).serverid)
    End Sub

    <Fact>
    Public Sub LineWithoutFullLoginIsRefused()
        Assert.Null(Automation.FromString("ixleza.exe -l u:admin p:secret -v c:1"))
        Assert.Null(Automation.FromString("-l u:admin p:secret a:127.0.0.1"))
        Assert.Null(Automation.FromString("-v c:1"))
        Assert.Null(Automation.FromString(""))
    End Sub
End Class
