Imports atscommon

''' <summary>
''' Checks MasterAdminContext after LoginAs: watchdog and cluster timers, admin section rights, and
''' the lookup stores rebuilt from its datasets.
''' </summary>
Public Class ContextTests
    <Fact>
    Public Sub WatchdogsAndClusterTimersFireOnceEach()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim fired As New List(Of String)
        AddHandler context.WatchDog, Sub(c) fired.Add("admin")
        AddHandler context.Cluster, Sub(c, servercontext) fired.Add("cluster " & servercontext)
        AddHandler context.servers(1).WatchDog, Sub(c, servercontext) fired.Add("server " & servercontext)
        context.adminwatchdog.Interval = 10
        context.adminwatchdog.Enabled = True
        context.servers(1).serverwatchdog.Interval = 10
        context.servers(1).serverwatchdog.Enabled = True
        context.AddClusterTimer(4)
        ' Cluster timers are keyed by id, so adding 4 again while it exists throws
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() context.AddClusterTimer(4))
        context.clustertimers(4).Interval = 10
        context.clustertimers(4).Enabled = True
        ' After three firings, a further 300 ms adds none, so each timer fires once; timer 4 is
        ' then gone from clustertimers and can be added anew.
        Assert.True(Pump(Function() fired.Count = 3))
        Dim later As Date = Now.AddMilliseconds(300)
        Pump(Function() Now > later)
        Assert.Equal({"admin", "cluster 3", "server 1"}, fired.OrderBy(Function(f) f))
        Assert.False(context.clustertimers.ContainsKey(4))
        context.AddClusterTimer(4)
    End Sub

    <Fact>
    Public Sub AdminSectionsAreGrantedOnlyToAdministratorsByTheirFlag()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Assert.True(context.IsAdminSectionGranted(2))
        Assert.False(context.IsAdminSectionGranted(3))
        ' Setting adminsection to "101" refuses section 1, and the guard user, not an
        ' administrator, is refused section 0.
        context.adminsection = "101"
        Assert.False(context.IsAdminSectionGranted(1))
        Assert.False(LoginAs("guard", "guard").IsAdminSectionGranted(0))
    End Sub

    <Fact>
    Public Sub SourceAndCustomObjectStoresAreRebuiltFromTheData()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Assert.Equal(-65536, context.servers(0).eventsourcestore(1074266825))
        context.servers(0).serverdataset.EVENTSOURCES.Clear()
        context.servers(0).serverdataset.EVENTSOURCES.Rows.Add(9, 1)
        context.servers(0).serverdataset.EVENTSOURCES.Rows.Add(9, 2)
        ' RefreshSourceStore rebuilds from EVENTSOURCES: two rows keyed 9 leave a single entry for
        ' 9, holding 2.
        context.servers(0).RefreshSourceStore()
        Assert.Equal({9}, context.servers(0).eventsourcestore.Keys)
        Assert.Equal(2, context.servers(0).eventsourcestore(9))

        ' The admin store is keyed by external source id: two rows for object 5, element 7 leave
        ' one entry holding 2, and object 6, element 1 makes the second entry.
        context.admindataset.OBJECTELEMENTS.Rows.Add(5, 7, 1, 0)
        context.admindataset.OBJECTELEMENTS.Rows.Add(5, 7, 2, 0)
        context.admindataset.OBJECTELEMENTS.Rows.Add(6, 1, 3, 0)
        ' The custom object with id 3 is stored under key 503 with its user and colour.
        context.admindataset.CUSTOMOBJECT.Rows.Add(3, "guard", Color.Red.ToArgb)
        context.RefreshSourceStore()
        context.RefreshCustomObjectStore()
        Assert.Equal(2, context.eventsourcestore(CommonShared.GetExternalEventSource(5, 7)))
        Assert.Equal(2, context.eventsourcestore.Count)
        Assert.Equal({503}, context.customobjectstore.Keys)
        Assert.Equal("guard", context.customobjectstore(503).user)
        Assert.Equal(Color.Red.ToArgb, context.customobjectstore(503).color.ToArgb)
        context.admindataset.OBJECTELEMENTS.Clear()
        context.admindataset.CUSTOMOBJECT.Clear()
        ' After the tables are cleared, a refresh empties both stores, so each refresh replaces
        ' the previous content.
        context.RefreshSourceStore()
        context.RefreshCustomObjectStore()
        Assert.Empty(context.eventsourcestore)
        Assert.Empty(context.customobjectstore)
    End Sub
End Class
