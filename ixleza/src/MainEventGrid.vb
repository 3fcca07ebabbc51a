' Shows the alarm rows of the shared galvefen.eventgridtable, plays event sounds, and turns
' selection, clicks and incoming events into events for the host form. Selecting a row resolves
' its system's admin context and raises OpenEventView, and for manual selections in context id 0
' it also raises one of the map synchronization events. HandleEvent focuses and selects the
' matching row under the Pinned and timer rules, and it sets autoselectflag around that step so
' the selection handler marks the view as automatic. Double-click or CloseAlarm opens the close
' dialog, then sends a close command or forwards the alarm as an upload command. LoadGrid must run
' first because it creates the selection helper that the other members use.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO

Imports DevExpress.Utils
Imports DevExpress.Utils.Win
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Imports atsskin.Skin
Imports atscommon.GridData
Imports atsskin
Imports atscommon
Imports atscomm
Imports atscommon.MainAdministratorDataSet
Imports atscommon.MainServerDataSet
Imports atscommon.MainAdministratorDataSet.ANALYTICSDataTable

Public Class MainEventGrid
    Inherits SkinUserControl

#Region "Events"

    ''' <summary>
    ''' Raised only from a click on a link in the message column, using the context of the last
    ''' selected row.
    ''' </summary>
    Public Event OpenContent(ByVal context As MasterAdminContext, ByVal url As String)

    ''' <summary>
    ''' Raised by the selection handler with the row's values, and by HandleAction with Nothing, -1,
    ''' 0, DateTime.MinValue and NONE.
    ''' </summary>
    Public Event OpenEventView(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal streamid As Integer, ByVal replaytime As DateTime, ByVal flags As EVENTFLAGS)

    '------------------------------------------------------------------------------
    ' Map 
    '------------------------------------------------------------------------------

    Public Event MapSynchroDevice(ByVal levelid As Integer, ByVal serverid As Short, ByVal deviceid As Short)
    ''' <summary>
    ''' The three map events come only from mapsynchronizeevent, and only when
    ''' galvefen.atslocal.mapsynchronization is above 1.
    ''' </summary>
    Public Event MapSynchroElement(ByVal levelid As Integer, ByVal objectid As Integer, ByVal elementid As Integer)
    Public Event MapSynchroEvent(ByVal eventsourceid As Integer)

#End Region


