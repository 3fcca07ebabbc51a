Imports System.IO
Imports System.Threading
Imports atscomm
Imports atscommon

''' <summary>
''' The program module: texts, local settings, message boxes, the logged-in system and the events
''' its servers send.
''' </summary>
Public Module galvefen

#Region " Types "

    ''' <summary>
    ''' The module's eventsorting starts with column -1, before any column has been chosen; order is
    ''' the DevExpress sort direction for that column.
    ''' </summary>
    Public Structure MainEventSorting
        Public column As Integer
        Public order As DevExpress.Data.ColumnSortOrder
    End Structure

    ''' <summary>
    ''' Local settings, read from atslocal.txt beside the program as name=value lines.
    ''' </summary>
    Public Class LocalSettings
        ''' <summary>
        ''' LoadSettings overwrites these defaults from atslocal.txt, matching each line's name to a
        ''' field name exactly. administrator is the host:port that Login splits at ':'.
        ''' </summary>
        Public administrator As String = "127.0.0.1:7300"
        Public eventcount As Integer = 500
        ''' <summary>
        ''' Fields without an initializer stay 0 unless atslocal.txt names them; each value is
        ''' converted to the field's type, so an integer field given non-numeric text makes
        ''' LoadSettings throw.
        ''' </summary>
        Public eventchange As Integer
        Public eventontop As Integer
        Public eventsound As String = "EMPTY"
        Public alarmsound As String = "EMPTY"
        Public mapsynchronization As Integer
        Public monitors As Integer = 1
    End Class

    Public Structure CommonTextSet
        Public commonnoaccesstext As String
    End Structure

    ''' <summary>
    ''' Time since the start in 100 ns ticks.
    ''' </summary>
    Public Class RelativeTimer
        ''' <summary>
        ''' The Stopwatch starts when the RelativeTimer is created. For the module's globaltimer,
        ''' every timestamp therefore counts from module initialization.
        ''' </summary>
        Private watch As Stopwatch = Stopwatch.StartNew
        Public Function GetRelativeTimeStamp() As Long
            ' TimeSpan ticks are 100 ns each, so 1.5 s elapsed returns 15,000,000.
            Return watch.Elapsed.Ticks
        End Function
    End Class

    ''' <summary>
    ''' An open alarm as the administration server last reported it; timestamp is the
    ''' globaltimer time of that report.
    ''' </summary>
    Public Class MainEvent
        ''' <summary>
        ''' readevent always sets this to -1.
        ''' </summary>
        Public internalid As Long
        Public timestamp As Long
        ''' <summary>
        ''' On a stage 1 close, admincommandhandler rewrites accept to "command7|command3|command4"
        ''' and keeps the alarm in eventmaindictionary.
        ''' </summary>
        Public eventid, accept, usermessage, data, imageid, name1, name2, name3 As String
        Public eventsourceid, significancy, streamid As Integer
        Public starttime, stoptime As Date
    End Class

    ''' <summary>
    ''' An alarm shown in the event grid.
    ''' </summary>
    Public Class DisplayEvent
        ''' <summary>
        ''' Set only by the constructor.
        ''' </summary>
        Public context As MasterAdminContext
        Public eventsourceid As Integer
        Public eventid As String
        Public eventtime As Date
        Public eventstreamid As Integer
        Public eventaccept As String
        Public Sub New(ByVal context As MasterAdminContext)
            Me.context = context
        End Sub
    End Class

#End Region

