Imports System.Net

Public Class PromptServiceTests
    ''' <summary>
    ''' A page on a loopback port that wants basic authentication as web/web; counts the requests.
    ''' </summary>
    Private Class ProtectedPage
        Implements IDisposable
        Public ReadOnly Url As String
        Public Requests As Integer
        Private ReadOnly listener As New HttpListener

        Public Sub New()
            ' Binding to port 0 makes the system pick a free port. The probe is released so that
            ' HttpListener can take that port under the /cameras/ prefix.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/cameras/"
            probe.Stop()
            listener.Prefixes.Add(Url)
            listener.Start()
            Threading.Tasks.Task.Run(Sub()
                                         While listener.IsListening
                                             Dim request = listener.GetContext
                                             ' Incremented on the listener task and read by the
                                             ' test after navigation.
                                             Requests += 1
                                             ' Only the header "Basic " plus the Base64 of
                                             ' "web:web" is granted. Anything else gets 401 with a
                                             ' Basic challenge, which makes the browser ask the
                                             ' registered prompt service.
                                             Dim granted As Boolean = request.Request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("web:web"))
                                             request.Response.StatusCode = If(granted, 200, 401)
                                             If Not granted Then request.Response.AddHeader("WWW-Authenticate", "Basic realm=""cameras""")
                                             Dim body As Byte() = Text.Encoding.UTF8.GetBytes(If(granted, "Welcome", "Denied"))
                                             request.Response.OutputStream.Write(body, 0, body.Length)
                                             request.Response.Close()
                                         End While
                                     End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Stores one URL row with web/web credentials under the given videowall flag, and registers a
    ''' prompt service set up from that context so that Gecko asks it for logins.
    ''' </summary>
    Private Shared Function register(ByVal videowall As Integer, ByVal storedurl As String) As MasterAdminContext
        Dim context As New MasterAdminContext With {.videowall = videowall}
        Dim row As atscommon.MainAdministratorDataSet.URLRow = context.admindataset.URL.NewURLRow
        row.address = storedurl
        row.username = "web"
        row.password = "web"
        context.admindataset.URL.AddURLRow(row)
        Dim service As New CustomGeckoPromptService
        service.Setup(context)
        Gecko.PromptService.Register(service)
        Return context
    End Function

    <Fact>
    Public Sub VideowallUsesTheStoredUrlOnceInTenSeconds()
        Using page As New ProtectedPage
            ' The stored address differs from the navigated one only by the trailing file name.
            register(1, page.Url & "index.html")
            Dim browser As New Gecko.GeckoWebBrowser
            browser.Navigate(page.Url)
            ' The first navigation takes two requests, a 401 and then the retry with stored
            ' credentials. The second, within ten seconds, is not answered, so the 401 page stays
            ' and the total is three.
            Assert.Equal("Welcome", browser.Text)
            browser.Navigate(page.Url)
            Assert.Equal("Denied", browser.Text)
            Assert.Equal(3, page.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub OperatorIsAskedWithTheHostInTheTitle()
        Address()
        Using page As New ProtectedPage
            ' No videowall and a stored address for another host, so the operator dialog must
            ' supply the login.
            register(0, "http://elsewhere/")
            Dim title As String = Nothing
            WhenShown(Of fLogin)(Sub(dialog)
                                     title = dialog.SkinText
                                     dialog.Controls.Find("TextBox1", True)(0).Text = "web"
                                     dialog.Controls.Find("TextBox2", True)(0).Text = "web"
                                     CType(dialog.Controls.Find("SButton1", True)(0), Button).PerformClick()
                                 End Sub)
            Dim browser As New Gecko.GeckoWebBrowser
            browser.Navigate(page.Url)
            Assert.Equal("Welcome", browser.Text)
            Assert.EndsWith(" - " & New Uri(page.Url).Authority, title)
        End Using
    End Sub
End Class
