''' <summary>
''' Stand-in for the OMRON_FINSTCP library, which can't be had here: a FINS/TCP client with only the
''' members the program calls. Link makes the TCP connection and the node address handshake; Read
''' and Write are FINS memory area reads and writes of words. Each returns 0 on a normal end and
''' nonzero on any socket or PLC error.
''' </summary>
Public Class FINSTCP

    ''' <summary>
    ''' Word areas, numbered as the program's Data Area list plus 1.
    ''' </summary>
    Public Enum PlcMemory
        DM = 1
        CIO = 2
        EM = 3
    End Enum

    Private Client As Socket
    Private ClientNode, ServerNode As Byte
    Private Sid As Byte

    ''' <summary>
    ''' Connects from LocalIP:LocalPort (port 0: any) to RemoteIP:RemotePort and asks for node
    ''' addresses. The two last strings carry nothing.
    ''' </summary>
    Public Function Link(ByVal LocalIP As String, ByVal LocalPort As Integer, ByVal RemoteIP As String, _
                         ByVal RemotePort As Integer, ByVal Reserve1 As String, ByVal Reserve2 As String) As Short
        Close()
        Try
            Client = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Client.ReceiveTimeout = 2000
            Client.SendTimeout = 2000
            Client.Bind(New IPEndPoint(IPAddress.Parse(LocalIP), LocalPort))
            Client.Connect(New IPEndPoint(IPAddress.Parse(RemoteIP), RemotePort))
            Dim Answer() As Byte = Exchange(0, New Byte() {0, 0, 0, 0})
            If Answer Is Nothing OrElse Answer.Length < 8 Then
                Close()
                Return 1
            End If
            ClientNode = Answer(3)
            ServerNode = Answer(7)
            Return 0
        Catch ex As Exception
            Close()
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Reads Count words from Address of Area into Data(0 … Count-1).
    ''' </summary>
    Public Function Read(ByVal Area As PlcMemory, ByVal Address As Short, ByVal Count As Short, ByVal Data() As Short) As Short
        Dim Answer() As Byte = Command(&H101, Area, Address, Count, Nothing)
        If Answer Is Nothing OrElse Answer.Length < 2 * Count Then Return 1
        For i As Integer = 0 To Count - 1
            Data(i) = BitConverter.ToInt16(New Byte() {Answer(2 * i + 1), Answer(2 * i)}, 0)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Writes Data(0 … Count-1) to Count words from Address of Area.
    ''' </summary>
    Public Function Write(ByVal Area As PlcMemory, ByVal Address As Short, ByVal Count As Short, ByVal Data() As Short) As Short
        Return If(Command(&H102, Area, Address, Count, Data) Is Nothing, CShort(1), CShort(0))
    End Function

    ''' <summary>
    ''' Closes the connection; harmless when not linked.
    ''' </summary>
    Public Sub Close()
        If Client IsNot Nothing Then Client.Close()
        Client = Nothing
    End Sub

    ''' <summary>
    ''' Sends one FINS memory area command and returns the words of a normal response (empty for a
    ''' write), or Nothing on a socket error or an end code other than 0000.
    ''' </summary>
    Private Function Command(ByVal Code As Integer, ByVal Area As PlcMemory, ByVal Address As Short, _
                             ByVal Count As Short, ByVal Data() As Short) As Byte()
        If Client Is Nothing Then Return Nothing
        Dim AreaCode() As Byte = {0, &H82, &HB0, &HA0}
        Dim Words As Integer = If(Data Is Nothing, 0, Count)
        Dim Frame(17 + 2 * Words) As Byte
        Sid = CByte((Sid + 1) And &HFF)
        Frame(0) = &H80
        Frame(2) = 2
        Frame(4) = ServerNode
        Frame(7) = ClientNode
        Frame(9) = Sid
        Frame(10) = CByte(Code >> 8)
        Frame(11) = CByte(Code And &HFF)
        Frame(12) = AreaCode(Area)
        Frame(13) = CByte((Address >> 8) And &HFF)
        Frame(14) = CByte(Address And &HFF)
        Frame(16) = CByte((Count >> 8) And &HFF)
        Frame(17) = CByte(Count And &HFF)
        For i As Integer = 0 To Words - 1
            Frame(18 + 2 * i) = CByte((Data(i) >> 8) And &HFF)
            Frame(19 + 2 * i) = CByte(Data(i) And &HFF)
        Next
        Try
            Dim Answer() As Byte = Exchange(2, Frame)
            If Answer Is Nothing OrElse Answer.Length < 14 OrElse Answer(0) <> &HC0 OrElse Answer(9) <> Sid _
                OrElse Answer(12) <> 0 OrElse Answer(13) <> 0 Then Return Nothing
            Dim Result(Answer.Length - 15) As Byte
            Array.Copy(Answer, 14, Result, 0, Result.Length)
            Return Result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a FINS/TCP frame ("FINS", length, command, error code, payload) and returns the
    ''' payload of the answer, or Nothing when the answer carries an error code.
    ''' </summary>
    Private Function Exchange(ByVal TcpCommand As Integer, ByVal Payload() As Byte) As Byte()
        Dim Frame(15 + Payload.Length) As Byte
        Text.Encoding.ASCII.GetBytes("FINS").CopyTo(Frame, 0)
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(8 + Payload.Length)).CopyTo(Frame, 4)
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(TcpCommand)).CopyTo(Frame, 8)
        Payload.CopyTo(Frame, 16)
        Client.Send(Frame)
        Dim Header() As Byte = Receive(16)
        If Text.Encoding.ASCII.GetString(Header, 0, 4) <> "FINS" OrElse IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Header, 12)) <> 0 Then Return Nothing
        Return Receive(IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Header, 4)) - 8)
    End Function

    Private Function Receive(ByVal Length As Integer) As Byte()
        Dim Buffer(Length - 1) As Byte
        Dim Done As Integer
        While Done < Length
            Dim n As Integer = Client.Receive(Buffer, Done, Length - Done, SocketFlags.None)
            If n = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
            Done += n
        End While
        Return Buffer
    End Function

End Class