#Region " State "

    ''' <summary>
    ''' Filled by LoadSettings and read by Main and the example window before logging in.
    ''' </summary>
    Public atslocal As New LocalSettings
    Public msgboxtitle As String
    Public COMMONTEXTS As CommonTextSet
    Public globaltimer As New RelativeTimer
    ''' <summary>
    ''' Set by Login before the login reply arrives and reset to Nothing on failure; contextof can
    ''' only find messages of this context.
    ''' </summary>
    Public maincontext As MasterAdminContext
    Public dualloginsessionid As Long
    Public windowcloseflag As Boolean
    Public cursorpath As String = AppDomain.CurrentDomain.BaseDirectory
    Public eventsorting As New MainEventSorting With {.column = -1}
    ''' <summary>
    ''' ALARMS table of a freshly created GridData dataset.
    ''' </summary>
    Public eventgridtable As GridData.ALARMSDataTable = New GridData().ALARMS
    ''' <summary>
    ''' Keyed by eventid. Entries are added by "eventex open" and by qualifying "eventex new"
    ''' messages, and are removed by "eventex close" unless stage is 1.
    ''' </summary>
    Public eventmaindictionary As New Dictionary(Of String, MainEvent)
    Public eventdisplaydictionary As New Dictionary(Of String, DisplayEvent)
    Public eventmanager As New MainEventManager
    ''' <summary>
    ''' The grid of the observer main window, which shows the events.
    ''' </summary>
    Public observergrid As MainEventGrid

    ''' <summary>
    ''' Keyed "section|id", for example "common|3", filled from texts.txt.
    ''' </summary>
    Private texts As New Dictionary(Of String, String)
    ''' <summary>
    ''' "login" while Login waits, "ready" after "user ready", otherwise the non-ok status of "user
    ''' login", such as "badlogin".
    ''' </summary>
    Private loginstate As String

#End Region

#Region " Start "

    ''' <summary>
    ''' Repeats the login until it succeeds. Cancelling the login form ends the program, and a
    ''' failed automated login shows the error once and ends it as well.
    ''' </summary>
    Public Sub Main()
        Application.EnableVisualStyles()
        LoadSettings()
        ' When this yields Nothing, the login form asks for the address and credentials instead.
        Dim auto As Automation = Automation.FromString(Environment.CommandLine)
        Do
            Dim address As String = atslocal.administrator
            Dim username, password As String
            If auto IsNot Nothing Then
                address = auto.login.administrator
                username = auto.login.user
                password = auto.login.password
            Else
                Dim loginform As New fLogin
                loginform.SetURL(address)
                ' Returning from Main here ends the program without opening a window.
                If loginform.ShowDialog() <> DialogResult.OK Then Return
                username = loginform.loginusername
                password = loginform.loginpassword
                loginform.Dispose()
            End If
            Dim errortext As String = Login(address, username, password)
            If errortext = "" Then Exit Do
            MessageBox(Nothing, errortext, MsgBoxStyle.Critical, msgboxtitle)
            ' An automated login would retry with the same credentials, so it stops after the
            ' first failure instead of looping.
            If auto IsNot Nothing Then Return
        Loop
        ' Registered only after a successful login, because Setup receives maincontext, and before
        ' the observer window is created.
        Dim promptservice As New CustomGeckoPromptService
        promptservice.Setup(maincontext)
        Gecko.PromptService.Register(promptservice)
        Application.Run(New fObserver)
    End Sub

    ''' <summary>
    ''' Reads the settings and the texts beside the program.
    ''' </summary>
    Public Sub LoadSettings()
        ' Both atslocal.txt and texts.txt must exist beside the program; File.ReadAllLines throws
        ' if either is missing.
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        For Each line As String In File.ReadAllLines(Path.Combine(folder, "atslocal.txt"))
            ' A limit of 2 keeps any later '=' in the value. A line without '=' gives one part,
            ' and an unknown name gives a Nothing field; both are skipped.
            Dim parts As String() = line.Split({"="c}, 2)
            Dim field = GetType(LocalSettings).GetField(parts(0).Trim)
            ' Conversion uses the invariant culture, so "monitors=2" sets the Integer field to 2
            ' regardless of the machine's locale.
            If parts.Length = 2 AndAlso field IsNot Nothing Then field.SetValue(atslocal, Convert.ChangeType(parts(1).Trim, field.FieldType, Globalization.CultureInfo.InvariantCulture))
        Next
        For Each line As String In File.ReadAllLines(Path.Combine(folder, "texts.txt"))
            ' A limit of 3 keeps '|' inside the text itself, which combo texts in LoadTexts rely
            ' on. For example, "x|4|A|B" becomes key "x|4" with text "A|B".
            Dim parts As String() = line.Split({"|"c}, 3)
            ' A later line with the same section and id overwrites an earlier one.
            If parts.Length = 3 Then texts(parts(0) & "|" & parts(1)) = parts(2)
        Next
        ' These must run after the texts are loaded, otherwise GetText returns "".
        msgboxtitle = GetText("common", 3)
        COMMONTEXTS.commonnoaccesstext = GetText("common", 2)
    End Sub

    ''' <summary>
    ''' Connects to the administration server at address (host:port), logs in and fills maincontext
    ''' with the user, the rights, the system data and the recording servers, each connected with its
    ''' own commander. Returns "" on success, else the text to show.
    ''' </summary>
    Public Function Login(ByVal address As String, ByVal username As String, ByVal password As String) As String
        ' Installs a WindowsFormsSynchronizationContext on the calling thread unless one of that
        ' type is already current, before any commander is created.
        If TypeOf SynchronizationContext.Current IsNot WindowsFormsSynchronizationContext Then SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim hostport As String() = address.Split(":"c)
        ' Both passwords are kept in the context, but only the MD5 hash goes into the login
        ' command.
        Dim context As New MasterAdminContext With {.name = address, .administratorip = hostport(0), .username = username, .plainpassword = password, .hashpassword = HashHelper.MD5Hash(password), .admincommander = New BaseCommander}
        ' The handlers are attached before Connect is called.
        AddHandler context.admincommander.CommandReceived, AddressOf admincommandhandler
        AddHandler context.admincommander.Disconnected, AddressOf admindisconnectedhandler
        ' OrElse skips reading hostport(1) when the port is missing. A missing port and a failed
        ' connect both return text 18, the same text as a timeout.
        If hostport.Length < 2 OrElse Not context.admincommander.Connect(hostport(0), Converter.ToInteger(hostport(1), True)) Then Return GetText("fObserver", 18)
        ' Must be set before sending, because admincommandhandler finds the context through
        ' contextof, whose list holds only maincontext; a reply arriving with maincontext unset
        ' would be dropped.
        maincontext = context
        ' Set before sending so the "user login" reply or "user ready" can change it.
        loginstate = "login"
        context.admincommander.SendCommand({"user", "login", username, context.hashpassword}, 0, 0, False, 0, Nothing)
        ' Waits up to 10 s, pumping window messages with DoEvents every 10 ms, until loginstate
        ' leaves "login".
        Dim deadline As Date = Now.AddSeconds(10)
        While loginstate = "login" AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        ' A timeout leaves loginstate at "login"; it and every status other than "badlogin" map to
        ' text 18, while "badlogin" maps to 17.
        If loginstate <> "ready" Then
            context.admincommander.Disconnect()
            maincontext = Nothing
            Return GetText("fObserver", If(loginstate = "badlogin", 17, 18))
        End If
        ' serverids holds the ids from the "server info" messages. Server id n sits in slot n-1 of
        ' both servers and servercommanders.
        For Each serverid As Short In context.serverids
            Dim server As CameraServer = context.servers(serverid - 1)
            Dim commander As New BaseCommander
            AddHandler commander.Disconnected, AddressOf serverdisconnectedhandler
            ' A recording server that fails to connect does not fail the login; it is only marked
            ' offline.
            server.online = commander.Connect(server.lanaddress, server.wanport)
            server.firstconnected = server.online
            context.servercommanders(serverid - 1) = commander
        Next
        context.logintime = Now
        context.firstconnected = True
        context.adminisonline = True
        Return ""
    End Function

