' Fills a shared alarm grid table with event and action rows and keeps it in step with event
' state. HandleEvent and HandleAction add rows through addeventitemtolist and addactionitemtolist,
' and both trim the table with cleareventitems once it passes the configured event count. Rows
' with an event id are also tracked in a display dictionary under that id. CloseEvent uses it to
' apply accept and end stages, and RefreshEvents uses it to sync accept changes from the main
' event store, add missing entries and drop expired ones. Accept state travels as a
' "timestamp|userid|userinternalid" string. The status column encodes state: 0 for significancy 1,
' 1 without extended handling, 2 awaiting acceptance, 3 accepted by this context's user, 4 by
' another user, 5 ended.
Imports atscommon
Imports atscomm
Imports atscommon.GridData
Imports atscommon.SecurityCommon
Imports atscommon.SecurityEnums
Imports atscommon.SecurityStructs
Imports DevExpress.XtraEditors

Public Class MainEventManager
    ''' <summary>
    ''' 50,000,000 × 60 = 3,000,000,000 units of the relative timestamp from globaltimer.
    ''' </summary>
    Private Const REMOVEINTERVAL As Long = 50000000L * 60L
    ''' <summary>
    ''' Last id given to a grid row; it is incremented before each new row, so ids rise by one per
    ''' row.
    ''' </summary>
    Public eventtableid As Long

    Public Sub HandleEvent(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal time As Date, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String, ByVal eventid As String, ByVal extendedhandling As Integer, ByVal streamid As Integer, ByVal imageid As String, ByVal name1 As String, ByVal name2 As String, ByVal name3 As String)
        ' A significancy of 0 closes an existing row and adds none. The first row matching this
        ' context and image id gets the stop time. Single quotes are doubled to escape them inside
        ' the DataTable filter expression.
        If significancy = 0 Then
            'this is a significancy clear event
            Dim rows As ALARMSRow() = eventgridtable.Select("contextbaseid=" & Converter.ToString(context.id) & " AND imageid='" & Replace(imageid, "'", "''") & "'")
            If rows.Length > 0 Then
                rows(0).stoptime = time
            End If
        Else
            addeventitemtolist(context, eventsourceid, time, significancy, usermessage, data, eventid, imageid, extendedhandling, streamid, Nothing, name1, name2, name3, "")
            ' Trimming runs right after the add, so the table goes back toward the limit at once.
            If eventgridtable.Count > atslocal.eventcount Then
                cleareventitems()
            End If
        End If

    End Sub


    Public Sub HandleAction(ByVal devicetext As String, ByVal sourcetext As String, ByVal time As Date, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String)
        ' Actions with significancy 0 are ignored.
        If significancy <> 0 Then
            addactionitemtolist(devicetext, sourcetext, time, significancy, usermessage, data)
            If eventgridtable.Count > atslocal.eventcount Then
                cleareventitems()
            End If
        End If

    End Sub

    Public Sub CloseEvent(ByVal context As MasterAdminContext, ByVal eventid As String, ByVal userid As Integer, ByVal userinternalid As Long, ByVal comment As String, ByVal stage As Integer, ByVal timestamp As Long)
        Dim evtitem As DisplayEvent = Nothing
        Dim row As ALARMSRow
        Dim rows As ALARMSRow()
        ' Nothing happens for an event id that isn't on display.
        If eventdisplaydictionary.TryGetValue(eventid, evtitem) = True Then
            'find the row with this alarm, we need to update it.
            rows = eventgridtable.Select("eventid='" & eventid.Replace("'", "''") & "'")
            If rows.Length > 0 Then
                row = rows(0)
                ' Stage 1 is acceptance. The row keeps its event id, so later stages can still
                ' find it.
                If stage = 1 Then
                    'for the accepter this is a red alarm
                    row.status = If(context.userinternalid2 = userinternalid, 3, 4)
                    row.user = getusertext(context, timestamp, userinternalid)
                    row.accept = getdataaccept(timestamp, userid, userinternalid)
                Else
                    'end of alarm, display this in white
                    row.status = 5
                    row.user = getusertext(context, timestamp, userinternalid)
                    ' Clearing the event id makes the ended row eligible for cleareventitems,
                    ' which only drops rows without an id.
                    row.eventid = ""
                End If
                ' Keeps the display entry's accept in step with the row, so RefreshEvents compares
                ' the main store's accept against the value just applied.
                evtitem.eventaccept = row.accept
            End If
            ' Only stage 2 drops the display entry; other stages leave it tracked.
            If stage = 2 Then
                eventdisplaydictionary.Remove(eventid)
            End If
        End If
    End Sub

    Public Sub RefreshEvents()
        Dim internalid As Long
        Dim context As MasterAdminContext
        Dim eventlisttoremove As New List(Of String)
        Dim timeticks As Long = globaltimer.GetRelativeTimeStamp()
        Dim eventtimestamp As Long
        Dim eventuserid As Integer
        Dim eventuserinternalid As Long

        For Each pair As KeyValuePair(Of String, MainEvent) In eventmaindictionary
            With pair.Value
                internalid = .internalid
                ' An internal id of -1 marks the main context. Other ids are looked up and may
                ' come back as Nothing.
                If internalid = -1 Then
                    context = maincontext
                Else
                    context = GetAdminContext(internalid)
                End If


                ' Example: an entry 3,000,000,001 units older than timeticks is removed, while one
                ' exactly 3,000,000,000 older is kept.
                If timeticks - .timestamp > REMOVEINTERVAL Then 'remove old items...
                    eventlisttoremove.Add(.eventid)
                Else
                    'this entry is still alive
                    'First we check if this item is already in the event list
                    'if this is the case, then we do not need to add it
                    Dim item As DisplayEvent = Nothing
                    ' An entry already on display only needs its accept state synced. Entries not
                    ' yet shown are added through addeventitemtolist.
                    If eventdisplaydictionary.TryGetValue(.eventid, item) Then
                        'item is already in the event list, we check now if is has changed.
                        'because an item is only changed when it has been accepted
                        ' Without a context the change waits for a later refresh.
                        If .accept <> item.eventaccept AndAlso context IsNot Nothing Then
                            'the accept state has changed
                            item.eventaccept = .accept
                            Dim rows As ALARMSRow()
                            rows = eventgridtable.Select("eventid='" & Replace(.eventid, "'", "''") & "'")
                            If rows.Length > 0 Then
                                rows(0).accept = .accept
                                If .accept <> "" Then
                                    ' The accept string must hold three pipe-separated fields. For
                                    ' example, "100|7|42" gives timestamp 100, user id 7 and
                                    ' internal id 42. The status becomes 3 when 42 equals this
                                    ' context's userinternalid2, and 4 otherwise.
                                    parsedataaccept(.accept, eventtimestamp, eventuserid, eventuserinternalid)
                                    rows(0).status = If(context.userinternalid2 = eventuserinternalid, 3, 4)
                                    rows(0).user = getusertext(context, eventtimestamp, eventuserinternalid)
                                Else
                                    'if accept has been reset, then the item will not be deleted
                                    'and will become an alarm item again.
                                    rows(0).status = 2 'alarm status
                                    rows(0).user = ""
                                End If
                            End If
                        End If
                    Else
                        If context IsNot Nothing Then
                            ' Extended handling is passed as 1 so the status comes from the accept
                            ' string: 2 when it is empty, 3 or 4 when accepted.
                            addeventitemtolist(context, .eventsourceid, .starttime, .significancy, .usermessage, .data, .eventid, .imageid, 1, .streamid, .stoptime, .name1, .name2, .name3, .accept)
                        End If
                    End If
                End If
            End With
        Next

        ' Removals are applied after the loop. Only the display entry and the grid row go; the
        ' entry in the main event dictionary is left in place.
        For Each eventid As String In eventlisttoremove
            eventdisplaydictionary.Remove(eventid)
            Dim rows As ALARMSRow()
            rows = eventgridtable.Select("eventid='" & Replace(eventid, "'", "''") & "'")
            If rows.Length > 0 Then
                eventgridtable.RemoveALARMSRow(rows(0))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds nothing when the event id is already on display. This method never stores an empty id
    ''' in the display dictionary, so each call with an empty id adds a new row.
    ''' </summary>
    Private Sub addeventitemtolist(ByVal context As MasterAdminContext, ByVal eventsourceid As Integer, ByVal starttime As Date, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String, ByVal eventid As String, ByVal imageid As String, ByVal extendedhandling As Integer, ByVal streamid As Integer, ByVal stoptime As Date, ByVal name1 As String, ByVal name2 As String, ByVal name3 As String, ByVal accept As String)

        Dim eventtimestamp As Long
        Dim eventuserid As Integer
        Dim eventuserinternalid As Long
        If eventdisplaydictionary.ContainsKey(eventid) = False Then
            Dim status As Integer
            ' Significancy 1 gives status 0 whatever the other inputs. Otherwise extendedhandling
            ' 0 gives 1, and with extended handling an empty accept gives 2 while a parsed accept
            ' gives 3 or 4.
            If significancy = 1 Then
                status = 0
            Else
                If extendedhandling = 0 Then
                    status = 1
                Else
                    If accept = "" Then
                        status = 2
                    Else
                        parsedataaccept(accept, eventtimestamp, eventuserid, eventuserinternalid)
                        status = If(context.userinternalid2 = eventuserinternalid, 3, 4)
                    End If
                End If
            End If

            eventtableid += 1

            Dim row As ALARMSRow = eventgridtable.NewALARMSRow
            With row
                .id = eventtableid
                .status = status
                .starttime = starttime
                .stoptime = stoptime
                ' The user column stays empty unless an accept string supplied a nonzero internal
                ' id.
                .user = If(eventuserinternalid = 0, "", getusertext(context, eventtimestamp, eventuserinternalid))
                .device = GetEventDeviceText(context, eventsourceid, "", "")
                .source = GetEventSourceText(context, eventsourceid, "")
                .data = data
                .message = usermessage
                .contextbaseid = context.id
                .eventsourceid = eventsourceid
                .eventid = eventid
                .streamid = streamid
                .imageid = imageid
                .name1 = name1
                .name2 = name2
                .name3 = name3
                .systemid = context.internalid
                .accept = accept
                eventgridtable.AddALARMSRow(row)
                ' Only rows with an event id get a display entry, which CloseEvent and
                ' RefreshEvents need to find the row later.
                If eventid <> "" Then
                    Dim evtitem As New DisplayEvent(context) With {.eventsourceid = eventsourceid, .eventid = eventid, .eventtime = starttime, .eventstreamid = streamid, .eventaccept = accept}
                    eventdisplaydictionary.Add(eventid, evtitem)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Action rows carry no context, event id or accept. They are never tracked for accept changes
    ''' and can always be trimmed.
    ''' </summary>
    Private Sub addactionitemtolist(ByVal devicetext As String, ByVal sourcetext As String, ByVal time As Date, ByVal significancy As Integer, ByVal usermessage As String, ByVal data As String)
        Dim status As Integer
        If significancy = 1 Then
            status = 0
        Else
            status = 1
        End If

        eventtableid += 1

        Dim row As ALARMSRow = eventgridtable.NewALARMSRow
        With row
            .id = eventtableid
            .status = status
            .starttime = time
            .stoptime = Nothing
            .device = devicetext
            .source = sourcetext
            .data = data
            .message = usermessage

            .contextbaseid = -1
            .eventsourceid = -1
            .eventid = ""
            .streamid = 0
            .imageid = ""
            .name1 = ""
            .name2 = ""
            .name3 = ""
            .systemid = 0
            .accept = ""
            eventgridtable.AddALARMSRow(row)
        End With

    End Sub
    Private Sub cleareventitems()
        Dim removelist As New List(Of ALARMSRow)
        ' An empty filter sorted by "starttime" returns every row, oldest first.
        Dim rows As ALARMSRow() = eventgridtable.Select("", "starttime")
        Dim removeitems As Integer = eventgridtable.Count - atslocal.eventcount
        ' The scan stops at UBound - 5, so the five newest rows are never removed, and with five
        ' or fewer rows nothing is removed. Only rows with an empty event id qualify, and the scan
        ' ends once the excess is reached. Example: a limit of 100 and 103 rows gives removeitems
        ' 3, so the three oldest id-less rows go. If fewer rows qualify, the table stays above the
        ' limit.
        For i = 0 To UBound(rows) - 5
            If rows(i).eventid = "" Then
                removelist.Add(rows(i))
            End If
            If removelist.Count = removeitems Then Exit For
        Next i
        For i = 0 To removelist.Count - 1
            eventgridtable.RemoveALARMSRow(removelist(i))
        Next i
    End Sub

    ''' <summary>
    ''' Produces the string parsedataaccept reads back; timestamp 100, user 7 and internal id 42
    ''' give "100|7|42".
    ''' </summary>
    Private Function getdataaccept(ByVal timestamp As Long, ByVal userid As Integer, ByVal userinternalid As Long) As String
        Return Converter.ToString(timestamp) & "|" & Converter.ToString(userid) & "|" & Converter.ToString(userinternalid)
    End Function

    ''' <summary>
    ''' Needs at least three pipe-separated fields; a shorter string makes the vals indexing throw.
    ''' </summary>
    Private Sub parsedataaccept(ByVal accept As String, ByRef timestamp As Long, ByRef userid As Integer, ByRef userinternalid As Long)
        Dim vals As String() = accept.Split("|"c)

        timestamp = Converter.ToLong(vals(0), True)
        userid = Converter.ToInteger(vals(1), True)
        userinternalid = Converter.ToLong(vals(2), True)
    End Sub


    ''' <summary>
    ''' A positive timestamp is read as a UTC Windows file time and shown in local time as "dd.MM
    ''' HH:mm:ss" plus four spaces. The username for the internal id is then appended if found. A
    ''' timestamp of 0 yields only the username, and an unknown id yields only the time or an empty
    ''' string.
    ''' </summary>
    Private Function getusertext(ByVal context As MasterAdminContext, ByVal timestamp As Long, ByVal internalid As Long) As String
        Dim finalstring As String = ""
        If timestamp > 0 Then
            Dim eventdate As Date = DateTime.FromFileTimeUtc(timestamp)
            eventdate = eventdate.ToLocalTime
            finalstring = eventdate.ToString("dd.MM HH:mm:ss") & "    "
        End If
        Dim rows As MainAdministratorDataSet.USERSRow() = context.admindataset.USERS.Select("internalid=" & Converter.ToString(internalid))
        If rows.Length > 0 Then
            finalstring &= rows(0).username
        End If
        Return finalstring
    End Function

End Class