#Region " Private Constants "

    ''' <summary>
    ''' Text group passed to GetText for the column captions and the message boxes.
    ''' </summary>
    Private Const LANGUAGECODE As String = "fLiveView"
#End Region

#Region " Declarations "

    ''' <summary>
    ''' Created in LoadGrid, so calls that use it before then find Nothing. Its SelectionChanged
    ''' event drives view opening, and GetSingleSelectedRow gives the row to act on.
    ''' </summary>
    Private WithEvents eventgridhelper As SkinGridHelper(Of ALARMSRow)

    ''' <summary>
    ''' Starts at DateTime.MinValue, so the first event always passes the eventchange timer check in
    ''' HandleEvent.
    ''' </summary>
    Private eventlastviewchange As DateTime
    ''' <summary>
    ''' True only while HandleEvent selects a row, so the selection handler adds AUTO and skips map
    ''' synchronization.
    ''' </summary>
    Private autoselectflag As Boolean
    ''' <summary>
    ''' Set by RowClick and cleared by the selection handler and by double-click. A click finds it
    ''' still set only when no selection change came in between, and then the view is opened again
    ''' for the same row.
    ''' </summary>
    Private reselectflag As Boolean

    ''' <summary>
    ''' Stays Nothing until a row with a valid source is selected. It becomes Nothing again if that
    ''' row's system has no context, and then link clicks open nothing.
    ''' </summary>
    Private eventcontext As MasterAdminContext ' We need to solve the security context of the grid control for content opening (links) inside the grid. 

    ''' <summary>
    ''' The dialog lives only while closealarmcore shows it; the flag tells EventTextCallback
    ''' whether it may forward to it.
    ''' </summary>
    Private closealarmdialog As fCloseAlarm
    ''' <summary>
    ''' Built lazily from the first link cell's font and reused for every later link cell.
    ''' </summary>
    Private linkfont As Font
    Private closealarmdialogopen As Boolean

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' When True, incoming events and actions still play their sound but do not move focus, select
    ''' rows or open views.
    ''' </summary>
    Public Property Pinned() As Boolean

#End Region

    Public Sub ToggleSearch()
        If eventgrid.IsFindPanelVisible Then
            eventgrid.HideFindPanel()
        Else
            eventgrid.ShowFindPanel()
        End If
    End Sub

#Region " Public Event handlers - MainEventGrid's interface towards the observer main form "

    ''' <summary>
    ''' Captions are set by position, so columns 0 to 7 must match the table's layout; drawing and
    ''' clicks rely on indexes 0, 2 and 7.
    ''' </summary>
    Public Sub LoadGrid()
        eventgrid.Columns(0).Caption = " "
        eventgrid.Columns(1).Caption = GetText(LANGUAGECODE, 28) ' Starting time
        eventgrid.Columns(2).Caption = GetText(LANGUAGECODE, 35) ' Ending time
        eventgrid.Columns(3).Caption = GetText(LANGUAGECODE, 143) ' User
        eventgrid.Columns(4).Caption = GetText(LANGUAGECODE, 29) ' Device
        eventgrid.Columns(5).Caption = GetText(LANGUAGECODE, 30) ' Source
        eventgrid.Columns(6).Caption = GetText(LANGUAGECODE, 39) ' EventFlag
        eventgrid.Columns(7).Caption = GetText(LANGUAGECODE, 31) ' Message

        EventGridControl.DataSource = galvefen.eventgridtable

        ' The helper is built after the data source is bound so it wraps the populated grid.
        eventgridhelper = New SkinGridHelper(Of ALARMSRow)(eventgrid, False, SkinGridStyle.None)
        ' Leaves the grid with no selected row right after loading.
        eventgrid.ClearSelection()

        ' Reapplies the sort the user last chose, as stored in galvefen.
        setsorting(galvefen.eventsorting)
    End Sub

    ' Handle incoming Events
    Public Sub HandleEvent(ByVal id As Long, ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal time As DateTime, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String, ByVal eventid As String, ByVal extendedhandling As Integer, ByVal streamid As Integer, ByVal imageid As String, ByVal name1 As String, ByVal name2 As String, ByVal name3 As String)
        ' Order matters: sound, Pinned check, focusing the row, the general-event stop, the timer,
        ' bringing the form forward, then selection.
        Dim eventrowhandle As Integer

        ' The sound is played before the Pinned check, so a pinned grid still sounds.
        playeventsound(significancy)

        If _Pinned = True Then Exit Sub

        ' LocateByValue returns Integer.MinValue when no row has this id; in that case nothing is
        ' focused or selected.
        eventrowhandle = eventgrid.LocateByValue("id", id)
        If eventrowhandle <> Integer.MinValue Then
            eventgrid.FocusedRowHandle = eventrowhandle
        End If

        ' We don't react on GENERAL messages.
        If significancy = 1 Then
            ' General events (significancy 1) only move focus, so they never open a view or bring
            ' the form forward.
            Return
        End If

        ' Check that the change is allowed by timer
        If Now.Subtract(eventlastviewchange).TotalSeconds < galvefen.atslocal.eventchange Then Exit Sub

        ' Give focus to observer now if we are allowed to do it.
        If galvefen.atslocal.eventontop > 0 Then
            ' Setting TopMost to True and back to False raises the form above other windows once,
            ' without keeping it on top.
            Dim formtochange As Form = Me.FindForm
            formtochange.TopMost = True
            formtochange.Activate()
            formtochange.TopMost = False
        End If

        ' If eventchange is 5 and the last change was 3 seconds ago, the method has already
        ' exited; otherwise the auto flag is set here for the selection below.
        autoselectflag = True

        ' Select row if we are allowed to do it.
        If eventrowhandle <> Integer.MinValue Then
            ' SelectRow on a row that is already selected would not raise a selection change, so
            ' the handler is called directly instead.
            If Not eventgrid.IsRowSelected(eventrowhandle) Then
                eventgrid.SelectRow(eventrowhandle)
            Else
                eventgridhelper_SelectionChanged()
            End If
        End If

        autoselectflag = False
        ' The timer is reset even when the id was not found in the grid.
        eventlastviewchange = Now

    End Sub

    ' Handle incoming Actions
    Public Sub HandleAction(ByVal id As Long, ByVal devicetext As String, ByVal sourcetext As String, ByVal time As DateTime, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String)
        ' Uses the same sound, Pinned, focus and timer gating as HandleEvent, but opens an empty
        ' event view instead of selecting a row. Only HandleEvent resets eventlastviewchange.
        Dim eventrowhandle As Integer

        playeventsound(significancy)

        If _Pinned Then Return

        eventrowhandle = eventgrid.LocateByValue("id", id)
        If eventrowhandle <> Integer.MinValue Then eventgrid.FocusedRowHandle = eventrowhandle

        ' We don't react on GENERAL messages.
        If significancy = 1 Then
            Return
        End If

        ' Check that the change is allowed by timer
        If Now.Subtract(eventlastviewchange).TotalSeconds < galvefen.atslocal.eventchange Then Exit Sub

        RaiseEvent OpenEventView(Nothing, -1, 0, DateTime.MinValue, EVENTFLAGS.NONE)

    End Sub

    ''' <summary>
    ''' Message level 1 reports each refusal in a message box; the double-click path passes 0 and
    ''' refuses silently.
    ''' </summary>
    Public Sub CloseAlarm()
        closealarmcore(1)
    End Sub

#End Region


#Region " Callback Handlers "

    ''' <summary>
    ''' A missing context or one with id 0 is ignored. Otherwise the alarm is closed with stage 2
    ''' and the returned comment as its description.
    ''' </summary>
    Public Sub UploadEventCallback(ByVal systemid As Integer, ByVal eventid As String, ByVal comment As String)
        Dim admincontext As MasterAdminContext

        admincontext = galvefen.GetAdminContext(systemid)
        If admincontext Is Nothing OrElse admincontext.id = 0 Then
            Exit Sub
        End If

        sendclosealarmcommand(Me.FindForm, admincontext, eventid, comment, 2)

    End Sub

    Public Sub CloseEventCallback(ByVal eventid As String, ByVal result As String)

        MessageBox(FindForm(), GetText(LANGUAGECODE, 111) + " " + GetText(LANGUAGECODE, 112), MsgBoxStyle.Critical, msgboxtitle)

    End Sub

    ''' <summary>
    ''' Dialog text results are forwarded only while the close dialog is showing.
    ''' </summary>
    Public Sub EventTextCallback(ByVal action As String, ByVal textid As Integer, ByVal result As String)

        If closealarmdialogopen Then
            closealarmdialog.EventTextCallback(action, textid, result)
        End If

    End Sub

