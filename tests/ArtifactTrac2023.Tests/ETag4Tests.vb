Imports System.IO
Imports ReaderSimulator

''' <summary>
''' The rules of the desk reader's frames, with the test as the reader at the far end of a
''' pseudo-terminal pair.
''' </summary>
Public Class ETag4Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so every test gets its own pty pair,
    ''' line and reader.
    ''' </summary>
    Private ReadOnly Pty As PtyPair
    Private ReadOnly Line As FileStream
    Private ReadOnly Reader As New eTag4
    Private ReadOnly HostEnd As String = Path.Combine(TestEnvironment.Root, "etag4-host")
    Private ReadOnly TestEnd As String = Path.Combine(TestEnvironment.Root, "etag4-test")

    Public Sub New()
        TestEnvironment.Prepare()
        Pty = New PtyPair(HostEnd, TestEnd)
        ' A buffer size of 1 turns off FileStream buffering, so each Write reaches the pty at once
        ' and each Read returns what has arrived so far.
        Line = New FileStream(TestEnd, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        ' The code under test opens the host end, while the test plays the reader on the other
        ' end.
        Reader.ConnectSerial(HostEnd)
        Assert.True(Reader.IsConnected)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The reader is disconnected before its pty goes away, so it never reads from a closed
        ' port.
        Reader.Disconnect()
        Line.Dispose()
        Pty.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the host's call while the test reads its request and sends the reply in the given parts.
    ''' </summary>
    Private Function Exchange(Of T)(ByVal HostCall As Func(Of T), ByRef Request As String, ByVal ParamArray ReplyParts As Byte()()) As T
        ' The host call blocks until a reply arrives, and only this thread sends replies, so the
        ' call runs on a pool thread.
        Dim Host As Task(Of T) = Task.Run(HostCall)
        Dim Buffer(255) As Byte
        Dim Got As Integer = Line.Read(Buffer, 0, 3)
        ' Byte 1 of a frame is its length. The loop reads the 3-byte header, then reads until Got
        ' reaches that length. For the request 0108001080EB728D it reads 3 bytes, then the
        ' remaining 5. Math.Max keeps every read at least 1 byte.
        While Got < 3 OrElse Got < Buffer(1)
            Got += Line.Read(Buffer, Got, Math.Max(1, If(Got < 3, 3, Buffer(1)) - Got))
        End While
        Request = SimulatedTag.Hex(Buffer.Take(Got))
        For Each Part As Byte() In ReplyParts
            Line.Write(Part, 0, Part.Length)
            Line.Flush()
            ' The pause between parts makes each part arrive in a read of its own on the host
            ' side.
            Threading.Thread.Sleep(100)
        Next
        ' A bounded wait, so a host that never sees a full reply fails the test instead of hanging
        ' it.
        Assert.True(Host.Wait(5000), "the host did not finish")
        Return Host.Result
    End Function

    <Fact>
    Public Sub RequestFrameAndAReplySplitOverTwoReads()
        ' The reader information reply is built as a frame and sent in two pieces: its first 5
        ' bytes, then the rest.
        Dim Reply As Byte() = ETag4Reader.Frame(0, &HEB, Text.Encoding.ASCII.GetBytes("SN123456").Concat(New Byte() {&H34, &H12, &H36, &H1}).ToArray())
        Dim Request As String = Nothing
        Assert.True(Exchange(Function() Reader.UpdateReaderInformation(), Request, Reply.Take(5).ToArray(), Reply.Skip(5).ToArray()))

        ' STX, length 8, device 10, flags 80, EB, then the XOR of the bytes and its inverse.
        Assert.Equal("0108001080EB728D", Request)
        Assert.Equal("SN123456", Reader.SerialNumber)
    End Sub

    <Fact>
    Public Sub TwoFramesInOneReadAreBothHandled()
        ' A late inventory reply arrives in the same read as the reply to reader information.
        Dim Late As Byte() = ETag4Reader.Frame(0, &H1, {0, 0})
        Dim Reply As Byte() = ETag4Reader.Frame(0, &HEB, Text.Encoding.ASCII.GetBytes("SN654321").Concat(New Byte() {&H34, &H12, &H36, &H1}).ToArray())
        Dim Request As String = Nothing
        ' Both frames go out in a single write, so the host must split them itself and not drop
        ' the second.
        Assert.True(Exchange(Function() Reader.UpdateReaderInformation(), Request, Late.Concat(Reply).ToArray()))
        Assert.Equal("SN654321", Reader.SerialNumber)
    End Sub

    <Fact>
    Public Sub InventoryUidOrderAndText()
        Dim Tags As New List(Of eTag4.ISOTransponderData)
        Dim Request As String = Nothing
        ' The reply data starts 0, 1, followed by eight UID bytes in reverse order; the assertions
        ' below expect them turned around into E0 04 01 50 00 A1 B2 C3.
        Dim Reply As Byte() = ETag4Reader.Frame(0, &H1, New Byte() {0, 1, &HC3, &HB2, &HA1, &H0, &H50, &H1, &H4, &HE0})
        Assert.True(Exchange(Function() Reader.ISOInventory(Tags), Request, Reply))

        Assert.Equal("01090010830100", Request.Substring(0, 14))
        Assert.Equal(New Byte() {&HE0, &H4, &H1, &H50, &H0, &HA1, &HB2, &HC3}, Tags.Single.UID)
        Assert.Equal("E004015000A1B2C3", Tags.Single.ToString)
    End Sub

    <Fact>
    Public Sub SetReaderModeTakesTheSetupReply()
        Dim Request As String = Nothing
        ' The setup reply to command ED carries no error code, so LastStatusCode ends at 0.
        Assert.True(Exchange(Function() Reader.SetReaderMode(eTag4.ReaderMode1.RSSI, eTag4.ReaderWiegandMode2.ReaderSetting), Request, ETag4Reader.Frame(0, &HED, {&H13, &H5, 0, 0, 0})))
        Assert.Equal(0, Reader.LastStatusCode)
    End Sub

    <Fact>
    Public Sub AnErrorFrameFailsTheCommandWithItsCode()
        Dim Data() As Byte = Nothing
        Dim Request As String = Nothing
        Dim Uid As Byte() = {&HE0, &H4, &H1, &H50, &H0, &HA1, &HB2, &HC3}
        ' A reply frame built with 1 instead of 0 in its first argument, whose data is the single
        ' byte 0F, makes the read return False. It also leaves 0F, which is 15, in LastStatusCode.
        Assert.False(Exchange(Function() Reader.ISOReadMultipleBlocks(0, 32, Data, Uid), Request, ETag4Reader.Frame(1, &H23, {&HF})))

        ' Flags 93: addressed, with the UID least significant byte first.
        Assert.Equal("011200109323C3B2A100500104E00020", Request.Substring(0, 32))
        Assert.Equal(15, Reader.LastStatusCode)
    End Sub
End Class
