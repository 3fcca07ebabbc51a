Imports System.IO

Public Class PTZLockTests
    ''' <summary>
    ''' Runs test while the server stand-in's log (its standard output) is collected, and gives
    ''' the test a count of the noops one recording server logged for device 1 with a priority.
    ''' </summary>
    Private Shared Sub withlog(ByVal test As Action(Of Func(Of CameraServer, Integer, Integer)))
        ' Log lines may be written from other threads, so Console.Out is replaced with a
        ' synchronized wrapper. The counter locks the same wrapper so that reading the log does
        ' not overlap a write.
        Dim log As New StringWriter
        Dim writer As TextWriter = TextWriter.Synchronized(log)
        Dim original As TextWriter = Console.Out
        Console.SetOut(writer)
        Try
            test(Function(server, priority)
                     ' The count is the number of pieces Split makes, minus one. For example, a
                     ' log holding the line twice splits into three pieces, which gives 2.
                     Dim line As String = "recording server " & server.wanport & ": ptz noop 1 1 1001 " & priority & Environment.NewLine
                     SyncLock writer
                         Return Split(log.ToString, line).Length - 1
                     End SyncLock
                 End Function)
        Finally
            ' The real console is put back even when the test fails, so later tests do not write
            ' into this log.
            Console.SetOut(original)
        End Try
    End Sub

    <Fact>
    Public Sub ALockedDeviceGetsANoopAtOnceAndAgainEightSecondsLater()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        ' The lock store marks device 1 as held by the logged-in user, which AddDevice requires
        ' before it keeps the device.
        context.servers(0).ptzlockstore(1) = context.userinternalid2
        withlog(Sub(noops)
                    Dim start As Date = Now
                    context.autoptzlocks.AddDevice(0, 1, 10)
                    ' The first noop is expected at once. The second comes about eight seconds
                    ' later, and since Pump gives up after five seconds, two waits are chained to
                    ' cover that time.
                    Assert.True(Pump(Function() noops(context.servers(0), 10) = 1))
                    Assert.True(Pump(Function() noops(context.servers(0), 10) = 2) OrElse Pump(Function() noops(context.servers(0), 10) = 2))
                    Assert.InRange(Now.Subtract(start).TotalSeconds, 7.5, 10)
                    ' Closed inside withlog, so no noop arrives after the console is restored.
                    context.autoptzlocks.Close()
                End Sub)
    End Sub

    <Fact>
    Public Sub OnlyPermittedPtzDevicesLockedByThisUserAreKeptAndRevalidated()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim locks As AutoPTZLock = context.autoptzlocks
        ' Device 1 is held by another id, and device 2 is held by this user; neither is kept.
        context.servers(0).ptzlockstore(1) = 999
        context.servers(0).ptzlockstore(2) = context.userinternalid2
        context.servers(1).ptzlockstore(1) = context.userinternalid2
        locks.AddDevice(0, 1, 3)
        locks.AddDevice(0, 2, 3)
        Assert.False(locks.Contains(0, 1) OrElse locks.Contains(0, 2))
        context.servers(0).ptzlockstore(1) = context.userinternalid2
        ' With this restriction row on server 1, its device 1 is refused. Clearing the table
        ' afterwards brings back the default rights.
        context.servers(1).serverdataset.RESTRICTIONS.Rows.Add(1001L, 1, 2, "11111", 1, 1, 1, 0)
        locks.AddDevice(1, 1, 3)
        Assert.False(locks.Contains(1, 1))
        context.servers(1).serverdataset.RESTRICTIONS.Clear()
        withlog(Sub(noops)
                    locks.AddDevice(0, 1, 3)
                    Assert.True(Pump(Function() noops(context.servers(0), 3) = 1))
                    ' Revalidation resends the noop with the priority now read from security. For
                    ' server 0 device 1 the priority goes from the 3 given to AddDevice to 10.
                    locks.RevalidateAll()
                    locks.AddDevice(1, 1, 4)
                    Assert.True(Pump(Function() noops(context.servers(0), 10) = 1 AndAlso noops(context.servers(1), 4) = 1))
                End Sub)
        ' Devices on an offline server are dropped on revalidation, and RemoveDevice then reports
        ' False for them.
        context.servers(1).online = False
        locks.RevalidateAll()
        Assert.False(locks.Contains(1, 1))
        Assert.False(locks.RemoveDevice(1, 1))
        Assert.True(locks.Contains(0, 1))
        ' RemoveDevice with only a server index drops every device of that server. It returns True
        ' once and False when nothing is left.
        Assert.True(locks.RemoveDevice(0))
        Assert.False(locks.Contains(0, 1))
        Assert.False(locks.RemoveDevice(0))
        locks.Close()
    End Sub
End Class
