Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports atscomm

''' <summary>
''' Checks the communication library: culture-independent conversion, escaped splitting, tag
''' stripping, string encryption, message framing and a live TCP link through BaseCommander.
''' </summary>
Public Class AtscommTests
    <Fact>
    Public Sub ConverterRoundTripsIndependentOfCulture()
        ' Culture is per thread, so it is saved here and restored in Finally; German formats 1.5
        ' as "1,5", which these checks would catch.
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Assert.Equal("1.5", Converter.ToString(1.5))
            ' 0.1 + 0.2 is not exactly 0.3, so this passes only if ToString writes enough digits
            ' to rebuild the same double.
            Assert.Equal(0.1 + 0.2, Converter.ToDouble(Converter.ToString(0.1 + 0.2)))
            Assert.Equal(-12345678901L, Converter.ToLong(Converter.ToString(-12345678901L)))
            Assert.Equal(Short.MinValue, Converter.ToShort(Converter.ToString(Short.MinValue)))
            Assert.Equal(1234567, Converter.ToInteger(Converter.ToString(1234567), True))
            ' All seven fractional digits are kept, so a single tick survives the text form.
            Assert.Equal("2024-03-05T14:07:09.1234567", Converter.ToString(New Date(2024, 3, 5, 14, 7, 9).AddTicks(1234567)))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        ' failsafe gives 0 for text that is no number or out of range; without it parsing throws.
        Assert.Equal(0, Converter.ToInteger("x", True))
        Assert.Equal(0S, Converter.ToShort("70000", True))
        Assert.Equal(0.0, Converter.ToDouble(Nothing, True))
        ' With no failsafe argument, a comma decimal throws instead of yielding 0.
        Assert.Throws(Of FormatException)(Function() Converter.ToInteger("1,5"))
    End Sub

    <Fact>
    Public Sub SafeSplitKeepsEscapedSeparatorsAcrossLevels()
        ' Level 0 splits on "|" and level 1 on ";"; a trailing separator gives a trailing empty
        ' field, and empty input gives one empty field.
        Assert.Equal({"1", "a", ""}, StringHelper.SafeSplit(0, "1|a|"))
        Assert.Equal({"a|b", "c"}, StringHelper.SafeSplit(1, "a|b;c"))
        Assert.Equal({""}, StringHelper.SafeSplit(0, ""))
        ' Fields are escaped and joined by "|", then the item is escaped again and joined by ";";
        ' getting the fields back needs SafeSplit to remove one escaping level per call.
        Dim fields() As String = {"x|y", "p;q", "back\slash"}
        Dim item As String = String.Join("|", fields.Select(AddressOf escape))
        Dim list As String = escape(item) & ";" & escape("second")
        Dim items() As String = StringHelper.SafeSplit(1, list)
        Assert.Equal({item, "second"}, items)
        Assert.Equal(fields, StringHelper.SafeSplit(0, items(0)))
    End Sub

    ''' <summary>
    ''' The backslash goes first so the backslashes added for "|" and ";" are not doubled.
    ''' </summary>
    Private Shared Function escape(ByVal text As String) As String
        Return text.Replace("\", "\\").Replace("|", "\|").Replace(";", "\;")
    End Function

    <Fact>
    Public Sub SafeReplaceStripsTagFirstOrAll()
        ' The last argument removes every match instead of only the first, and the fourth ignores
        ' case, so "<x>" matches "<X>" only when it is True; Nothing as input gives "".
        Assert.Equal("ab", StringHelper.SafeReplace("<ateascomment>a<ateascomment>b", "<ateascomment>", "", False, True))
        Assert.Equal("a<X>b", StringHelper.SafeReplace("<x>a<X>b", "<x>", "", False, False))
        Assert.Equal("ab", StringHelper.SafeReplace("<x>a<X>b", "<x>", "", True, True))
        Assert.Equal("", StringHelper.SafeReplace(Nothing, "<x>", "", False, True))
    End Sub

    <Fact>
    Public Sub MainCryptDecryptsWithDefaultOrGivenKey()
        Dim key() As Byte = Enumerable.Range(1, 32).Select(Function(i) CByte(i)).ToArray
        Dim iv(15) As Byte
        ' Nothing for key and IV selects a built-in default; the two results differ, and each
        ' decrypts with the same choice, keeping the non-ASCII "ä".
        Dim withdefault As String = MainCrypt.EncryptStringToString("pässword", Nothing, Nothing)
        Dim withkey As String = MainCrypt.EncryptStringToString("pässword", key, iv)
        Assert.NotEqual(withdefault, withkey)
        Assert.Equal("pässword", MainCrypt.DecryptStringToString(withdefault, Nothing, Nothing))
        Assert.Equal("pässword", MainCrypt.DecryptStringToString(withkey, key, iv))
    End Sub

    <Fact>
    Public Sub MessageLayoutIsLengthPrefixedUtf8()
        ' The expected bytes pin the exact framing; Nothing is encoded apart from an empty string
        ' and reads back as Nothing.
        Dim buffer As New IO.MemoryStream
        BaseCommander.WriteMessage(buffer, {"ä", Nothing})
        Assert.Equal(New Byte() {2, 0, 0, 0, 2, 0, 0, 0, &HC3, &HA4, &HFF, &HFF, &HFF, &HFF}, buffer.ToArray)
        buffer.Position = 0
        Assert.Equal({"ä", Nothing}, BaseCommander.ReadMessage(buffer))
        ' A clean end of stream gives Nothing, but a message cut short, here after 6 bytes, throws
        ' EndOfStreamException.
        Assert.Null(BaseCommander.ReadMessage(buffer))
        buffer.SetLength(6)
        buffer.Position = 0
        Assert.Throws(Of IO.EndOfStreamException)(Function() BaseCommander.ReadMessage(buffer))
    End Sub

    <Fact>
    Public Sub BaseCommanderTalksToServerAndReportsLostLink()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim address As String = IPAddress.Loopback.ToString
        ' Events go through the context current at construction, here one that runs them inline.
        Dim context As New CountingContext
        Dim saved As SynchronizationContext = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(context)
        Dim commander As New BaseCommander
        SynchronizationContext.SetSynchronizationContext(saved)
        Dim received As New Concurrent.BlockingCollection(Of String())
        Dim lost As New ManualResetEventSlim
        AddHandler commander.CommandReceived, Sub(sender, command) received.Add(command)
        AddHandler commander.Disconnected, Sub(sender) lost.Set()
        Assert.False(commander.SendCommand({"ptz", "noop"}, 0S, 0, False, 0, Nothing))

        ' A deliberate Disconnect ends the link without the Disconnected event.
        Assert.True(commander.Connect(address, port))
        Using server As TcpClient = listener.AcceptTcpClient()
            Assert.True(commander.SendCommand({"user", "duallogout"}, 0S, 0, False, 0, Nothing))
            Assert.Equal({"user", "duallogout"}, BaseCommander.ReadMessage(server.GetStream))
            ' After Disconnect the server reads a clean end of stream, and the 300 ms wait shows
            ' that no Disconnected event came.
            commander.Disconnect()
            Assert.Null(BaseCommander.ReadMessage(server.GetStream))
        End Using
        Assert.False(commander.IsConnected)
        Assert.False(lost.Wait(300))

        ' Both directions, then the server drops the link.
        Assert.True(commander.Connect(address, port))
        Using server As TcpClient = listener.AcceptTcpClient()
            ' Nothing and the "|" and ";" characters pass unchanged, since the framing uses
            ' lengths, not escapes.
            Assert.True(commander.SendCommand({"eventex", "close", Nothing, "a|b;ü"}, 0S, 0, False, 0, Nothing))
            Assert.Equal({"eventex", "close", Nothing, "a|b;ü"}, BaseCommander.ReadMessage(server.GetStream))
            BaseCommander.WriteMessage(server.GetStream, {"event", ""})
            BaseCommander.WriteMessage(server.GetStream, {"second"})
            Dim command() As String = Nothing
            ' The handler queues each received command, and the test waits up to 5 seconds for
            ' each one.
            Assert.True(received.TryTake(command, 5000))
            Assert.Equal({"event", ""}, command)
            Assert.True(received.TryTake(command, 5000))
            Assert.Equal({"second"}, command)
        End Using
        ' Closing the server side raises Disconnected; the 3 posts are the two CommandReceived
        ' events plus that one, so the deliberate Disconnect posted none.
        Assert.True(lost.Wait(5000))
        Assert.Equal(3, context.posts)
        Assert.False(commander.IsConnected)
        Assert.False(commander.SendCommand({"ptz", "noop"}, 0S, 0, False, 0, Nothing))

        listener.Stop()
        Assert.False(commander.Connect(address, port))
    End Sub

    Private Class CountingContext
        Inherits SynchronizationContext
        Public posts As Integer

        Public Overrides Sub Post(ByVal callback As SendOrPostCallback, ByVal state As Object)
            ' Interlocked, because Post may run on a thread other than the one reading posts.
            Interlocked.Increment(posts)
            callback(state)
        End Sub
    End Class
End Class