#End Region


#Region "Public Shared Helper functions"

    ''' <summary>
    ''' Returns True when the source has no EVENTDEVICES rows with alarmview=1 and is not a
    ''' device-encoded source. Select returns an empty array in that case, whose UBound is -1.
    ''' </summary>
    Public Shared Function IsEventViewEmpty(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer) As Boolean
        Dim eventdevicedata() As atscommon.MainAdministratorDataSet.EVENTDEVICESRow
        eventdevicedata = context.admindataset.EVENTDEVICES.Select("eventsourceid=" + Converter.ToString(eventsourceid) + " AND alarmview=1", "[position]")
        If UBound(eventdevicedata) = -1 AndAlso Not atscommon.CommonShared.IsEventSourceDevice(eventsourceid) Then Return True
        Return False
    End Function

#End Region

#Region "Public UI helper methods for invoking BeginUpdate and EndUpdate from outside the class."

    ''' <summary>
    ''' Meant to be paired with EndDataUpdate around bulk changes to the bound table.
    ''' </summary>
    Public Sub BeginDataUpdate()
        eventgrid.BeginDataUpdate()
    End Sub

    Public Sub EndDataUpdate()
        eventgrid.EndDataUpdate()
    End Sub

    Public Sub UpdateSorting()
        setsorting(galvefen.eventsorting)
    End Sub

#End Region

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        ' Size changes before the handle exists are skipped; OnHandleCreated replays this once the
        ' handle is there.
        If Not IsHandleCreated Then Return
        MyBase.OnSizeChanged(e)

        ' Keeps the inner grid control the same size as this control.
        EventGridControl.Size = Size
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)

        OnSizeChanged(e)
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Binds to the ANSI PlaySound entry point in winmm.dll.
    ''' </summary>
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySoundA" (ByVal lpszName As String, ByVal hModule As Int32, ByVal dwFlags As UInt32) As Int32

    ''' <summary>
    ''' Significancy 1 plays the event sound and 2 the alarm sound; any other value plays nothing.
    ''' </summary>
    Private Sub playeventsound(ByVal significancy As Integer)
        Dim soundfilename As String


        soundfilename = ""
        Select Case significancy
            Case 1 ' General 
                soundfilename = galvefen.atslocal.eventsound
            Case 2 ' Alarm
                soundfilename = galvefen.atslocal.alarmsound
        End Select

        ' An empty name, the word EMPTY or a missing file means no sound. The async flag keeps the
        ' UI from waiting for playback.
        If soundfilename <> "" AndAlso soundfilename <> "EMPTY" AndAlso File.Exists(soundfilename) Then
            Call PlaySound(soundfilename, 0, &H20001UI) ' SND_FILENAME Or SND_ASYNC
        End If


    End Sub

    ''' <summary>
    ''' Opens the event view for the single selected row; multiple selection or no selection yields
    ''' Nothing and does nothing.
    ''' </summary>
    Private Sub eventgridhelper_SelectionChanged() Handles eventgridhelper.SelectionChanged

        Dim selectedrow As ALARMSRow
        Dim admincontext As MasterAdminContext
        Dim storedeventflags As EVENTFLAGS

        reselectflag = False

        selectedrow = eventgridhelper.GetSingleSelectedRow
        ' Rows with a negative contextbaseid or eventsourceid open no view.
        If Not selectedrow Is Nothing AndAlso selectedrow.contextbaseid >= 0 AndAlso selectedrow.eventsourceid >= 0 Then

            admincontext = galvefen.GetAdminContext(selectedrow.systemid)

            eventcontext = admincontext ' Needed for content opening from event grid link clicks 
            ' A row whose system has no context any more opens no view.
            If admincontext Is Nothing Then Return

            ' The flags start at their zero default. An automatic selection of a source with no
            ' alarm views gives EMPTY Or AUTO, and a manual selection gives the zero value.
            If autoselectflag AndAlso IsEventViewEmpty(admincontext, selectedrow.eventsourceid) Then
                storedeventflags = EVENTFLAGS.EMPTY
            End If
            If autoselectflag Then
                storedeventflags = storedeventflags Or EVENTFLAGS.AUTO
            End If
            RaiseEvent OpenEventView(admincontext, selectedrow.eventsourceid, selectedrow.streamid, selectedrow.starttime, storedeventflags)

            ' Map synchronization runs only for manual selections in the context whose id is 0.
            If Not autoselectflag AndAlso admincontext.id = 0 Then
                mapsynchronizeevent(admincontext, selectedrow.eventsourceid)
            End If

        End If

    End Sub

#End Region

#Region " Event Grid Functionality "

    Private Sub eventgrid_RowClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles eventgrid.RowClick

        ' Clicking a row that is already selected raises no selection change, so the saved flag
        ' reruns the handler on the second click.
        If e.RowHandle <> Integer.MinValue Then
            If reselectflag Then
                eventgridhelper_SelectionChanged()
            End If

            reselectflag = True
        End If

    End Sub

    ''' <summary>
    ''' Only the message column, absolute index 7, can open content.
    ''' </summary>
    Private Sub eventgrid_RowCellClick(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles eventgrid.RowCellClick
        Dim message As String

        ' Check if user has clicked on message column
        If e.Column.AbsoluteIndex = 7 Then
            ' Yes user has clicked on message column. Let's see if there is content to open

            message = e.CellValue

            ' Links are opened with the context of the last selected row, not the clicked one.
            If ishyperlink(message) AndAlso eventcontext IsNot Nothing Then
                RaiseEvent OpenContent(eventcontext, message)
            End If
        End If

    End Sub

    Private Sub eventgrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles eventgrid.DoubleClick

        reselectflag = False

        ' Double-click refuses silently (level 0) when the alarm cannot be closed.
        closealarmcore(0)

    End Sub

    Private Sub eventgrid_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles eventgrid.CustomDrawCell
        Dim statuscolor As Color
        Dim dotrect As Rectangle
        Dim row As ALARMSRow
        Dim brush As SolidBrush
        Dim msg As String

        ' Only the status dot (0), the end time (2) and the message (7) are custom drawn; other
        ' columns keep default drawing.
        Select Case e.Column.AbsoluteIndex
            Case 0
            Case 2
            Case 7
            Case Else
                Return
        End Select

        row = DirectCast(eventgrid.GetDataRow(e.RowHandle), ALARMSRow)
        If row Is Nothing Then
            Return
        End If

        If e.Column.AbsoluteIndex = 2 Then
            ' A stop time still at year 1, as in DateTime.MinValue, means the alarm has not ended,
            ' so the cell stays blank.
            If row.stoptime.Year > 1 Then
                e.DisplayText = row.stoptime.ToString("dd.MM HH:mm:ss")
            Else
                e.DisplayText = ""
            End If
            Return
        End If

        ' Message column: links are drawn underlined.
        If e.Column.AbsoluteIndex = 7 Then

            msg = e.CellValue

            If ishyperlink(msg) Then
                ' Link text takes the select color on unselected rows and the plain text color on
                ' selected ones so it stays readable.
                If Not eventgrid.IsRowSelected(e.RowHandle) Then
                    e.Appearance.ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN
                Else
                    e.Appearance.ForeColor = Skin.KNOWNCOLORS.SKINTEXTCOLOR
                End If
                If linkfont Is Nothing Then linkfont = New Font(e.Appearance.Font, FontStyle.Underline)
                e.Appearance.Font = linkfont
            End If

            Return
        End If

        ' The text is cleared and the default background is drawn before the dot is painted over
        ' it.
        e.DisplayText = ""
        e.DefaultDraw()

        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        Select Case row.status
            Case 1 ' New
                statuscolor = Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR
            Case 2 ' Handling
                statuscolor = Color.OrangeRed
            Case 3 ' Handling. Previous alarm 
                statuscolor = Color.Yellow
            Case 4 ' Done
                statuscolor = Skin.KNOWNCOLORS.SKINSELECTLIGHTCOLOR
            Case 5
                statuscolor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN
            ' Other statuses leave statuscolor at its default value, which is fully transparent,
            ' so no dot shows.
            Case Else
        End Select


        brush = New SolidBrush(statuscolor)

        ' The dot is 8 pixels scaled by the DPI factors and centered with integer division. For
        ' example, a 30-pixel-wide cell with an 8-pixel dot gives X offset 11.
        dotrect.Width = CInt(8 * monitordpixfactor)
        dotrect.Height = CInt(8 * monitordpiyfactor)
        dotrect.X = e.Bounds.X + (e.Bounds.Width - dotrect.Width) \ 2
        dotrect.Y = e.Bounds.Y + (e.Bounds.Height - dotrect.Height) \ 2

        e.Graphics.FillEllipse(brush, dotrect)

        brush.Dispose()

    End Sub

    Private Sub eventgrid_MouseMove(sender As Object, e As MouseEventArgs) Handles eventgrid.MouseMove

        Dim newcursor As Cursor = Cursors.Default

        If containshyperlink(e.Location) Then
            newcursor = Cursors.Hand
        End If

        ' The cursor is assigned only when it changes, to avoid work on every mouse move.
        If EventGridControl.Cursor = newcursor Then Return
        EventGridControl.Cursor = newcursor

    End Sub

    Private Sub eventgrid_MouseLeave(sender As Object, e As EventArgs) Handles eventgrid.MouseLeave

        EventGridControl.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Checks the underlying row's message, not the drawn text, at the pointer position.
    ''' </summary>
    Private Function containshyperlink(ByVal mousepoint As Point) As Boolean

        Dim hitinfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = eventgrid.CalcHitInfo(mousepoint)
        Dim row As ALARMSRow
        Dim msg As String

        If Not hitinfo.InRowCell Then Return False

        ' Only the message column 7 can contain links.
        If hitinfo.Column.AbsoluteIndex <> 7 Then Return False

        row = DirectCast(eventgrid.GetDataRow(hitinfo.RowHandle), ALARMSRow)

        If row Is Nothing Then Return False

        msg = row.message

        Return ishyperlink(msg)

    End Function

    Private Function ishyperlink(ByVal message As String) As Boolean
        ' In Visual Basic, Nothing also equals the empty string, so a null message is treated as
        ' no link.
        If message = "" Then Return False

        ' The doc: prefix is matched case-sensitively, while http and https are matched ignoring
        ' case.
        If message.StartsWith("doc:") Then Return True

        If message.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then Return True
        If message.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then Return True

        Return False
    End Function

#End Region

#Region "Alarming"

    ''' <summary>
    ''' Closes the selected alarm after checking context, status and permissions, shows the close
    ''' dialog, then either forwards the alarm or sends a close command.
    ''' </summary>
    Private Sub closealarmcore(ByVal messagelevel As Integer)
        Dim row As ALARMSRow
        Dim context As MasterAdminContext
        Dim device As Short
        Dim unit As Short
        Dim source As DEVICESOURCE
        Dim closecode As Integer
        Dim reasontext As String
        Dim eventid As String
        Dim hostform As Form
        Dim dataaccept As Long
        Dim userid As Integer
        Dim userinternalid As Long
        Dim accept As String

        row = Me.eventgridhelper.GetSingleSelectedRow

        If row Is Nothing Then Exit Sub
        context = galvefen.GetAdminContext(row.systemid)
        hostform = FindForm()
        ' Status 4 is Done, so finished alarms and rows without an event id are refused.
        If context Is Nothing OrElse row.eventid = "" OrElse row.status = 4 Then
            If messagelevel = 1 Then
                MessageBox(hostform, GetText(LANGUAGECODE, 111), MsgBoxStyle.Critical, msgboxtitle)
            End If
            Exit Sub
        End If
        eventid = row.eventid


        ' Access rights check is split into device and unit and CCTV
        ' security check and alarm sending access rights.
        If CommonShared.IsEventSourceDevice(row.eventsourceid) Then
            ' Device sources are checked against camera permissions, with the device number used
            ' as a zero-based index after subtracting 1.
            CommonShared.ParseDeviceEventSource(row.eventsourceid, device, unit, source)
            If context.security.GetCameraPermission(device - 1, unit, atscommon.SecurityCommon.CameraPermissions.AccessControl Or atscommon.SecurityCommon.CameraPermissions.ClosingEvents) = False Then
                If messagelevel = 1 Then
                    MessageBox(hostform, COMMONTEXTS.commonnoaccesstext, MsgBoxStyle.Critical, msgboxtitle)
                End If
                Exit Sub
            End If
        ElseIf context.security.GetCommonPermission(atscommon.SecurityCommon.CommonPermissions.AlarmProtocol, True) = False Then
            If messagelevel = 1 Then
                MessageBox(hostform, COMMONTEXTS.commonnoaccesstext, MsgBoxStyle.Critical, msgboxtitle)
            End If
            Exit Sub
        End If

        closealarmdialogopen = True
        closealarmdialog = New fCloseAlarm()
        Dim twoway As Boolean = True

        ' Old style systems doesn't support sending alarms to analytics processor.
        If context.systemversion.CompareTo(New PlatformVersion(5, 1, 3)) < 0 Then
            twoway = False
        End If

        ' In the case that alarm is already sent to analytics processor we
        ' don't allow resend
        If row.accept <> "" Then
            twoway = False
        End If

        closealarmdialog.Setup(True, twoway)
        reasontext = ""
        ' If the dialog is not confirmed, closecode stays 0 and the Select below exits without
        ' sending.
        If closealarmdialog.ShowDialog(Me) = DialogResult.OK Then
            closecode = closealarmdialog.closestage
            If closecode = 2 Then
                ' Only stage 2 carries a description, and comment markers are stripped from it.
                reasontext = StringHelper.SafeReplace(closealarmdialog.closedescription, "<ateascomment>", "", False, True)
            End If
        End If

        closealarmdialog.Dispose()
        closealarmdialogopen = False

        Select Case closecode
            Case 0
                Exit Sub
            Case 1 ' Cancel
            Case Else 'OK 
                ' Alarms from systems other than context id 0 are uploaded through the main
                ' context. Any accept stamp keeps its timestamp but takes the main user's ids.
                If context.id <> 0 Then
                    ' Forward alarm
                    accept = row.accept
                    If accept <> "" Then
                        parsedataaccept(accept, dataaccept, userid, userinternalid)
                        accept = getdataaccept(dataaccept, galvefen.maincontext.userid, galvefen.maincontext.userinternalid2)
                    End If
                    senduploadalarmcommand(hostform, galvefen.maincontext, context.internalid, eventid, row.eventsourceid, row.starttime, row.message, row.name1, row.name2, row.name3, row.data, reasontext, row.streamid, row.stoptime, accept)
                    Exit Sub
                End If
        End Select


        ' Reached for stage 1 (cancel) and for confirmed closes in context id 0, with the stage
        ' sent as the close code.
        sendclosealarmcommand(hostform, context, eventid, reasontext, closecode)

    End Sub

    ''' <summary>
    ''' Builds an eight-field eventex close command. A failed send shows the common error text.
    ''' </summary>
    Private Sub sendclosealarmcommand(ByVal host As Form, ByVal context As MasterAdminContext, ByVal eventid As String, ByVal description As String, ByVal stage As Integer)
        Dim cmdtext() As String

        ReDim cmdtext(7)

        cmdtext(0) = "eventex"
        cmdtext(1) = "close"
        cmdtext(2) = eventid
        cmdtext(3) = Converter.ToString(context.userid)
        cmdtext(4) = Converter.ToString(context.userinternalid2)
        cmdtext(5) = description
        cmdtext(6) = "1"
        cmdtext(7) = Converter.ToString(stage)

        If context.admincommander.SendCommand(cmdtext, 0, 0, False, 0, Nothing) = False Then
            MessageBox(host, GetText("common", 1), MsgBoxStyle.Critical, msgboxtitle)
        End If

    End Sub

    ''' <summary>
    ''' Builds an eighteen-field eventex upload command. The systemid argument is the source
    ''' system's internal id, and the user fields come from the sending context.
    ''' </summary>
    Private Sub senduploadalarmcommand(ByVal host As Form, ByVal context As MasterAdminContext, ByVal systemid As Integer, ByVal eventid As String, ByVal eventsourceid As Integer, ByVal starttime As DateTime, ByVal usermessage As String, ByVal name1 As String, ByVal name2 As String, ByVal name3 As String, ByVal data As String, ByVal description As String, ByVal streamid As Integer, ByVal stoptime As DateTime, ByVal accept As String)
        Dim cmdtext() As String

        ReDim cmdtext(17)

        cmdtext(0) = "eventex"
        cmdtext(1) = "upload"
        cmdtext(2) = Converter.ToString(systemid)
        cmdtext(3) = eventid
        cmdtext(4) = Converter.ToString(eventsourceid)
        cmdtext(5) = Converter.ToString(starttime)
        cmdtext(6) = usermessage
        cmdtext(7) = name1
        cmdtext(8) = name2
        cmdtext(9) = name3
        cmdtext(10) = data
        cmdtext(11) = description
        cmdtext(12) = Converter.ToString(streamid)
        cmdtext(13) = Converter.ToString(stoptime)
        cmdtext(14) = Converter.ToString(context.userid)
        cmdtext(15) = Converter.ToString(context.userinternalid2)
        cmdtext(16) = "1"
        cmdtext(17) = accept

        If context.admincommander.SendCommand(cmdtext, 0, 0, False, 0, Nothing) = False Then
            MessageBox(host, GetText("common", 1), MsgBoxStyle.Critical, msgboxtitle)
        End If
    End Sub

#End Region

#Region "Map"

    '------------------------------------------------------------------------------
    ' Map 
    '------------------------------------------------------------------------------
    Private Sub mapsynchronizeevent(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer)

        ' Device sources raise MapSynchroDevice when their device has a map level. External
        ' sources raise MapSynchroElement when their element is placed on the map. Anything else
        ' raises MapSynchroEvent.
        Dim device As Short
        Dim unit As Short
        Dim source As DEVICESOURCE
        Dim deviceobject() As DEVICESRow
        Dim useevent As Boolean = True
        Dim objectid As Integer
        Dim elementid As Integer
        Dim elementobject() As OBJECTELEMENTSRow

        If CommonShared.IsEventSourceDevice(eventsourceid) Then

            CommonShared.ParseDeviceEventSource(eventsourceid, device, unit, source)

            ' Servers are indexed by device number minus 1, and a missing server raises nothing.
            If Not context.servers(device - 1) Is Nothing Then

                ' Send signal to map component

                deviceobject = context.servers(device - 1).serverdataset.DEVICES.Select("id=" + Converter.ToString(unit))
                If UBound(deviceobject) > -1 AndAlso deviceobject(0).geolevel > 0 AndAlso galvefen.atslocal.mapsynchronization > 1 Then
                    RaiseEvent MapSynchroDevice(deviceobject(0).geolevel, device, unit)
                End If
            End If

            ' Device sources never fall through to MapSynchroEvent, even when no device event was
            ' raised.
            useevent = False

        End If

        If CommonShared.IsEventSourceExternal(eventsourceid) Then

            CommonShared.ParseExternalEventSource(eventsourceid, objectid, elementid)
            ' Raise event only if eventsource is in map
            elementobject = context.admindataset.OBJECTELEMENTS.Select("objectid=" + Converter.ToString(objectid) + " AND elementid=" + Converter.ToString(elementid))
            ' An external source whose element is not on the map keeps useevent True and falls
            ' through to MapSynchroEvent.
            If UBound(elementobject) > -1 AndAlso elementobject(0).geolevel > 0 AndAlso galvefen.atslocal.mapsynchronization > 1 Then
                RaiseEvent MapSynchroElement(elementobject(0).geolevel, objectid, elementid)
                useevent = False
            End If

        End If

        If useevent AndAlso galvefen.atslocal.mapsynchronization > 1 Then
            ' Send signal to map component
            RaiseEvent MapSynchroEvent(eventsourceid)
        End If

    End Sub

#End Region

#Region "Sorting"

    ''' <summary>
    ''' Returns the first column that has a sort index, or column -1 when the grid is unsorted.
    ''' </summary>
    Private Function getsorting() As galvefen.MainEventSorting
        Dim how As galvefen.MainEventSorting
        Dim i As Integer


        how.column = -1
        For i = 0 To eventgrid.Columns.Count - 1
            If eventgrid.Columns(i).SortIndex > -1 Then
                how.column = i
                how.order = eventgrid.Columns(i).SortOrder
                Exit For
            End If
        Next

        Return how
    End Function

    Private Sub setsorting(ByVal how As galvefen.MainEventSorting)
        ' A stored column of -1 leaves the current sort unchanged.
        If how.column = -1 Then Exit Sub
        ' Sorting is cleared first so that only the stored column stays sorted; nothing is done
        ' when the order already matches.
        If eventgrid.Columns(how.column).SortOrder <> how.order Then
            eventgrid.ClearSorting()
            eventgrid.Columns(how.column).SortOrder = how.order
        End If
    End Sub

    Private Sub eventgrid_EndSorting(ByVal sender As Object, ByVal e As EventArgs) Handles eventgrid.EndSorting

        ' Every user sort is stored in galvefen.eventsorting, which LoadGrid and UpdateSorting apply
        ' again.
        galvefen.eventsorting = getsorting()
    End Sub

#End Region

#Region " Data accept (2-way events) related functions "

    ''' <summary>
    ''' Formats an accept stamp as timestamp|userid|internalid, the layout parsedataaccept reads
    ''' back.
    ''' </summary>
    Private Function getdataaccept(ByVal timestamp As Long, ByVal userid As Integer, ByVal userinternalid As Long) As String
        Return Converter.ToString(timestamp) + "|" + Converter.ToString(userid) + "|" + Converter.ToString(userinternalid)
    End Function

    Private Sub parsedataaccept(ByVal accept As String, ByRef timestamp As Long, ByRef userid As Integer, ByRef userinternalid As Long)
        Dim parts As String()

        ' Expects at least three pipe-separated parts, in the order written by getdataaccept.
        parts = accept.Split("|"c)
        timestamp = Converter.ToLong(parts(0))
        userid = Converter.ToInteger(parts(1))
        userinternalid = Converter.ToLong(parts(2))
    End Sub

#End Region

End Class
