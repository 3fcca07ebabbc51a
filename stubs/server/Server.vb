' Plain stand-in for the administration server and the recording servers of the video management
' system, on 127.0.0.1. It loads the system from the data files beside it, checks logins, sends the
' system's data, keeps the open alarms, answers the commands the client sends and logs each of them
' on its standard output. Each line typed on its standard input becomes an event sent to every
' logged-in client:
'   eventsourceid|significancy|message[|extendedhandling[|data[|streamid[|name1[|name2[|name3]]]]]]
'   action|devicetext|sourcetext|significancy|message[|data]
' Significancy 0 ends the last event of that source, 1 is general, 2 an alarm. The open alarms are
' sent again every minute, each as "eventex open", then "eventex openend".
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports atscomm
Imports atscommon

Public Module Server
    Private Const KEEPALIVE As Integer = 60000

    Private Class Client
        Public stream As NetworkStream
        Public login As DataRow
        Public name As String
    End Class

    Private admindata As New MainAdministratorDataSet
    Private system As New DataSet
    Private serverdata As New Dictionary(Of String, String)
    Private serverports As New Dictionary(Of String, Integer)
    Private clients As New List(Of Client)
    ''' <summary>
    ''' Open alarms by event id, as the fields of an "eventex open" message.
    ''' </summary>
    Private alarms As New Dictionary(Of String, String())
    Private lastimage As New Dictionary(Of String, String)
    Private eventcounter As Integer
    Private gate As New Object

    ''' <summary>
    ''' The port of the administration server once Start has run.
    ''' </summary>
    Public AdminPort As Integer

    Public Sub Main(ByVal args As String())
        Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), False)
        Dim line As String = Console.ReadLine
        While line IsNot Nothing
            If line.Trim <> "" Then SendEvent(line)
            line = Console.ReadLine
        End While
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Loads the data files of folder and starts listening: on the ports they give, or with
    ''' anyport on free ports.
    ''' </summary>
    Public Sub Start(ByVal folder As String, ByVal anyport As Boolean)
        admindata.ReadXml(Path.Combine(folder, "system.xml"), XmlReadMode.IgnoreSchema)
        system.ReadXml(Path.Combine(folder, "system.xml"))
        AdminPort = listen(If(anyport, 0, CInt(system.Tables("SYSTEM").Rows(0)("port"))), AddressOf adminloop)
        For Each row As DataRow In system.Tables("SERVERS").Rows
            Dim id As String = CStr(row("id"))
            serverdata(id) = File.ReadAllText(Path.Combine(folder, "server" & id & ".xml"))
            serverports(id) = listen(If(anyport, 0, CInt(row("port"))), AddressOf recordingloop)
        Next
        Dim refresher As New Thread(AddressOf keepaliveloop) With {.IsBackground = True}
        refresher.Start()
        Console.WriteLine("administration server on 127.0.0.1:" & AdminPort)
    End Sub

    Private Function listen(ByVal port As Integer, ByVal handler As ParameterizedThreadStart) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptor As New Thread(Sub()
                                       While True
                                           Dim connection As TcpClient = listener.AcceptTcpClient
                                           Dim reader As New Thread(handler) With {.IsBackground = True}
                                           reader.Start(connection)
                                       End While
                                   End Sub) With {.IsBackground = True}
        acceptor.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub log(ByVal who As String, ByVal command As String())
        Dim shown As String() = CType(command.Clone, String())
        If command.Length > 3 AndAlso command(0) = "user" AndAlso command(1) = "login" Then shown(3) = "***"
        If command.Length > 4 AndAlso command(0) = "user" AndAlso command(1) = "duallogin" Then shown(4) = "***"
        Console.WriteLine(who & ": " & String.Join(" ", shown))
    End Sub

    Private Sub send(ByVal client As Client, ByVal ParamArray fields As String())
        Try
            SyncLock client
                BaseCommander.WriteMessage(client.stream, fields)
            End SyncLock
        Catch ex As IOException
        End Try
    End Sub

    Private Sub broadcast(ByVal ParamArray fields As String())
        SyncLock gate
            For Each client As Client In clients.ToArray
                send(client, fields)
            Next
        End SyncLock
    End Sub

    Private Sub recordingloop(ByVal state As Object)
        Dim connection As TcpClient = CType(state, TcpClient)
        Dim name As String = "recording server " & CType(connection.Client.LocalEndPoint, IPEndPoint).Port
        Try
            Dim command As String() = BaseCommander.ReadMessage(connection.GetStream)
            While command IsNot Nothing
                log(name, command)
                command = BaseCommander.ReadMessage(connection.GetStream)
            End While
        Catch ex As IOException
        End Try
        connection.Close()
    End Sub

    Private Sub adminloop(ByVal state As Object)
        Dim connection As TcpClient = CType(state, TcpClient)
        Dim client As New Client With {.stream = connection.GetStream, .name = "administration"}
        Try
            Dim command As String() = BaseCommander.ReadMessage(client.stream)
            While command IsNot Nothing
                log(client.name, command)
                SyncLock gate
                    handle(client, command)
                End SyncLock
                command = BaseCommander.ReadMessage(client.stream)
            End While
        Catch ex As IOException
        End Try
        SyncLock gate
            clients.Remove(client)
        End SyncLock
        connection.Close()
    End Sub

    Private Function findlogin(ByVal username As String, ByVal hash As String) As DataRow
        For Each row As DataRow In system.Tables("LOGINS").Rows
            If String.Compare(CStr(row("username")), username, True) = 0 AndAlso CStr(row("passwordhash")) = hash Then Return row
        Next
        Return Nothing
    End Function

    Private Sub handle(ByVal client As Client, ByVal command As String())
        If command.Length < 2 Then Return
        Dim action As String = command(0) & " " & command(1)
        If client.login Is Nothing AndAlso action <> "user login" Then Return
        Select Case action
            Case "user login"
                client.login = findlogin(command(2), command(3))
                If client.login Is Nothing Then
                    send(client, "user", "login", "badlogin")
                    Return
                End If
                client.name = CStr(client.login("username"))
                Dim user As DataRow = client.login
                Dim info As DataRow = system.Tables("SYSTEM").Rows(0)
                send(client, "user", "login", "ok", CStr(user("userid")), CStr(user("internalid")), CStr(user("group")), CStr(user("adminsection")), CStr(user("permissions")), CStr(user("priorityptz")), CStr(user("recordlimit")), CStr(user("prioritytalk")), CStr(user("protectlevel")), CStr(info("version")), CStr(info("name")), CStr(user("videowall")), Converter.ToString(Now.Ticks))
                send(client, "admin", "data", admindata.GetXml)
                For Each row As DataRow In system.Tables("SERVERS").Rows
                    Dim id As String = CStr(row("id"))
                    send(client, "server", "info", id, CStr(row("name")), CStr(row("address")), Converter.ToString(serverports(id)), CStr(row("profile")), CStr(row("backup")), serverdata(id), CStr(row("drives")))
                Next
                For Each alarm As String() In alarms.Values
                    send(client, alarm)
                Next
                send(client, "eventex", "openend")
                send(client, "user", "ready")
                clients.Add(client)
            Case "eventex close"
                Dim eventid As String = command(2)
                Dim stage As Integer = Converter.ToInteger(command(7), True)
                Dim alarm As String() = Nothing
                If Not alarms.TryGetValue(eventid, alarm) Then
                    send(client, "eventex", "closeresult", eventid, "notfound")
                    Return
                End If
                Dim timestamp As String = Converter.ToString(Date.UtcNow.ToFileTimeUtc)
                If stage = 1 Then
                    alarm(14) = timestamp & "|" & command(3) & "|" & command(4)
                Else
                    alarms.Remove(eventid)
                End If
                Console.WriteLine(If(stage = 1, "accepted ", "closed ") & eventid & " by " & client.name & If(command(5) <> "", ": " & command(5), ""))
                broadcast("eventex", "close", eventid, command(3), command(4), command(5), Converter.ToString(stage), timestamp)
            Case "eventex upload"
                send(client, "eventex", "uploaded", command(2), command(3), command(11))
            Case "eventex addtext"
                Dim id As Integer = Converter.ToInteger(command(2), True)
                Dim row As MainAdministratorDataSet.EVENTTEXTRow = admindata.EVENTTEXT.Select().FirstOrDefault(Function(text) text.id = id)
                If row Is Nothing Then
                    row = admindata.EVENTTEXT.NewEVENTTEXTRow
                    row.id = admindata.EVENTTEXT.Select().Select(Function(text) text.id).DefaultIfEmpty(0).Max + 1
                    admindata.EVENTTEXT.AddEVENTTEXTRow(row)
                End If
                row.description = command(3)
                broadcast("eventex", "text", "ADD", Converter.ToString(row.id), "ok", row.description)
                send(client, "eventex", "text", "SELECT", Converter.ToString(row.id), "ok", row.description)
            Case "eventex removetext"
                Dim id As Integer = Converter.ToInteger(command(2), True)
                For Each row In admindata.EVENTTEXT.Select().Where(Function(text) text.id = id).ToArray
                    admindata.EVENTTEXT.RemoveEVENTTEXTRow(row)
                Next
                broadcast("eventex", "text", "REMOVE", command(2), "ok", "")
            Case "user duallogin"
                Dim user As DataRow = findlogin(command(3), HashHelper.MD5Hash(command(4)))
                If user Is Nothing Then
                    send(client, "user", "duallogin", command(2), "badlogin", "0", "0")
                Else
                    send(client, "user", "duallogin", command(2), "ok", CStr(user("userid")), CStr(user("internalid")))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Turns a line of the standard input into an event or action for every logged-in client.
    ''' </summary>
    Public Sub SendEvent(ByVal line As String)
        Dim parts As String() = line.Split("|"c)
        Dim field = Function(index As Integer, fallback As String) If(index < parts.Length, parts(index), fallback)
        Dim now As String = Converter.ToString(Date.Now)
        SyncLock gate
            If parts(0) = "action" Then
                broadcast("eventex", "action", field(1, ""), field(2, ""), now, field(3, "1"), field(4, ""), field(5, ""))
                Return
            End If
            Dim source As String = parts(0)
            Dim significancy As String = field(1, "1")
            Dim extendedhandling As String = field(3, If(significancy = "2", "1", "0"))
            Dim eventid As String = ""
            Dim imageid As String = ""
            If significancy = "0" Then
                lastimage.TryGetValue(source, imageid)
            Else
                eventcounter += 1
                imageid = "I" & eventcounter
                lastimage(source) = imageid
                If significancy <> "1" AndAlso extendedhandling <> "0" Then eventid = "E" & eventcounter
            End If
            Dim fields As String() = {"eventex", "open", eventid, source, now, significancy, field(2, ""), field(4, ""), imageid, field(5, "0"), Converter.ToString(Date.MinValue), field(6, ""), field(7, ""), field(8, ""), "", extendedhandling}
            If eventid <> "" Then alarms(eventid) = fields.Take(15).ToArray
            Dim message As String() = CType(fields.Clone, String())
            message(1) = "new"
            broadcast(message)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends the open alarms again now and then, so that clients keep them.
    ''' </summary>
    Private Sub keepaliveloop()
        While True
            Thread.Sleep(KEEPALIVE)
            SyncLock gate
                For Each alarm As String() In alarms.Values
                    broadcast(alarm)
                Next
                broadcast("eventex", "openend")
            End SyncLock
        End While
    End Sub
End Module
