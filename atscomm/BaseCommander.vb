Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' TCP link to a server that exchanges string arrays. A message is a 32-bit little-endian field
''' count, then per field a 32-bit little-endian byte length and its UTF-8 bytes; length -1 stands
''' for a Nothing field. Received messages and the loss of the link are raised through the
''' SynchronizationContext of the creating thread (the UI thread), or on the reader thread when
''' there was none.
''' </summary>
Public Class BaseCommander
    Private Const CONNECTTIMEOUT As Integer = 5000

    Private ReadOnly context As SynchronizationContext
    Private ReadOnly statelock As New Object
    Private ReadOnly writelock As New Object
    Private client As TcpClient
    Private stream As NetworkStream

    Public Event CommandReceived(ByVal sender As BaseCommander, ByVal command As String())
    ''' <summary>
    ''' Raised once when a connected link is lost, not after Disconnect.
    ''' </summary>
    Public Event Disconnected(ByVal sender As BaseCommander)

    Public Sub New()
        context = SynchronizationContext.Current
    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            SyncLock statelock
                Return client IsNot Nothing
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Drops any earlier link, then connects and starts the reader. False when the server cannot
    ''' be reached within five seconds.
    ''' </summary>
    Public Function Connect(ByVal address As String, ByVal port As Integer) As Boolean
        Disconnect()
        Dim newclient As New TcpClient
        Try
            If Not newclient.ConnectAsync(address, port).Wait(CONNECTTIMEOUT) Then
                newclient.Close()
                Return False
            End If
        Catch ex As Exception
            newclient.Close()
            Return False
        End Try
        SyncLock statelock
            client = newclient
            stream = newclient.GetStream
        End SyncLock
        Dim reader As New Thread(AddressOf readloop) With {.IsBackground = True, .Name = "BaseCommander"}
        reader.Start(newclient)
        Return True
    End Function

    Public Sub Disconnect()
        Dim oldclient As TcpClient
        SyncLock statelock
            oldclient = client
            client = Nothing
            stream = Nothing
        End SyncLock
        If oldclient IsNot Nothing Then closeclient(oldclient)
    End Sub

    ''' <summary>
    ''' Sends command as one message. The further arguments are taken in the callers' form; the
    ''' message carries only the fields. False when not connected or the write fails.
    ''' </summary>
    Public Function SendCommand(ByVal command As String(), ByVal channel As Short, ByVal requestid As Integer, ByVal waitreply As Boolean, ByVal timeout As Integer, ByVal userdata As Object) As Boolean
        Dim target As NetworkStream
        SyncLock statelock
            target = stream
        End SyncLock
        If target Is Nothing Then Return False
        Try
            SyncLock writelock
                WriteMessage(target, command)
            End SyncLock
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub WriteMessage(ByVal stream As Stream, ByVal fields As String())
        Dim buffer As New MemoryStream
        Using writer As New BinaryWriter(buffer)
            writer.Write(fields.Length)
            For Each field As String In fields
                If field Is Nothing Then
                    writer.Write(-1)
                Else
                    Dim bytes() As Byte = Encoding.UTF8.GetBytes(field)
                    writer.Write(bytes.Length)
                    writer.Write(bytes)
                End If
            Next
            writer.Flush()
            stream.Write(buffer.GetBuffer, 0, CInt(buffer.Length))
            stream.Flush()
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing at the end of the stream before a message; a message cut short throws
    ''' EndOfStreamException.
    ''' </summary>
    Public Shared Function ReadMessage(ByVal stream As Stream) As String()
        Dim header() As Byte = readexactly(stream, 4, True)
        If header Is Nothing Then Return Nothing
        Dim fields(toint32(header) - 1) As String
        For i As Integer = 0 To fields.Length - 1
            Dim length As Integer = toint32(readexactly(stream, 4, False))
            If length >= 0 Then fields(i) = Encoding.UTF8.GetString(readexactly(stream, length, False))
        Next
        Return fields
    End Function

    Private Shared Function readexactly(ByVal stream As Stream, ByVal count As Integer, ByVal allowend As Boolean) As Byte()
        Dim data(count - 1) As Byte
        Dim done As Integer
        Do While done < count
            Dim read As Integer = stream.Read(data, done, count - done)
            If read = 0 Then
                If allowend AndAlso done = 0 Then Return Nothing
                Throw New EndOfStreamException
            End If
            done += read
        Loop
        Return data
    End Function

    Private Shared Function toint32(ByVal data() As Byte) As Integer
        Return data(0) Or (CInt(data(1)) << 8) Or (CInt(data(2)) << 16) Or (CInt(data(3)) << 24)
    End Function

    Private Sub readloop(ByVal state As Object)
        Dim link As TcpClient = CType(state, TcpClient)
        Try
            Dim linkstream As NetworkStream = link.GetStream
            Do
                Dim fields() As String = ReadMessage(linkstream)
                If fields Is Nothing Then Exit Do
                raise(Sub() RaiseEvent CommandReceived(Me, fields))
            Loop
        Catch ex As Exception
            ' A closed or broken link ends reading the same way as the end of the stream.
        End Try
        Dim lost As Boolean
        SyncLock statelock
            If client Is link Then
                lost = True
                client = Nothing
                stream = Nothing
            End If
        End SyncLock
        closeclient(link)
        If lost Then raise(Sub() RaiseEvent Disconnected(Me))
    End Sub

    Private Sub raise(ByVal action As Action)
        If context Is Nothing Then
            action()
        Else
            context.Post(Sub(o) action(), Nothing)
        End If
    End Sub

    Private Shared Sub closeclient(ByVal link As TcpClient)
        Try
            link.Client.Shutdown(SocketShutdown.Both)
        Catch ex As Exception
        End Try
        link.Close()
    End Sub
End Class
