''' <summary>
''' Abstract transport for talking to a reader over TCP or a serial port, with received bytes
''' delivered to callers through the DataRx event. Each subclass overrides only its own connect
''' method plus Send, Disconnect and IsConnected; calling the other connect method reaches the base
''' version and throws NotImplementedException. EthernetConnection waits up to one second to connect
''' and then keeps a chain of asynchronous receives going, each posted from the previous one's
''' callback. SerialConnection opens the port and reads it both from the DataReceived event and from
''' a background thread, so DataRx is raised off the calling thread. A connect method must succeed
''' before Send is used.
''' </summary>
Public MustInherit Class ReaderCommunication
    ''' <summary>
    ''' Count is the number of valid bytes; the Ethernet path passes its whole receive buffer, so
    ''' handlers must use Count rather than Data.Length.
    ''' </summary>
    Public Delegate Sub DataRxDelegate(ByVal Data() As Byte, ByVal Count As Integer)
    Public Event DataRx As DataRxDelegate
    Public MustOverride Sub Disconnect()
    Public MustOverride Function Send(ByVal buffer() As Byte, ByVal Size As Integer) As Boolean
    Public MustOverride ReadOnly Property IsConnected As Boolean
    Public Overridable Sub ConnectSerial(ComPort As String, Optional BaudRate As Integer = 115200, Optional parity As IO.Ports.Parity = IO.Ports.Parity.None, Optional dataBits As Integer = 8, Optional stopBits As IO.Ports.StopBits = IO.Ports.StopBits.One)
        Throw New NotImplementedException("Not supported in this class")
    End Sub
    Public Overridable Sub ConnectEthernet(IPAddress As String, Optional Port As Integer = 4000)
        Throw New NotImplementedException("Not supported in this class")
    End Sub
    ''' <summary>
    ''' Subclasses raise DataRx only through this method.
    ''' </summary>
    Protected Overridable Sub OnDataRx(Data() As Byte, Count As Integer)
        RaiseEvent DataRx(Data, Count)
    End Sub
End Class

Public Class EthernetConnection
    Inherits ReaderCommunication

    ''' <summary>
    ''' Milliseconds, used for the socket send and receive timeouts and for the connect wait.
    ''' </summary>
    Const TCP_SERVER_TIMEOUT = 1000
    Dim ClientSocket As Net.Sockets.Socket

    Public Sub New()
        ' A socket exists from construction, so IsConnected and Send have an object before any
        ' connect; ConnectEthernet replaces it.
        ClientSocket = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
        ClientSocket.ReceiveTimeout = TCP_SERVER_TIMEOUT
        ClientSocket.SendTimeout = TCP_SERVER_TIMEOUT
    End Sub
    Public Overrides Sub ConnectEthernet(IPAddress As String, Optional Port As Integer = 4000)
        Dim Buffer As New StateObject

        Try
            ' A fresh socket is made on each attempt because a closed socket cannot be reopened.
            ClientSocket = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            ClientSocket.ReceiveTimeout = TCP_SERVER_TIMEOUT
            ClientSocket.SendTimeout = TCP_SERVER_TIMEOUT
            ' Disables Nagle batching so short commands go out at once.
            ClientSocket.NoDelay = True
            ' Waits at most 1000 ms for the connect; on timeout the socket is closed and
            ' IsConnected reports False, otherwise the first receive starts the read loop with a
            ' StateObject as its state.
            If ClientSocket.BeginConnect(IPAddress, Port, Nothing, Nothing).AsyncWaitHandle.WaitOne(TCP_SERVER_TIMEOUT, False) Then
                ClientSocket.BeginReceive(Buffer.Buffer, 0, StateObject.BufferSize, Net.Sockets.SocketFlags.None, AddressOf StreamSocket_Read, Buffer)
            Else
                ClientSocket.Close()
            End If
        Catch ex As Net.Sockets.SocketException
            Dim socketError As Net.Sockets.SocketException = ex
            Const WSAECONNREFUSED As Integer = 10061
            If socketError.ErrorCode = WSAECONNREFUSED Then
                ' let the connect timer run again
            Else
                ' Could raise an event here
            End If
        Catch ex As Exception
            ' Other failures, such as an unparsable address, close the socket.
            ClientSocket.Close()
        End Try
    End Sub
    Public Overrides Sub Disconnect()
        Try
            ClientSocket.Shutdown(Net.Sockets.SocketShutdown.Both)
            ClientSocket.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Function Send(buffer() As Byte, Size As Integer) As Boolean
        Dim result As Boolean = False
        ' A blocking send limited by SendTimeout; it returns True only when every one of Size
        ' bytes was accepted, and a SocketException is not caught here.
        If (ClientSocket.Send(buffer, Size, Net.Sockets.SocketFlags.None) = Size) Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    Private Sub StreamSocket_Read(ios As IAsyncResult)
        Try
            If ClientSocket.Connected Then
                Dim Buffer As StateObject = CType(ios.AsyncState, StateObject)
                Dim Error_Renamed As Net.Sockets.SocketError
                ' This overload reports socket errors through Error_Renamed instead of throwing.
                Dim Size As Integer = ClientSocket.EndReceive(ios, Error_Renamed)
                ' A zero-byte receive means the peer closed; no further receive is posted, so
                ' DataRx stops.
                If Size > 0 And Error_Renamed = Net.Sockets.SocketError.Success Then
                    OnDataRx(Buffer.Buffer, Size)
                    ' Reset buffer
                    Buffer.Buffer = New Byte(StateObject.BufferSize) {}
                    ' The new array is allocated before re-arming, so a handler that kept the
                    ' previous array is not overwritten by the next receive.
                    ClientSocket.BeginReceive(Buffer.Buffer, 0, StateObject.BufferSize, Net.Sockets.SocketFlags.None, AddressOf StreamSocket_Read, Buffer)
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("exception on reading Socket : " & ex.ToString)
        End Try
    End Sub

    Private Class StateObject
        ''' <summary>
        ''' New Byte(BufferSize) holds 8192 elements, while each receive asks for at most 8191.
        ''' </summary>
        Public Const BufferSize As Integer = 8191
        ' Receive buffer.
        Public Buffer() As Byte = New Byte(BufferSize) {}
        Public workSocket As System.Net.Sockets.Socket = Nothing
    End Class

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            If ClientSocket Is Nothing Then Return False
            Return ClientSocket.Connected
        End Get
    End Property
End Class

Public Class SerialConnection
    Inherits ReaderCommunication

    Const WRITE_TIMEOUT = 1000
    Const READ_TIMEOUT = 2500

    Dim SerialPort As IO.Ports.SerialPort

    Public Sub New()
        ' Placeholder settings; ConnectSerial overwrites each one before Open.
        SerialPort = New IO.Ports.SerialPort("COM1", 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
        SerialPort.Handshake = IO.Ports.Handshake.None
        ' Also bounds BaseStream.Read in ReadPort, so an idle port times out every 2500 ms and
        ' that loop retries.
        SerialPort.ReadTimeout = READ_TIMEOUT
        SerialPort.WriteTimeout = WRITE_TIMEOUT
    End Sub
    Public Overrides Sub ConnectSerial(ComPort As String, Optional BaudRate As Integer = 115200, Optional parity As System.IO.Ports.Parity = System.IO.Ports.Parity.None, Optional dataBits As Integer = 8, Optional stopBits As System.IO.Ports.StopBits = System.IO.Ports.StopBits.One)
        Try
            SerialPort.PortName = ComPort
            SerialPort.BaudRate = BaudRate
            SerialPort.Parity = parity
            SerialPort.DataBits = dataBits
            SerialPort.StopBits = stopBits
            ' Open throws if the port is missing or in use; the catch then closes it and
            ' IsConnected stays False.
            SerialPort.Open()
            AddHandler SerialPort.DataReceived, AddressOf SerialPort1_DataReceived
            ' Mono never raises DataReceived, so the port is also read on a thread of its own.
            Dim Reader As New Threading.Thread(AddressOf ReadPort) With {.IsBackground = True}
            Reader.Start()
        Catch ex As Exception
            SerialPort.Close()
        End Try
    End Sub
    Public Overrides Sub Disconnect()
        Try
            SerialPort.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Function Send(buffer() As Byte, Size As Integer) As Boolean
        Try
            ' Drops unread input so a reply to this write is not mixed with earlier bytes.
            SerialPort.DiscardInBuffer()
            SerialPort.DiscardInBuffer()
            SerialPort.Write(buffer, 0, Size)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Hands on whatever arrives while the port is open; a read that times out is tried again.
    ''' </summary>
    Private Sub ReadPort()
        ' Reused across reads; Take copies exactly Qty bytes so each handler gets its own array,
        ' e.g. a 12-byte read yields a 12-element array.
        Dim Data(1023) As Byte
        While SerialPort.IsOpen
            Try
                Dim Qty As Integer = SerialPort.BaseStream.Read(Data, 0, Data.Length)
                If Qty > 0 Then OnDataRx(Data.Take(Qty).ToArray(), Qty)
            Catch ex As TimeoutException
            Catch ex As Exception
                ' Any other failure, such as the port being closed by Disconnect, ends the thread.
                Exit While
            End Try
        End While
    End Sub

    Private Sub SerialPort1_DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs)
        Dim Data() As Byte
        Dim Qty As Integer

        Try
            ' Reads the amount of data available in the buffer and read all
            Qty = SerialPort.BytesToRead
            ' BytesToRead is a snapshot, so the array is sized to exactly the bytes present at
            ' that moment.
            If Qty > 0 Then
                ReDim Data(Qty - 1)
                SerialPort.Read(Data, 0, Qty)
                OnDataRx(Data, Qty)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            If SerialPort Is Nothing Then Return False
            Return SerialPort.IsOpen
        End Get
    End Property
End Class