#End Region

#Region " Texts and message boxes "

    ''' <summary>
    ''' Looks up "section|id", so GetText("fObserver", 18) reads key "fObserver|18". A missing key
    ''' gives "" rather than an error.
    ''' </summary>
    Public Function GetText(ByVal section As String, ByVal id As Integer) As String
        Dim text As String = Nothing
        Return If(texts.TryGetValue(section & "|" & Converter.ToString(id), text), text, "")
    End Function

    ''' <summary>
    ''' Fills the texts a form's designer marks in AccessibleDescription ("text|n", "tip|n",
    ''' "combo|n" with items split by "|") and a SkinText or SkinTextCenter of "prefix|n", from the
    ''' form's section.
    ''' </summary>
    Public Sub LoadTexts(ByVal form As Control)
        ' The control's Name selects the texts.txt section, so a form renamed in the designer
        ' loses its texts.
        Dim section As String = form.Name
        Dim skinform = TryCast(form, atsskin.fSkin)
        If skinform IsNot Nothing Then
            skinform.SkinText = skintext(section, skinform.SkinText)
            skinform.SkinTextCenter = skintext(section, skinform.SkinTextCenter)
        End If
        Dim tips As ToolTip = Nothing
        ' The explicit stack walks the whole control tree without recursion, starting with the
        ' form itself.
        Dim pending As New Stack(Of Control)({form})
        While pending.Count > 0
            Dim current As Control = pending.Pop
            For Each child As Control In current.Controls
                pending.Push(child)
            Next
            Dim description As String = current.AccessibleDescription
            Dim combo = TryCast(current, DevExpress.XtraEditors.ComboBoxEdit)
            ' A ComboBoxEdit's marker is read from its Properties instead of the control.
            If combo IsNot Nothing Then description = combo.Properties.AccessibleDescription
            ' Controls without a "kind|n" marker are left untouched.
            If description = "" OrElse Not description.Contains("|") Then Continue While
            ' "tip|4" gives key(0) "tip" and key(1) "4", so the text is GetText(section, 4);
            ' further parts are ignored.
            Dim key As String() = description.Split("|"c)
            Dim text As String = GetText(section, Converter.ToInteger(key(1), True))
            Select Case key(0)
                Case "text"
                    current.Text = text
                Case "tip"
                    ' One ToolTip serves all tips and is created only when the first tip is found.
                    If tips Is Nothing Then tips = New ToolTip
                    tips.SetToolTip(current, text)
                Case "combo"
                    combo.Properties.Items.Clear()
                    ' A stored text "A|B|C" becomes three items.
                    For Each item As String In text.Split("|"c)
                        combo.Properties.Items.Add(item)
                    Next
            End Select
        End While
    End Sub

    ''' <summary>
    ''' "Camera |5" returns "Camera " followed by text 5 of the section; a text without '|' is
    ''' returned unchanged.
    ''' </summary>
    Private Function skintext(ByVal section As String, ByVal text As String) As String
        If Not text.Contains("|") Then Return text
        Dim parts As String() = text.Split("|"c)
        Return parts(0) & GetText(section, Converter.ToInteger(parts(1), True))
    End Function

    Public Function MessageBox(ByVal owner As Form, ByVal prompt As Object, ByVal style As MsgBoxStyle, ByVal title As Object, Optional ByVal autoresult As MsgBoxResult = 0) As MsgBoxResult
        ' Passes False for suppress, so no check box is offered and the returned suppress value is
        ' discarded.
        Return MsgBox2(owner, prompt, style, title, autoresult, False)
    End Function

    ''' <summary>
    ''' Shows fMessageBox and returns the operator's answer, or autoresult when its timer runs out.
    ''' With suppress True a check box offers to suppress the message, and suppress returns it.
    ''' </summary>
    Public Function MsgBox2(ByVal owner As Form, ByVal prompt As Object, ByVal style As MsgBoxStyle, ByVal title As Object, ByVal autoresult As MsgBoxResult, ByRef suppress As Boolean) As MsgBoxResult
        ' Using disposes the box after its answers have been read.
        Using box As New fMessageBox
            box.Setup(owner, prompt, style, title, autoresult, suppress)
            box.ShowDialog(owner)
            suppress = box.messagesuppress
            Return box.messageresult
        End Using
    End Function

#End Region

#Region " Contexts "

    ''' <summary>
    ''' 0 is the main system; other ids are the internal ids of further systems.
    ''' </summary>
    Public Function GetAdminContext(ByVal internalid As Integer) As MasterAdminContext
        ' Any id other than 0 is searched in GetAdminContextList, which is empty, so the result is
        ' Nothing.
        If internalid = 0 Then Return maincontext
        Return GetAdminContextList().Find(Function(context) context.internalid = internalid)
    End Function

    ''' <summary>
    ''' The further systems, without maincontext; the program logs in to none of them.
    ''' </summary>
    Public Function GetAdminContextList() As List(Of MasterAdminContext)
        ' Returns a new list on every call, so callers such as allcontexts may insert into it.
        Return New List(Of MasterAdminContext)
    End Function

    ''' <summary>
    ''' maincontext, if logged in, and the further systems.
    ''' </summary>
    Private Function allcontexts() As List(Of MasterAdminContext)
        Dim list As List(Of MasterAdminContext) = GetAdminContextList()
        ' Because the base list is empty, the result holds at most maincontext.
        If maincontext IsNot Nothing Then list.Insert(0, maincontext)
        Return list
    End Function

    Public Function GetUserName(ByVal context As MasterAdminContext, ByVal userinternalid As Long) As String
        ' Linear scan of the USERS rows; returns "" when no row matches.
        For Each row As MainAdministratorDataSet.USERSRow In context.admindataset.USERS
            If row.internalid = userinternalid Then Return row.username
        Next
        Return ""
    End Function

    ''' <summary>
    ''' "id - name" of the device of a device event source (devicename, if given, instead of the one
    ''' in the server's data), the object id of an external one, else fallback.
    ''' </summary>
    Public Function GetEventDeviceText(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal devicename As String, ByVal fallback As String) As String
        Dim device, unit As Short
        Dim source As DEVICESOURCE
        Dim objectid, elementid As Integer
        If CommonShared.IsEventSourceDevice(eventsourceid) Then
            CommonShared.ParseDeviceEventSource(eventsourceid, device, unit, source)
            ' The device number is 1-based: device 1 is servers(0).
            Dim server As CameraServer = context.servers(device - 1)
            ' A given devicename skips the lookup. Otherwise the name of the last DEVICES row
            ' whose id equals unit is used, and the name stays "" if no row matches.
            If server IsNot Nothing AndAlso devicename = "" Then
                For Each row As MainServerDataSet.DEVICESRow In server.serverdataset.DEVICES
                    If row.id = unit Then devicename = row.name
                Next
            End If
            Return New IDString(unit, devicename).ToString
        ElseIf CommonShared.IsEventSourceExternal(eventsourceid) Then
            CommonShared.ParseExternalEventSource(eventsourceid, objectid, elementid)
            Return Converter.ToString(objectid)
        End If
        Return fallback
    End Function

    ''' <summary>
    ''' The zone of a device event source, the element of an external one.
    ''' </summary>
    Public Function GetEventSourceText(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal sourcename As String) As String
        Dim device, unit As Short
        Dim source As DEVICESOURCE
        Dim objectid, elementid As Integer
        ' A non-empty sourcename always wins over the parsed source.
        If sourcename <> "" Then Return sourcename
        If CommonShared.IsEventSourceDevice(eventsourceid) Then
            CommonShared.ParseDeviceEventSource(eventsourceid, device, unit, source)
            ' Zones are numbered from 1, so a source equal to DEVICESOURCE.ZONE gives "1" and the
            ' next source gives "2".
            Return GetText("fObserver", 20) & " " & Converter.ToString(CInt(source) - DEVICESOURCE.ZONE + 1)
        ElseIf CommonShared.IsEventSourceExternal(eventsourceid) Then
            CommonShared.ParseExternalEventSource(eventsourceid, objectid, elementid)
            Return GetText("fObserver", 21) & " " & Converter.ToString(elementid)
        End If
        ' For a source that is neither a device nor external, the raw id is returned as text.
        Return Converter.ToString(eventsourceid)
    End Function

#End Region

#Region " Server messages "

    ''' <summary>
    ''' Reads 13 consecutive fields from start. From "eventex new" with start 2 it reads command(2)
    ''' to command(14), leaving command(15) for the caller. Dates are parsed with the invariant
    ''' culture and throw on malformed text.
    ''' </summary>
    Private Function readevent(ByVal fields As String(), ByVal start As Integer) As MainEvent
        Return New MainEvent With {.internalid = -1, .timestamp = globaltimer.GetRelativeTimeStamp, .eventid = fields(start), .eventsourceid = Converter.ToInteger(fields(start + 1), True), .starttime = Date.Parse(fields(start + 2), Globalization.CultureInfo.InvariantCulture),
            .significancy = Converter.ToInteger(fields(start + 3), True), .usermessage = fields(start + 4), .data = fields(start + 5), .imageid = fields(start + 6), .streamid = Converter.ToInteger(fields(start + 7), True),
            .stoptime = Date.Parse(fields(start + 8), Globalization.CultureInfo.InvariantCulture), .name1 = fields(start + 9), .name2 = fields(start + 10), .name3 = fields(start + 11), .accept = fields(start + 12)}
    End Function

    ''' <summary>
    ''' Matches by reference to the commander that raised the message.
    ''' </summary>
    Private Function contextof(ByVal commander As BaseCommander) As MasterAdminContext
        Return allcontexts().Find(Function(context) context.admincommander Is commander)
    End Function

    ''' <summary>
    ''' Hands each message of the administration server to the code that exists for it.
    ''' </summary>
    Private Sub admincommandhandler(ByVal sender As BaseCommander, ByVal command As String())
        Dim context As MasterAdminContext = contextof(sender)
        ' Messages from unknown commanders, or with fewer than two fields, are ignored.
        If context Is Nothing OrElse command.Length < 2 Then Return
        ' The first two fields form the key, so {"user", "login", "ok", ...} selects "user login".
        Select Case command(0) & " " & command(1)
            Case "user login"
                ' Any status other than "ok" is stored for Login, which then stops waiting.
                If command(2) <> "ok" Then
                    loginstate = command(2)
                    Return
                End If
                ' Fields 3 to 15 are positional; a shorter reply throws here.
                context.userid = Converter.ToInteger(command(3), True)
                context.userinternalid2 = Converter.ToLong(command(4), True)
                context.group = command(5)
                context.adminsection = command(6)
                context.security.globalpermission = command(7)
                context.security.globalpriorityptz = Converter.ToInteger(command(8), True)
                context.security.globalrecordlimit = Converter.ToInteger(command(9), True)
                context.security.globalprioritytalk = Converter.ToInteger(command(10), True)
                context.security.globalprotectlevel = Converter.ToInteger(command(11), True)
                ' The version must have at least three dot-separated parts, for example "1.2.3".
                Dim version As String() = command(12).Split("."c)
                context.version = command(12)
                context.systemversion = New PlatformVersion(Converter.ToInteger(version(0), True), Converter.ToInteger(version(1), True), Converter.ToInteger(version(2), True))
                context.administratorservername = command(13)
                context.videowall = Converter.ToInteger(command(14), True)
                context.sessionid = Converter.ToLong(command(15), True)
            Case "admin data"
                ' Cleared first, so the incoming XML replaces the data instead of merging with it.
                context.admindataset.Clear()
                context.admindataset.ReadXml(New StringReader(command(2)), XmlReadMode.IgnoreSchema)
                context.adminhasdata = True
                context.RefreshSourceStore()
                context.RefreshCustomObjectStore()
            Case "server info"
                ' backup is True only for the exact text "1".
                Dim server As New CameraServer(context) With {.id = Converter.ToShort(command(2), True), .name = command(3), .lanaddress = command(4), .wanport = Converter.ToInteger(command(5), True), .profile = command(6), .backup = command(7) = "1"}
                server.serverdataset.ReadXml(New StringReader(command(8)), XmlReadMode.IgnoreSchema)
                For Each drive As String In StringHelper.SafeSplit(1, command(9))
                    Dim parts As String() = StringHelper.SafeSplit(0, drive)
                    ' Drive entries that do not have exactly three parts are skipped.
                    If parts.Length = 3 Then server.drives.Add(New cDrive With {.letter = parts(0), .total = Converter.ToLong(parts(1), True), .free = Converter.ToLong(parts(2), True)})
                Next
                server.hasdataonce = True
                server.RefreshSourceStore()
                ' A second message for the same id replaces this slot but appends the id to
                ' serverids again.
                context.servers(server.id - 1) = server
                context.serverids = context.serverids.Concat({server.id}).ToArray
            Case "user ready"
                ' Ends the wait in Login with success.
                loginstate = "ready"
            Case "eventex open"
                Dim item As MainEvent = readevent(command, 2)
                ' The open alarms the server lists are stored by eventid, replacing any entry with
                ' the same id.
                eventmaindictionary(item.eventid) = item
            Case "eventex openend"
                ' Sent after the list of open alarms, so the manager refreshes once with all of
                ' them.
                eventmanager.RefreshEvents()
            Case "eventex new"
                Dim item As MainEvent = readevent(command, 2)
                Dim extendedhandling As Integer = Converter.ToInteger(command(15), True)
                ' Only alarms with a non-empty id, significancy above 1 and non-zero extended
                ' handling are kept; a significancy-1 event still reaches the manager and the
                ' grid.
                If item.eventid <> "" AndAlso item.significancy > 1 AndAlso extendedhandling <> 0 Then eventmaindictionary(item.eventid) = item
                eventmanager.HandleEvent(context, item.eventsourceid, item.starttime, item.significancy, item.usermessage, item.data, item.eventid, extendedhandling, item.streamid, item.imageid, item.name1, item.name2, item.name3)
                ' observergrid stays Nothing until fObserver is constructed, so earlier events
                ' reach only the manager.
                If observergrid IsNot Nothing Then observergrid.HandleEvent(eventmanager.eventtableid, context, item.eventsourceid, item.starttime, item.significancy, item.usermessage, item.data, item.eventid, extendedhandling, item.streamid, item.imageid, item.name1, item.name2, item.name3)
            Case "eventex action"
                Dim time As Date = Date.Parse(command(4), Globalization.CultureInfo.InvariantCulture)
                Dim significancy As Integer = Converter.ToInteger(command(5), True)
                eventmanager.HandleAction(command(2), command(3), time, significancy, command(6), command(7))
                If observergrid IsNot Nothing Then observergrid.HandleAction(eventmanager.eventtableid, command(2), command(3), time, significancy, command(6), command(7))
            Case "eventex close"
                Dim eventid As String = command(2)
                Dim stage As Integer = Converter.ToInteger(command(6), True)
                Dim item As MainEvent = Nothing
                ' Stage 1 keeps the alarm and rewrites accept, for example to "42|" followed by
                ' command(3), '|' and command(4) when command(7) is "42"; any other stage removes
                ' it.
                If eventmaindictionary.TryGetValue(eventid, item) Then
                    If stage = 1 Then item.accept = Converter.ToString(Converter.ToLong(command(7), True)) & "|" & command(3) & "|" & command(4) Else eventmaindictionary.Remove(eventid)
                End If
                ' The manager is told about the close even when the alarm was not in the
                ' dictionary.
                eventmanager.CloseEvent(context, eventid, Converter.ToInteger(command(3), True), Converter.ToLong(command(4), True), command(5), stage, Converter.ToLong(command(7), True))
            Case "eventex closeresult"
                If observergrid IsNot Nothing Then observergrid.CloseEventCallback(command(2), command(3))
            Case "eventex uploaded"
                If observergrid IsNot Nothing Then observergrid.UploadEventCallback(Converter.ToInteger(command(2), True), command(3), command(4))
            Case "eventex text"
                Dim textid As Integer = Converter.ToInteger(command(3), True)
                Dim rows As MainAdministratorDataSet.EVENTTEXTRow() = context.admindataset.EVENTTEXT.Select().Where(Function(row) row.id = textid).ToArray
                ' REMOVE deletes every row with the id. Otherwise the first matching row is
                ' updated, or a new row is added when none matches.
                If command(2) = "REMOVE" Then
                    For Each row In rows
                        context.admindataset.EVENTTEXT.RemoveEVENTTEXTRow(row)
                    Next
                ElseIf rows.Length > 0 Then
                    rows(0).description = command(5)
                Else
                    Dim row As MainAdministratorDataSet.EVENTTEXTRow = context.admindataset.EVENTTEXT.NewEVENTTEXTRow
                    row.id = textid
                    row.description = command(5)
                    context.admindataset.EVENTTEXT.AddEVENTTEXTRow(row)
                End If
                ' The grid receives command(4), while the dataset stores command(5).
                If observergrid IsNot Nothing Then observergrid.EventTextCallback(command(2), textid, command(4))
            Case "user duallogin"
                ' ToArray takes a snapshot, so forms that close during their callback do not
                ' disturb the enumeration.
                For Each open As fDualLogin In Application.OpenForms.OfType(Of fDualLogin).ToArray
                    open.DualLoginCallback(context, Converter.ToLong(command(2), True), command(3), Converter.ToInteger(command(4), True), Converter.ToLong(command(5), True))
                Next
        End Select
    End Sub

    Private Sub admindisconnectedhandler(ByVal sender As BaseCommander)
        Dim context As MasterAdminContext = contextof(sender)
        If context Is Nothing Then Return
        ' Only the administration link is marked offline; the recording servers keep their own
        ' state.
        context.adminisonline = False
        For Each open As fDualLogin In Application.OpenForms.OfType(Of fDualLogin).ToArray
            open.DisconnectedHandler(context)
        Next
    End Sub

    Private Sub serverdisconnectedhandler(ByVal sender As BaseCommander)
        For Each context As MasterAdminContext In allcontexts()
            ' A commander's index in servercommanders matches its server's slot in servers, so the
            ' matching server is marked offline.
            Dim index As Integer = Array.IndexOf(context.servercommanders, sender)
            If index > -1 AndAlso context.servers(index) IsNot Nothing Then context.servers(index).online = False
        Next
    End Sub

#End Region

End Module
