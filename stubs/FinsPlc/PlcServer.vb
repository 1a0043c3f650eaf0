''' <summary>
''' Stand-in for an OMRON PLC, a device that can't be had here: a FINS/TCP server on loopback that
''' answers the node address handshake and serves memory area reads and writes of words against its
''' own DM, CIO and EM memory (32768 words each, all 0 at start). A read or write past the end, an
''' unknown area or any other command gets an error end code. Each write it takes is printed.
''' </summary>
Public Class PlcServer

    Private Const Words As Integer = 32768
    Private Const ServerNode As Byte = 1

    Private ReadOnly Memory As New Dictionary(Of Byte, Short()) From {
        {&H82, New Short(Words - 1) {}}, {&HB0, New Short(Words - 1) {}}, {&HA0, New Short(Words - 1) {}}}
    Private ReadOnly AreaName As New Dictionary(Of Byte, String) From {{&H82, "DM"}, {&HB0, "CIO"}, {&HA0, "EM"}}
    Private Listener As TcpListener
    Private NextNode As Integer = 10

    ''' <summary>
    ''' Listens on 127.0.0.1:Port (0: a free port) and returns the port taken.
    ''' </summary>
    Public Function Start(ByVal Port As Integer) As Integer
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim Acceptor As New Thread(AddressOf Accept)
        Acceptor.IsBackground = True
        Acceptor.Start()
        Return CType(Listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Public Sub [Stop]()
        Listener.Stop()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                Dim Worker As New Thread(Sub() Serve(Client))
                Worker.IsBackground = True
                Worker.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Answers one connection's FINS/TCP frames until it closes or sends an unknown TCP command.
    ''' </summary>
    Private Sub Serve(ByVal Client As TcpClient)
        Using Client
            Dim Stream As NetworkStream = Client.GetStream()
            Dim ClientNode As Byte
            Try
                Do
                    Dim Header() As Byte = Receive(Stream, 16)
                    If Header Is Nothing OrElse Text.Encoding.ASCII.GetString(Header, 0, 4) <> "FINS" Then Exit Do
                    Dim Payload() As Byte = Receive(Stream, IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Header, 4)) - 8)
                    If Payload Is Nothing Then Exit Do
                    Select Case IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Header, 8))
                        Case 0
                            ClientNode = If(Payload.Length >= 4 AndAlso Payload(3) <> 0, Payload(3), CByte(Interlocked.Increment(NextNode) And &HFF))
                            Send(Stream, 1, New Byte() {0, 0, 0, ClientNode, 0, 0, 0, ServerNode})
                        Case 2
                            Send(Stream, 2, Answer(Payload))
                        Case Else
                            Exit Do
                    End Select
                Loop
            Catch ex As IO.IOException
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The FINS response to one FINS command frame: the header turned round, the command code, the
    ''' end code and, for a read, the words.
    ''' </summary>
    Private Function Answer(ByVal Frame() As Byte) As Byte()
        Dim Reply As New List(Of Byte) From {&HC0, 0, 2, Frame(6), Frame(7), Frame(8), Frame(3), Frame(4), Frame(5), Frame(9), Frame(10), Frame(11)}
        Dim EndCode As Integer = 0
        Dim Code As Integer = CInt(Frame(10)) << 8 Or Frame(11)
        Dim Area() As Short = Nothing
        Dim Address, Count As Integer
        If Frame.Length < 18 OrElse (Code <> &H101 AndAlso Code <> &H102) Then
            EndCode = &H401         ' undefined command
        ElseIf Not Memory.TryGetValue(Frame(12), Area) Then
            EndCode = &H1101        ' no such area
        Else
            Address = CInt(Frame(13)) << 8 Or Frame(14)
            Count = CInt(Frame(16)) << 8 Or Frame(17)
            If Address + Count > Words OrElse (Code = &H102 AndAlso Frame.Length < 18 + 2 * Count) Then EndCode = &H1103
        End If
        Reply.Add(CByte(EndCode >> 8))
        Reply.Add(CByte(EndCode And &HFF))
        If EndCode <> 0 Then Return Reply.ToArray()
        SyncLock Memory
            For i As Integer = 0 To Count - 1
                If Code = &H101 Then
                    Reply.Add(CByte((Area(Address + i) >> 8) And &HFF))
                    Reply.Add(CByte(Area(Address + i) And &HFF))
                Else
                    Area(Address + i) = BitConverter.ToInt16(New Byte() {Frame(19 + 2 * i), Frame(18 + 2 * i)}, 0)
                End If
            Next
        End SyncLock
        If Code = &H102 Then
            Console.WriteLine("Write " & AreaName(Frame(12)) & " " & Address & ": " & String.Join(" ", Area.Skip(Address).Take(Count)))
        End If
        Return Reply.ToArray()
    End Function

    Private Shared Sub Send(ByVal Stream As NetworkStream, ByVal TcpCommand As Integer, ByVal Payload() As Byte)
        Dim Frame(15 + Payload.Length) As Byte
        Text.Encoding.ASCII.GetBytes("FINS").CopyTo(Frame, 0)
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(8 + Payload.Length)).CopyTo(Frame, 4)
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(TcpCommand)).CopyTo(Frame, 8)
        Payload.CopyTo(Frame, 16)
        Stream.Write(Frame, 0, Frame.Length)
    End Sub

    ''' <summary>
    ''' Reads exactly Length bytes, or returns Nothing when the connection closes first.
    ''' </summary>
    Private Shared Function Receive(ByVal Stream As NetworkStream, ByVal Length As Integer) As Byte()
        If Length < 0 Then Return Nothing
        Dim Buffer(Length - 1) As Byte
        Dim Done As Integer
        While Done < Length
            Dim n As Integer = Stream.Read(Buffer, Done, Length - Done)
            If n = 0 Then Return Nothing
            Done += n
        End While
        Return Buffer
    End Function

End Class
