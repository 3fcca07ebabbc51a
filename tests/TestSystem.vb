Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The server stand-in, started once in this process on free ports, and the program's own login
''' against it.
''' </summary>
Public Module TestSystem
    Private started As Boolean

    Public Function Address() As String
        If Not started Then
            server.Server.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), True)
            galvefen.LoadSettings()
            started = True
        End If
        Return "127.0.0.1:" & server.Server.AdminPort
    End Function

    ''' <summary>
    ''' Logs in through galvefen.Login and fails the test when the login is refused.
    ''' </summary>
    Public Function LoginAs(ByVal username As String, ByVal password As String) As MasterAdminContext
        Assert.Equal("", galvefen.Login(Address(), username, password))
        Return galvefen.maincontext
    End Function

    ''' <summary>
    ''' Runs answer on the first shown form of type T, from a timer of the waiting thread (a modal
    ''' dialog blocks the test until answer closes it).
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim watcher As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler watcher.Tick, Sub()
                                     Dim shown As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                                     If shown Is Nothing OrElse Not shown.Visible Then Return
                                     watcher.Dispose()
                                     answer(shown)
                                 End Sub
        watcher.Start()
    End Sub

    ''' <summary>
    ''' Pumps the window messages (the commanders' events come through them) until done is True or
    ''' five seconds have passed; returns done.
    ''' </summary>
    Public Function Pump(ByVal done As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Now.AddSeconds(5)
        While Not done() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return done()
    End Function
End Module
