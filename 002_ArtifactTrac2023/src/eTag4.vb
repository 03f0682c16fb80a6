' Drives an RFID reader over a serial link with a request/reply protocol. Each public command
' method checks the connection, creates fresh wait events for its expected reply and for an error
' reply, sends a framed packet through SendFrame, and blocks in WaitHandle.WaitAny. Incoming bytes
' reach DataReceived, which rebuilds frames across chunks using cmdbuf and passes each one to
' HandlePacket, which stores the packet on the matching event and sets it. The command method then
' decodes the reply into properties, ByRef results or the nested data types, and records the
' outcome in LastStatus and tagRespFlag for LastStatusMessage. Commands must run one at a time,
' because the reply events, status fields and partial-frame buffer are shared instance fields.
Imports System.Text
Imports System.Threading
Imports System.IO.Ports

Partial Public Class eTag4
    Implements IDisposable
    ''' <summary>
    ''' Start byte of every frame. SendFrame writes it first. DataReceived drops a chunk whose first
    ''' byte differs, and stops parsing at the first position where a frame should start but this
    ''' byte is not there.
    ''' </summary>
    Private Const STX As Byte = &H1
    ''' <summary>
    ''' Timeouts in milliseconds passed to WaitAny. Most commands wait waitForResp; only
    ''' ISOInventory uses the longer waitForInvList.
    ''' </summary>
    Private waitForResp As Integer = 1000
    Private waitForInvList As Integer = 2500
    Private ups As ReaderCommunication
    ''' <summary>
    ''' Tail of a frame that arrived incomplete. DataReceived puts it in front of the next chunk,
    ''' and ConnectSerial clears it so bytes from an earlier link are not joined to new ones.
    ''' </summary>
    Private cmdbuf() As Byte
    ''' <summary>
    ''' Outcome of the most recent command. It is 0 on success, or a negative local code: -1 send
    ''' failed, -2 no reply in time, -4 reply data of the wrong length. It can also be the first
    ''' data byte of an error reply, or the status byte of a write reply.
    ''' </summary>
    Private LastStatus As Integer = 0
    Private serNo As String
    Private ReaderVer As String
    Private RdType As ReaderType
    Private fmwver As String
    Private _ProductID As UInt16
    ''' <summary>
    ''' Flags byte of the last reply, kept so ErrorMessages can tell whether a positive LastStatus
    ''' came from a tag-side or a reader-side error.
    ''' </summary>
    Private tagRespFlag As ResponseFlag
    Private DefaultBaud As Integer = 38400

    ''' <summary>
    ''' One event wrapper per reply kind. Each command replaces its own pair (its reply event plus
    ''' errorRespEvent) right before sending, and HandlePacket fills whichever one the reply's flags
    ''' and command byte select. setupEvent serves ReaderSetup and SetReaderMode replies alike.
    ''' </summary>
    Private errorRespEvent As TalvoriaManualResetEvent
    Private versionEvent As TalvoriaManualResetEvent
    Private readerInfoEvent As TalvoriaManualResetEvent
    Private antennaEvent As TalvoriaManualResetEvent
    Private setupEvent As TalvoriaManualResetEvent
    Private readerModeEvent As TalvoriaManualResetEvent
    Private audioEvent As TalvoriaManualResetEvent
    Private ledEvent As TalvoriaManualResetEvent
    Private inventoryEvent As TalvoriaManualResetEvent
    Private readMultiEvent As TalvoriaManualResetEvent
    Private writeMultiEvent As TalvoriaManualResetEvent
    Private tagInfoEvent As TalvoriaManualResetEvent

    Private Const MAX_BUFFER_SIZE As Integer = 1008
    ''' <summary>
    ''' Named status values. The command methods write the same numbers as literals. ErrorMessages
    ''' also knows -4, used when a reply's data length is not what the command expects.
    ''' </summary>
    Private Const STATUS_OK As Integer = 0
    Private Const STATUS_WRITE_FAILED As Integer = -1
    Private Const STATUS_BAD_RESPONSE As Integer = -2
    Private Const STATUS_NOT_CONNECTED As Integer = -3

    Dim disposedValue As Boolean = False ' To detect redundant calls

    ''' <summary>
    ''' Turns a status code into text that starts with a colon. Zero and the local negative codes
    ''' have fixed text. Positive codes are read through tagRespFlag, so the same code gives
    ''' different text for a tag error and a reader error: 2 gives the format-error text under
    ''' TagError but "Invalid parameter value" under ReaderError. Anything unmatched falls through
    ''' to the generic text with the number, including a positive code after a reply whose flag is
    ''' NoError.
    ''' </summary>
    Private Function ErrorMessages(ByVal ErrCode As Integer) As String

        Select Case ErrCode
            Case 0
                Return " OK "
            Case -1
                Return ": Write Failed "
            Case -2
                Return ": Incorrect Response from Reader "
            Case -3
                Return ": Not Connected"
            Case -4
                Return ": Incorrect Parameters "
        End Select

        Select Case tagRespFlag
            Case ResponseFlag.TagError
                Select Case ErrCode
                    Case 17
                        Return ": Request not supported "
                    Case 18
                        Return ": Request not recognised, or option not supported "
                    Case 19
                        Return ": Request not supported "
                    Case 20
                        Return ": Request not supported "
                    Case 1
                        Return ": Command not supported "
                    Case 2
                        Return ": Command not recognised (format error? option not supported? )"
                    Case 3
                        Return ": Command not supported "
                    Case 15
                        Return ": Unknown Error "
                    Case 16
                        Return ": Option not supported "
                End Select
            Case ResponseFlag.ReaderError
                Select Case ErrCode
                    ' Code 4 matches this empty case, which leaves the Select, so the result is
                    ' the generic ": Unknown Error (4) ".
                    Case 4
                    Case 1
                        Return ": Invalid Number of parameters "
                    Case 2
                        Return ": Invalid parameter value "
                    Case 3
                        Return ": Unrecognized Command "
                    Case 5
                        Return ": Invalid length "
                    Case 15
                        Return ": Unknown Error "
                End Select
        End Select

        Return String.Format(": Unknown Error ({0}) ", ErrCode)

    End Function

    ''' <summary>
    ''' Combines bytes by XOR, not by a polynomial. The low byte is the XOR of data(startIndex)
    ''' through data(endIndex - 1), and the high byte is that XOR inverted. Bytes 01 08 00 give XOR
    ''' 09, so the result is F609. An empty range gives FF00.
    ''' </summary>
    Private Function crc16(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal data() As Byte) As UInt16

        Dim tmp As UInt16 = 0

        Dim idx As Integer
        For idx = startIndex To endIndex - 1
            tmp = tmp Xor data(idx)
        Next

        ' The XOR is at most FF, so the sum is at most FF00 plus FF and the UInt16 addition cannot
        ' overflow.
        tmp = ((tmp Xor &HFF) << 8) + tmp

        crc16 = tmp

    End Function

    ''' <summary>
    ''' Wraps a payload as STX, then the payload, then two checksum bytes, and sends it. The
    ''' payload's first two bytes must already hold the full frame length, low byte first, counting
    ''' the STX and the checksum. A 5-byte payload makes an 8-byte frame, hence buf(0) = 8 in the
    ''' callers. Returns the connection's send result. Any exception from the send is rethrown with
    ''' its message prefixed.
    ''' </summary>
    Private Function SendFrame(ByVal pkt() As Byte) As Boolean

        ' Upper bound pkt.Length + 2 gives pkt.Length + 3 bytes: one STX, the payload, and two
        ' checksum bytes.
        Dim cmdBuf(pkt.Length + 2) As Byte
        Dim Success As Boolean = False

        cmdBuf(0) = eTag4.STX
        Array.Copy(pkt, 0, cmdBuf, 1, pkt.Length)
        ' The checksum covers the whole buffer, but its last two bytes are still zero at this
        ' point. XOR with zero changes nothing, so in effect it covers the STX and the payload. On
        ' a little-endian machine BitConverter writes the low byte first, so the XOR byte comes
        ' before its complement.
        Array.Copy(BitConverter.GetBytes(crc16(0, cmdBuf.Length, cmdBuf)), 0, cmdBuf, cmdBuf.Length - 2, 2)
        Try
            Success = ups.Send(cmdBuf, cmdBuf.Length)
        Catch ex As Exception
            Throw New Exception("SendFrame Error: " + ex.Message)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Pairs a ManualResetEvent with the packet that set it. HandlePacket assigns RxPkt before
    ''' calling Set, so once WaitAny returns for this event the command method can read RxPkt.
    ''' </summary>
    <Serializable()>
    Private Class TalvoriaManualResetEvent

        Sub New(ByVal status As Boolean)
            evt = New ManualResetEvent(status)
        End Sub

        Public evt As ManualResetEvent
        Public RxPkt As RxPacket
    End Class

    Private Partial Class RxPacket

        Sub New()

            ReDim Data(0)

        End Sub

        ''' <summary>
        ''' The fields follow the wire header in order: start byte, 16-bit total frame length,
        ''' device type, flags, command, then Data and the two checksum bytes. Length counts the
        ''' whole frame, so Data holds Length - 8 bytes.
        ''' </summary>
        Public DID As Byte
        Public Length As UInt16
        Public DevType As DeviceType
        Public Flags As Byte
        Public Cmd As Byte
        Public CRC As UInt16
        Public Data() As Byte

        ''' <summary>
        ''' Lower-case hex without padding, each byte followed by a space: bytes 0A 1F give "a 1f ".
        ''' </summary>
        ReadOnly Property DataAsHexString() As String
            Get

                If Data Is Nothing Then
                    Return ""
                End If

                Dim str As String = ""
                Dim b As Byte

                For Each b In Data
                    str = str & b.ToString("x") & " "
                Next
                Return str
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Receives a raw chunk from the connection and cuts it into frames. A frame is 6 header bytes,
    ''' then Length - 8 data bytes, then 2 checksum bytes. When a chunk ends in the middle of a
    ''' frame, the unparsed tail is kept in cmdbuf and joined to the front of the next chunk, so a
    ''' reply split across reads is still decoded. Several frames in one chunk are handled one after
    ''' another.
    ''' </summary>
    Private Sub DataReceived(ByVal data As Byte(), ByVal length As Integer)

        Dim pkt As New RxPacket
        Dim k As Integer = 0
        Dim buf() As Byte = New Byte(length - 1) {}

        Array.Copy(data, 0, buf, 0, length)

        ' A tail saved from the previous chunk goes in front. For example, 3 saved bytes plus a
        ' 10-byte chunk give a 13-byte buffer, parsed from its start.
        If Not cmdbuf Is Nothing Then
            Dim tmp() As Byte = New Byte(buf.Length + cmdbuf.Length - 1) {}

            Array.Copy(cmdbuf, 0, tmp, 0, cmdbuf.Length)
            Array.Copy(buf, 0, tmp, cmdbuf.Length, buf.Length)

            ReDim buf(tmp.Length - 1)
            Array.Copy(tmp, buf, tmp.Length)

            cmdbuf = Nothing

        End If

        ' If the joined buffer does not begin with STX, there is no frame boundary to resync on.
        ' The whole chunk and any saved tail are discarded.
        If buf(0) <> eTag4.STX Then
            cmdbuf = Nothing
            Exit Sub
        End If

        ' Any exception while decoding, such as an index past the end of a malformed frame,
        ' silently ends parsing of this chunk. Frames already dispatched stay dispatched.
        Try
            ' Loops while the next byte is STX. Any other byte ends parsing, and the rest of the
            ' chunk is dropped.
            While k < buf.Length AndAlso buf(k) = eTag4.STX

                ' Fewer than 8 bytes cannot hold even the header plus the checksum, so the
                ' remainder is saved for the next chunk.
                If buf.Length - k < 8 Then
                    Dim msg As String = ""
                    Dim b As Byte
                    For Each b In buf
                        msg = msg & b.ToString("x")
                    Next
                    ReDim cmdbuf(buf.Length - k - 1)
                    Array.Copy(buf, k, cmdbuf, 0, cmdbuf.Length)
                    Exit While
                End If

                Dim msg2 As String = ""
                Dim b2 As Byte
                For Each b2 In buf
                    msg2 = msg2 & b2.ToString("x")
                Next

                ' DID receives the STX byte itself. Length is read low byte first on a
                ' little-endian machine, so 14 00 gives 20.
                pkt.DID = buf(k)
                k += 1
                pkt.Length = BitConverter.ToUInt16(buf, k)
                k += 2
                pkt.DevType = CType(buf(k), DeviceType)
                k += 1
                pkt.Flags = buf(k)
                k += 1
                pkt.Cmd = buf(k)
                k += 1

                ' The frame still needs Length - 6 bytes (data plus checksum). If the chunk is
                ' short, k steps back over the 6 header bytes so the saved tail starts at STX. For
                ' example, Length 20 with only 8 bytes after the header saves those 14 bytes.
                If buf.Length - k < pkt.Length - 6 Then
                    k -= 6
                    ReDim cmdbuf(buf.Length - k - 1)
                    Array.Copy(buf, k, cmdbuf, 0, cmdbuf.Length)
                    Exit While
                End If

                ' A frame of 8 bytes or less carries no data, and then pkt.Data is left as it was,
                ' either from the constructor or from an earlier frame in this chunk. Length 20
                ' gives ReDim Data(11), which is 12 bytes.
                If pkt.Length > 8 Then
                    ReDim pkt.Data(pkt.Length - 9)
                    Array.Copy(buf, k, pkt.Data, 0, pkt.Data.Length)
                    k += pkt.Data.Length
                End If
                ' The checksum is stored on the packet. After this, k points at the next frame's
                ' STX, if there is one.
                pkt.CRC = BitConverter.ToUInt16(buf, k)
                k += 2

                ' A reply that no command waits for (its event not made yet) must not stop the
                ' frames after it in this chunk.
                Try
                    HandlePacket(pkt)
                Catch ex As NullReferenceException
                End Try
            End While
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Routes one frame to the waiting command. Any nonzero Flags byte means an error reply, and it
    ''' goes to errorRespEvent whatever the command is. Otherwise the command byte picks the event.
    ''' Command bytes with an empty case, or not listed at all, are dropped without waking any
    ''' waiter.
    ''' </summary>
    Private Sub HandlePacket(ByVal pkt As RxPacket)

        ' VB converts the Byte to Boolean here, so this is true for any nonzero flag value, not
        ' only TagError or ReaderError.
        If pkt.Flags Then

            errorRespEvent.RxPkt = New RxPacket(pkt)
            errorRespEvent.evt.Set()

        Else

            Select Case CType(pkt.Cmd, CMD)

                Case CMD.Inventory

                    inventoryEvent.RxPkt = New RxPacket(pkt)
                    inventoryEvent.evt.Set()

                Case CMD.StayQuiet

                Case CMD.ReadSingleBlock

                Case CMD.WriteSingleBlock

                Case CMD.LockSingleBlock

                Case CMD.ReadMultiblock

                    readMultiEvent.RxPkt = New RxPacket(pkt)
                    readMultiEvent.evt.Set()

                Case CMD.WriteMultiblock

                    writeMultiEvent.RxPkt = New RxPacket(pkt)
                    writeMultiEvent.evt.Set()

                Case CMD.Select

                Case CMD.ResettoReady

                Case CMD.WriteTagAFI

                Case CMD.LockTagAFI

                Case CMD.WriteTagDSFID

                Case CMD.LockTagDSFID

                Case CMD.ReadTagInformation

                    tagInfoEvent.RxPkt = New RxPacket(pkt)
                    tagInfoEvent.evt.Set()

                Case CMD.ReadMultiblockSecurityStatus

                Case CMD.ReaderVersion

                    versionEvent.RxPkt = New RxPacket(pkt)
                    versionEvent.evt.Set()

                Case CMD.SetTagMode

                Case CMD.AntennaTune

                    antennaEvent.RxPkt = New RxPacket(pkt)
                    antennaEvent.evt.Set()

                Case CMD.ReaderReset

                Case CMD.ReaderSetup

                    setupEvent.RxPkt = New RxPacket(pkt)
                    setupEvent.evt.Set()

                Case CMD.StartFlashLoader

                Case CMD.Reserved

                Case CMD.ReaderInformation

                    readerInfoEvent.RxPkt = New RxPacket(pkt)
                    readerInfoEvent.evt.Set()

                Case CMD.SetSecondaryDESKey

                ' Set-mode replies go to setupEvent, the same event GetReaderSetup waits on.
                ' SetReaderMode and SetLEDAudioOption wait on it too.
                Case CMD.SetReaderMode

                    setupEvent.RxPkt = New RxPacket(pkt)
                    setupEvent.evt.Set()

                Case CMD.ActivateLED

                    ledEvent.RxPkt = New RxPacket(pkt)
                    ledEvent.evt.Set()

                Case CMD.ActivateAudio

                    audioEvent.RxPkt = New RxPacket(pkt)
                    audioEvent.evt.Set()

            End Select
        End If

    End Sub

    ''' <summary>
    ''' False when no connection object exists; otherwise whatever the connection reports.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get

            If ups Is Nothing Then
                Return False
            End If

            Return ups.IsConnected
        End Get

    End Property

    ''' <summary>
    ''' Gives the text for LastStatus, read through the current tagRespFlag. The next command
    ''' overwrites both, so read this straight after the call it explains.
    ''' </summary>
    Public ReadOnly Property LastStatusMessage() As String
        Get
            Return ErrorMessages(LastStatus)
        End Get
    End Property

    Public ReadOnly Property LastStatusCode() As Integer
        Get
            Return LastStatus
        End Get
    End Property

    ''' <summary>
    ''' Version and RFIDReaderType are filled by UpdateReaderVersion, and FirmWare by
    ''' UpdateReaderInformation. SerialNumber is set by whichever of the two ran last.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return ReaderVer
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            Return serNo
        End Get
    End Property

    Public ReadOnly Property FirmWare() As String
        Get
            Return fmwver
        End Get
    End Property

    Private ReadOnly Property ProductID() As UInt16
        Get
            Return _ProductID
        End Get
    End Property

    Public ReadOnly Property RFIDReaderType() As ReaderType
        Get
            Return RdType
        End Get
    End Property

    ''' <summary>
    ''' Creates the serial connection and subscribes DataReceived to its DataRx event before any
    ''' command runs, so replies reach the parser once a port is open.
    ''' </summary>
    Public Sub New()
        ups = New SerialConnection

        AddHandler ups.DataRx, AddressOf DataReceived
    End Sub


    Public Sub ConnectEthernet(ByVal IPAddress As String, Optional ByVal Port As Integer = 4000)

    End Sub

    ''' <summary>
    ''' Drops any half-frame left from an earlier link, then opens the port only when not already
    ''' connected. If a link is already up, the new port settings are ignored.
    ''' </summary>
    Public Sub ConnectSerial(ByVal ComPort As String, Optional ByVal BaudRate As Integer = 38400, Optional ByVal parity As Parity = Parity.None, Optional ByVal dataBits As Integer = 8, Optional ByVal stopBits As StopBits = StopBits.One)

        cmdbuf = Nothing

        If Not IsConnected Then
            ups.ConnectSerial(ComPort, BaudRate, parity, dataBits, stopBits)
        End If

    End Sub

    Public Sub Disconnect()
        ups.Disconnect()
    End Sub


    ''' <summary>
    ''' Asks for the version and expects exactly 12 data bytes. Bytes 1 and 0 form Version, so bytes
    ''' 05 02 give "2.5". Byte 3 is the reader type, and bytes 4 to 11 are an 8-character ASCII
    ''' serial number. Byte 2 is not read. Returns True only on a reply of that size; otherwise
    ''' LastStatus holds the reason.
    ''' </summary>
    Public Function UpdateReaderVersion() As Boolean

        Dim buf(4) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        ' The new events are made before SendFrame, so a fast reply finds the fresh wrapper, and
        ' an event set for an earlier command cannot satisfy this wait.
        versionEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        ' The order fixes the WaitAny index: 0 is the expected reply and 1 is an error reply.
        ' WaitHandle.WaitTimeout (258), returned after the timeout, falls into Case Is > 1.
        Dim [handles] As WaitHandle() = New WaitHandle() {versionEvent.evt, errorRespEvent.evt}

        buf(0) = 8
        buf(1) = 0
        ' The zero-valued flag members add nothing, so this byte is just TagAddressed, which is
        ' 16.
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.ReaderVersion

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                ' The error reply's first data byte becomes the status. ErrorMessages later reads
                ' it together with the reply's flags.
                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2

                Case Else

                    If (versionEvent.RxPkt.Data.Length = 12) Then

                        Dim resBuf(11) As Byte


                        Array.Copy(versionEvent.RxPkt.Data, 0, resBuf, 0, 12)

                        ReaderVer = String.Format("{0}.{1}", resBuf(1), resBuf(0))


                        ' Only 20h and 2, the two nonzero ReaderType members, are kept; any other
                        ' byte is reported as Unknown.
                        If ((resBuf(3) = &H20) Or (resBuf(3) = 2)) <> True Then
                            RdType = ReaderType.Unknown
                        Else
                            RdType = CType(resBuf(3), ReaderType)
                        End If

                        serNo = Encoding.ASCII.GetString(resBuf, 4, 8)

                        success = True
                        tagRespFlag = CType(versionEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0
                    Else

                        LastStatus = -4

                    End If


            End Select

        Else
            LastStatus = -1

        End If

        Return success

    End Function

    ''' <summary>
    ''' The reader information reply must also be exactly 12 data bytes. Bytes 0 to 7 are the ASCII
    ''' serial number, bytes 8 and 9 the product ID, and bytes 10 and 11 the firmware number in
    ''' hundredths.
    ''' </summary>
    Public Function UpdateReaderInformation() As Boolean

        Dim buf(4) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        readerInfoEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {readerInfoEvent.evt, errorRespEvent.evt}

        buf(0) = 8
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.ReaderInformation

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2
                    ' Returns at once on timeout. success is still False here, so the result
                    ' matches the other branches.
                    Return False

                Case Else

                    If readerInfoEvent.RxPkt.Data.Length = 12 Then

                        Dim resBuf(11) As Byte

                        Array.Copy(readerInfoEvent.RxPkt.Data, 0, resBuf, 0, 12)

                        serNo = Encoding.ASCII.GetString(resBuf, 0, 8)

                        _ProductID = BitConverter.ToUInt16(resBuf, 8)

                        ' The division yields a Double, so 306 (bytes 32 01) becomes "3.06" and
                        ' 300 becomes "3". CStr uses the current culture's decimal separator.
                        fmwver = CStr(BitConverter.ToUInt16(resBuf, 10) / 100)


                        success = True
                        tagRespFlag = CType(readerInfoEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else
                        LastStatus = -4
                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success

    End Function


    ''' <summary>
    ''' Sends the antenna-tune command with one parameter byte, 0, and expects one data byte back,
    ''' which is copied to AntennaSetting. On any failure AntennaSetting keeps the caller's value.
    ''' </summary>
    Public Function GetAntennaSettings(ByRef AntennaSetting As Byte) As Boolean

        Dim buf(5) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If
        antennaEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {antennaEvent.evt, errorRespEvent.evt}

        buf(0) = 9
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.AntennaTune
        buf(5) = 0

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2
                Case Else

                    If (antennaEvent.RxPkt.Data.Length = 1) Then

                        AntennaSetting = antennaEvent.RxPkt.Data(0)

                        success = True
                        tagRespFlag = CType(antennaEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If


            End Select

        Else
            LastStatus = -1

        End If

        Return success

    End Function

    Public Function GetReaderSetup(ByRef Setup As ReaderSetup) As Boolean

        Dim buf(4) As Byte
        Dim success As Boolean = False

        ' Cleared first, so callers see Nothing on every path that does not reach a successful
        ' parse.
        Setup = Nothing

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        setupEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {setupEvent.evt, errorRespEvent.evt}

        buf(0) = 8
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.ReaderSetup

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2
                Case Else

                    ' The setup reply must be exactly the five bytes that ReaderSetup.TryParse
                    ' reads.
                    If setupEvent.RxPkt.Data.Length = 5 Then

                        Setup = ReaderSetup.TryParse(setupEvent.RxPkt.Data)

                        success = True
                        tagRespFlag = CType(setupEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If


            End Select

        Else
            LastStatus = -1

        End If

        Return success

    End Function

#Region "Set Modes "

    ''' <summary>
    ''' Set Reader Mode Commands
    ''' </summary>
    ''' <param name="Mode1"></param>
    ''' <param name="Mode2"></param>
    ''' <param name="AFI"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Turns the reader RF on or off, or sets the Wiegand mode.
    ''' </remarks>
    Public Function SetReaderMode(ByVal Mode1 As ReaderMode1, ByVal Mode2 As ReaderWiegandMode2, Optional ByVal AFI As Byte = 0) As Boolean
        Return SetReaderMode(CByte(Mode1), CByte(Mode2), AFI)
    End Function

    Public Function SetReaderMode(ByVal Mode2 As LEDAudioModes, Optional ByVal AFI As Byte = 0) As Boolean
        Return SetReaderMode(ReaderMode1.SET_LED_AUDIO, CByte(Mode2), AFI)
    End Function

    ''' <summary>
    ''' Sends mode1, mode2 and AFI as the three parameter bytes of an 11-byte frame. The reply comes
    ''' back on setupEvent and must carry 5 setup bytes. Those bytes are parsed but the result is
    ''' dropped, so True only means the reader answered with a reply of that size.
    ''' </summary>
    Private Function SetReaderMode(ByVal mode1Value As Byte, ByVal mode2Value As Byte, Optional ByVal afiValue As Byte = 0) As Boolean

        Dim buf(7) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        setupEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {setupEvent.evt, errorRespEvent.evt}

        buf(0) = 11
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.SetReaderMode
        buf(5) = mode1Value
        buf(6) = mode2Value
        buf(7) = afiValue


        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2

                Case Else

                    If (setupEvent.RxPkt.Data.Length = 5) Then

                        ReaderSetup.TryParse(setupEvent.RxPkt.Data)

                        success = True
                        tagRespFlag = CType(setupEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success
    End Function


    ''' <summary>
    ''' Builds the LED/audio mode byte by adding flag values: LED alone gives 4, Audio alone 8, both
    ''' 12, neither 0. Unlike SetReaderMode, the frame is 10 bytes and has no AFI byte.
    ''' </summary>
    Public Function SetLEDAudioOption(ByVal LED As Boolean, ByVal Audio As Boolean) As Boolean

        Dim buf(6) As Byte
        Dim success As Boolean = False

        Dim audioWord As Integer = &H0

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        setupEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {setupEvent.evt, errorRespEvent.evt}

        buf(0) = 10
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.SetReaderMode
        buf(5) = ReaderMode1.SET_LED_AUDIO
        If LED Then
            audioWord = audioWord + LEDAudioModes.LEDON
        End If
        If Audio Then
            audioWord = audioWord + LEDAudioModes.AUDIOON
        End If

        buf(6) = audioWord


        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2

                Case Else

                    If (setupEvent.RxPkt.Data.Length = 5) Then

                        ReaderSetup.TryParse(setupEvent.RxPkt.Data)

                        success = True
                        tagRespFlag = CType(setupEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success
    End Function

    ''' <summary>
    ''' Both RF switches send Mode2 0 and AFI 0 through the enum overload.
    ''' </summary>
    Public Function TurnRFOn() As Boolean
        Return SetReaderMode(ReaderMode1.TURN_RF_ON, ReaderWiegandMode2.NONE, 0)
    End Function
    Public Function TurnRFOff() As Boolean
        Return SetReaderMode(ReaderMode1.TURN_RF_OFF, ReaderWiegandMode2.NONE, 0)
    End Function

    ''' <summary>
    ''' Sends a beep count of 0 and a 16-bit Duration, low byte first on a little-endian machine, so
    ''' 500 goes out as F4 01. Success requires a reply with no data bytes. TryParse returns Nothing
    ''' for empty data, and that result is not kept.
    ''' </summary>
    Public Function PlayAudio(ByVal Duration As UInt16) As Boolean

        Dim buf(7) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        audioEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {audioEvent.evt, errorRespEvent.evt}

        buf(0) = 11
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.ActivateAudio
        buf(5) = 0 'No Of Beeps, Here default is 0. 
        Array.Copy(BitConverter.GetBytes(CType(Duration, UInt16)), 0, buf, 6, 2)

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2

                Case Else

                    If (audioEvent.RxPkt.Data.Length = 0) Then

                        ReaderSetup.TryParse(audioEvent.RxPkt.Data)

                        success = True
                        tagRespFlag = CType(audioEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success
    End Function

    ''' <summary>
    ''' Set Reader LED Indicator
    ''' </summary>
    ''' <param name="LEDColor"></param>
    ''' <param name="Duration"></param>
    ''' <returns></returns>
    Private Function SetLEDColor(ByVal LEDColor As LEDColors, ByVal Duration As UInt16) As Boolean

        ' Builds a 12-byte frame: blink count 0, the color code, then Duration low byte first.
        ' GREEN with 1000 sends 02 E8 03. As with PlayAudio, success needs a reply with no data.
        Dim buf(8) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        ledEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {ledEvent.evt, errorRespEvent.evt}

        buf(0) = 12
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        buf(3) = 128 'eTag
        buf(4) = CMD.ActivateLED
        buf(5) = 0 'No Of Blink, Here default is 0
        buf(6) = LEDColor
        Array.Copy(BitConverter.GetBytes(CType(Duration, UInt16)), 0, buf, 7, 2)

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2

                Case Else

                    If (ledEvent.RxPkt.Data.Length = 0) Then

                        ReaderSetup.TryParse(ledEvent.RxPkt.Data)

                        success = True
                        tagRespFlag = CType(ledEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1

        End If

        Return success
    End Function

#End Region


    ''' <summary>
    ''' Runs an inventory and fills InventoryList with 8-byte UIDs. The reply starts with a 2-byte
    ''' count stored high byte first, followed by 8 bytes per tag. The list is cleared before the
    ''' connection check, so it is empty even when the method throws, and InventoryList must not be
    ''' Nothing.
    ''' </summary>
    Public Function ISOInventory(ByRef InventoryList As List(Of ISOTransponderData)) As Boolean

        Dim buf(5) As Byte
        Dim success As Boolean = False

        InventoryList.Clear()

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        inventoryEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {inventoryEvent.evt, errorRespEvent.evt}

        buf(0) = 9
        buf(1) = 0
        buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
        ' Inventory and the block and tag-information commands without a UID send 131 in this
        ' byte. Reader commands send 128, and UID-addressed tag commands send 147.
        buf(3) = 131 'eTag
        buf(4) = CMD.Inventory
        buf(5) = 0 'No Of Tries

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForInvList, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2

                Case Else

                    If inventoryEvent.RxPkt.Data.Length >= 2 Then

                        Dim incr As Integer = 2
                        Dim DataBuffer() As Byte = New Byte(inventoryEvent.RxPkt.Data.Length - 1) {}

                        Array.Copy(inventoryEvent.RxPkt.Data, 0, DataBuffer, 0, inventoryEvent.RxPkt.Data.Length)

                        ' Swapping the first two bytes lets little-endian BitConverter read a
                        ' count stored high byte first: 00 02 gives 2.
                        Array.Reverse(DataBuffer, 0, 2)

                        Dim NoOfTag As UInt16 = BitConverter.ToUInt16(DataBuffer, 0)

                        If NoOfTag > 0 Then

                            ' The count only decides whether to parse at all. The loop reads a UID
                            ' every 8 bytes from offset 2 until fewer than 8 bytes remain. With 18
                            ' data bytes it reads offsets 2 and 10 and stops at 18. Trailing bytes
                            ' short of 8 make TryParse return Nothing, which ends the loop.
                            While (incr < DataBuffer.Length)

                                Dim itd As ISOTransponderData = ISOTransponderData.TryParse(DataBuffer, incr)

                                If itd IsNot Nothing Then
                                    InventoryList.Add(itd)
                                    incr += 8
                                Else
                                    Exit While
                                End If

                            End While

                        End If

                        success = True
                        tagRespFlag = CType(inventoryEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success
    End Function

    ''' <summary>
    ''' Reads NumberOfBlocks blocks from StartBlock into DataBuffer, four bytes per block. With a
    ''' UID, the 15-byte payload carries the UID reversed, and UID needs at least 8 bytes. The reply
    ''' must be 2 + 5 bytes per block: a 2-byte count read high byte first, then for each block one
    ''' leading byte and four data bytes.
    ''' </summary>
    Public Function ISOReadMultipleBlocks(ByVal StartBlock As Byte, ByVal NumberOfBlocks As Byte, ByRef DataBuffer() As Byte, Optional ByVal UID() As Byte = Nothing) As Boolean

        Dim buf(6) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        ' DataBuffer is cleared only after the connection check, so a throw leaves the caller's
        ' array in place, unlike InventoryList in ISOInventory.
        DataBuffer = Nothing

        readMultiEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {readMultiEvent.evt, errorRespEvent.evt}

        If UID IsNot Nothing Then
            ReDim buf(14)
            buf(0) = 18 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 147 'eTag
            buf(4) = CMD.ReadMultiblock 'UID Mode
            Array.Copy(UID, 0, buf, 5, 8)
            ' Reverses the copy inside buf, so the caller's UID array keeps its order while the
            ' reader receives the bytes last to first.
            Array.Reverse(buf, 5, 8)

            buf(13) = StartBlock 'SOB
            buf(14) = NumberOfBlocks 'Number Of Blocks To Read
        Else
            buf(0) = 10 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 131 'eTag
            buf(4) = CMD.ReadMultiblock 'Normal Mode
            buf(5) = StartBlock 'SOB
            buf(6) = NumberOfBlocks 'Number Of Blocks To Read
        End If

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2

                Case Else

                    ' NumberOfBlocks * 5 is computed as Integer, so 255 blocks needing 1277 bytes
                    ' does not overflow; 3 blocks need 17.
                    If (readMultiEvent.RxPkt.Data.Length = NumberOfBlocks * 5 + 2) Then

                        Dim incr As Integer = 3
                        Dim idx As Integer = 0
                        Dim DataBuffer1() As Byte = New Byte(readMultiEvent.RxPkt.Data.Length - 1) {}

                        Array.Copy(readMultiEvent.RxPkt.Data, 0, DataBuffer1, 0, readMultiEvent.RxPkt.Data.Length)

                        Array.Reverse(DataBuffer1, 0, 2)

                        Dim BlockSize As UInt16 = BitConverter.ToUInt16(DataBuffer1, 0)

                        ' DataBuffer is sized from the count in the reply. If that count is 0,
                        ' DataBuffer stays Nothing even though the call returns True.
                        If BlockSize > 0 Then
                            ReDim DataBuffer(BlockSize * 4 - 1)
                            ' Skips the leading byte of each 5-byte record. With 2 blocks (12
                            ' bytes), data is taken from indexes 3 to 6 and 8 to 11, and then incr
                            ' reaches 13 and the loop ends.
                            While (incr < DataBuffer1.Length)
                                Array.Copy(DataBuffer1, incr, DataBuffer, idx, 4)
                                idx += 4
                                incr += 5
                            End While
                        End If

                        success = True
                        tagRespFlag = CType(readMultiEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0

                    Else

                        LastStatus = -4

                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success
    End Function

    ''' <summary>
    ''' Writes DataBuffer from StartBlock. The frame length is a single byte, 10 + DataBuffer.Length
    ''' (18 + DataBuffer.Length in UID mode), with the high length byte left at 0. A Nothing
    ''' DataBuffer throws NullReferenceException on the first line, before the connection check. The
    ''' reply is one status byte that becomes LastStatus, and only 0 counts as success.
    ''' </summary>
    Public Function ISOWriteMultipleBlocks(ByVal StartBlock As Byte, ByVal NumberOfBlocks As Byte, ByVal DataBuffer() As Byte, Optional ByVal UID() As Byte = Nothing) As Boolean

        Dim buf(6 + DataBuffer.Length) As Byte
        Dim success As Boolean = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        writeMultiEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {writeMultiEvent.evt, errorRespEvent.evt}

        If UID IsNot Nothing Then
            ' UID mode needs 15 bytes plus the data, so the buffer is remade with upper bound 14 +
            ' DataBuffer.Length.
            ReDim buf(14 + DataBuffer.Length)
            buf(0) = 18 + DataBuffer.Length 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 147 'eTag
            buf(4) = CMD.WriteMultiblock 'UID Mode
            Array.Copy(UID, 0, buf, 5, 8)
            Array.Reverse(buf, 5, 8)

            buf(13) = StartBlock 'SOB
            buf(14) = NumberOfBlocks 'Number Of Blocks To Write
            Array.Copy(DataBuffer, 0, buf, 15, DataBuffer.Length)
        Else
            buf(0) = 10 + DataBuffer.Length 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 131 'eTag
            buf(4) = CMD.WriteMultiblock 'Normal Mode
            buf(5) = StartBlock 'SOB
            buf(6) = NumberOfBlocks 'Number Of Blocks To Write
            Array.Copy(DataBuffer, 0, buf, 7, DataBuffer.Length)
        End If

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1

                    LastStatus = -2

                Case Else

                    If (writeMultiEvent.RxPkt.Data.Length = 1) Then

                        LastStatus = writeMultiEvent.RxPkt.Data(0)
                        success = (LastStatus = 0)
                        tagRespFlag = CType(writeMultiEvent.RxPkt.Flags, ResponseFlag)

                    Else
                        LastStatus = -4
                    End If

            End Select

        Else
            LastStatus = -1

        End If

        Return success

    End Function

    ''' <summary>
    ''' Reads the tag information. The reply needs at least 9 data bytes: the info flag byte and the
    ''' UID, followed by whatever optional fields the flags announce. success follows the parse
    ''' result, but LastStatus is set to 0 either way, so a failed parse returns False with status
    ''' OK.
    ''' </summary>
    Public Function ISOReadTagInformation(ByRef ISOTag As ISOTagInformation, Optional ByVal UID() As Byte = Nothing) As Boolean

        Dim buf(4) As Byte
        Dim success As Boolean = False

        ISOTag = Nothing

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader not connected.")
        End If

        tagInfoEvent = New TalvoriaManualResetEvent(False)

        errorRespEvent = New TalvoriaManualResetEvent(False)

        Dim [handles] As WaitHandle() = New WaitHandle() {tagInfoEvent.evt, errorRespEvent.evt}

        If UID IsNot Nothing Then
            ReDim buf(12)
            buf(0) = 16 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 147 'eTag
            buf(4) = CMD.ReadTagInformation 'UID Mode
            Array.Copy(UID, 0, buf, 5, 8)
            Array.Reverse(buf, 5, 8)
        Else
            buf(0) = 8 'NumBytes
            buf(1) = 0 'Followed by Message Type
            buf(2) = CommandFlags.TagAddressed Or CommandFlags.ReaderUnAddressed Or CommandFlags.NonRequest
            buf(3) = 131 'eTag
            buf(4) = CMD.ReadTagInformation 'Normal Mode
        End If

        If SendFrame(buf) Then

            Select Case WaitHandle.WaitAny([handles], waitForResp, False)

                Case 1

                    tagRespFlag = CType(errorRespEvent.RxPkt.Flags, ResponseFlag)
                    LastStatus = errorRespEvent.RxPkt.Data(0)

                Case Is > 1
                    LastStatus = -2

                Case Else

                    If (tagInfoEvent.RxPkt.Data.Length >= 9) Then
                        ISOTag = ISOTagInformation.TryParse(tagInfoEvent.RxPkt.Data)
                        success = (ISOTag IsNot Nothing)
                        tagRespFlag = CType(tagInfoEvent.RxPkt.Flags, ResponseFlag)
                        LastStatus = 0
                    Else
                        LastStatus = -4
                    End If

            End Select

        Else
            LastStatus = -1
        End If

        Return success

    End Function


    ''' <summary>
    ''' Only records that disposal happened; the connection is closed through Disconnect.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        disposedValue = True
    End Sub

#Region "IDisposable Support"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Holds one UID as 8 bytes, in the reversed order that TryParse produces.
    ''' </summary>
    Public Class ISOTransponderData

        Public UID() As Byte

        Public Sub New()
            UID = New Byte(7) {}
        End Sub

        ''' <summary>
        ''' Copies the source UID only when it has exactly 8 bytes; otherwise the new UID stays all
        ''' zero.
        ''' </summary>
        Public Sub New(ByVal Tag As ISOTransponderData)
            UID = New Byte(7) {}
            If Tag IsNot Nothing AndAlso Tag.UID IsNot Nothing AndAlso Tag.UID.Length = 8 Then
                Array.Copy(Tag.UID, 0, UID, 0, 8)
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return UIDAsHexString()
        End Function

        ''' <summary>
        ''' Two upper-case hex digits a byte, no separators, as the handheld reader reports a UID: 01 2A gives "012A".
        ''' </summary>
        Private Function UIDAsHexString() As String
            Dim str As String = ""
            Dim b As Byte
            For Each b In UID
                str = str & b.ToString("X2")
            Next
            Return str
        End Function

        ''' <summary>
        ''' Reads 8 bytes from StartChar and reverses them, so wire bytes 01 to 08 become UID 08 to
        ''' 01. Returns Nothing when fewer than 8 bytes remain, or on any exception, for example
        ''' when Data is Nothing.
        ''' </summary>
        Public Shared Function TryParse(ByVal Data() As Byte, Optional ByVal StartChar As Integer = 0) As ISOTransponderData

            Dim tmp(7) As Byte
            Dim td As New ISOTransponderData

            Try
                If Data.Length - StartChar < 8 Then
                    Return Nothing
                End If

                Array.Copy(Data, StartChar, tmp, 0, 8)
                Array.Reverse(tmp)
                Array.Copy(tmp, 0, td.UID, 0, 8)
            Catch ex As Exception
                Return Nothing
            End Try

            Return td
        End Function

    End Class

    ''' <summary>
    ''' Decoded reply of ISOReadTagInformation. BlockSize and NumBlocks hold the raw values, one
    ''' less than the real ones, and the Actual properties add 1.
    ''' </summary>
    Public Class ISOTagInformation

        Public DSFID As Byte
        Public AFI As Byte
        Public BlockSize As Byte
        Public NumBlocks As Byte
        Public ICRef As Byte
        Public UID() As Byte

        Public ReadOnly Property ActualBlockSize() As Byte
            Get
                Return CByte(BlockSize + 1)
            End Get
        End Property

        Public ReadOnly Property ActualNumBlocks() As Byte
            Get
                Return CByte(NumBlocks + 1)
            End Get
        End Property

        Public ReadOnly Property TotalMemory() As Integer
            Get
                ' CInt keeps the product out of Byte arithmetic: BlockSize 3 and NumBlocks 63 give
                ' 4 * 64 = 256, one more than a Byte holds.
                Return CInt(ActualBlockSize) * ActualNumBlocks
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return UIDAsHexString
        End Function

        Private ReadOnly Property UIDAsHexString() As String
            Get
                Dim str As String = ""
                Dim b As Byte
                For Each b In UID
                    str = str & b.ToString("X2")
                Next
                Return str
            End Get
        End Property

        Public Sub New()
            UID = New Byte(7) {}
        End Sub

        ''' <summary>
        ''' Byte 0 holds flags and bytes 1 to 8 the UID, which is reversed into UID. From index 9
        ''' the optional fields follow in fixed order: bit 0 DSFID, bit 1 AFI, bit 2 NumBlocks then
        ''' BlockSize, bit 3 ICRef. Flags 0F need 14 bytes, with DSFID at 9, AFI at 10, NumBlocks at
        ''' 11, BlockSize at 12 and ICRef at 13. A set bit without its byte throws inside the Try,
        ''' and the result is Nothing. Fields for clear bits stay 0.
        ''' </summary>
        Public Shared Function TryParse(ByVal Data() As Byte) As ISOTagInformation

            Dim buf(Data.Length - 1) As Byte
            Dim info As New ISOTagInformation

            Try
                Dim idx As Integer = 9
                Array.Copy(Data, 0, buf, 0, Data.Length)
                Dim infoFlags As Byte = buf(0)
                Array.Reverse(buf, 1, 8)
                Array.Copy(buf, 1, info.UID, 0, 8)

                If (infoFlags And 1) = 1 Then
                    info.DSFID = buf(idx)
                    idx += 1
                End If
                If ((infoFlags >> 1) And 1) = 1 Then
                    info.AFI = buf(idx)
                    idx += 1
                End If
                If ((infoFlags >> 2) And 1) = 1 Then
                    info.NumBlocks = buf(idx)
                    info.BlockSize = buf(idx + 1)
                    idx += 2
                End If
                If ((infoFlags >> 3) And 1) = 1 Then
                    info.ICRef = buf(idx)
                    idx += 1
                End If
            Catch ex As Exception
                info = Nothing
            End Try

            Return info
        End Function

    End Class

    ''' <summary>
    ''' The five setup bytes, kept in reply order.
    ''' </summary>
    Public Class ReaderSetup

        Public Mode1 As Byte
        Public Mode2 As Byte
        Public BaudRate As BaudRates
        Public WeiganAFI As Byte
        Public EncryptionMode As Byte

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Accepts exactly 5 bytes; anything else, or Nothing, yields Nothing. BaudRate is cast
        ''' without a range check, so a code outside 0 to 3 keeps its number without a named member.
        ''' </summary>
        Public Shared Function TryParse(ByVal Data() As Byte) As ReaderSetup

            Dim tmp(4) As Byte
            Dim setup As New ReaderSetup

            Try
                If Data.Length <> 5 Then
                    Return Nothing
                End If

                Array.Copy(Data, 0, tmp, 0, 5)
                setup.Mode1 = tmp(0)
                setup.Mode2 = tmp(1)
                setup.BaudRate = CType(tmp(2), BaudRates)
                setup.WeiganAFI = tmp(3)
                setup.EncryptionMode = tmp(4)
            Catch ex As Exception
                setup = Nothing
            End Try

            Return setup
        End Function

    End Class

    ''' <summary>
    ''' Codes carried in the third setup byte, not baud values themselves.
    ''' </summary>
    Public Enum BaudRates As Byte
        BAUD_9600 = 0
        BAUD_19200 = 1
        BAUD_38400 = 2
        BAUD_57600 = 3
    End Enum

    ''' <summary>
    ''' Command byte values, the last header byte before the data. They are used both to build
    ''' requests and to route replies in HandlePacket.
    ''' </summary>
    Private Enum CMD As Byte
        Inventory = 1
        StayQuiet = 2
        ReadSingleBlock = 32
        WriteSingleBlock = 33
        LockSingleBlock = 34
        ReadMultiblock = 35
        WriteMultiblock = 36
        [Select] = 37
        ResettoReady = 38
        WriteTagAFI = 39
        LockTagAFI = 40
        WriteTagDSFID = 41
        LockTagDSFID = 42
        ReadTagInformation = 43
        ReadMultiblockSecurityStatus = 44
        ReaderVersion = 224
        SetTagMode = 225
        ReaderReset = 229
        AntennaTune = 230
        ReaderSetup = 231
        StartFlashLoader = 232
        Reserved = 234
        ReaderInformation = 235
        SetSecondaryDESKey = 236
        SetReaderMode = 237
        ActivateLED = 238
        ActivateAudio = 239
    End Enum

    ''' <summary>
    ''' Bit fields of the flags byte. Each zero member names the cleared state of a bit, so Or with
    ''' such a member changes nothing.
    ''' </summary>
    <Flags()>
    Private Enum CommandFlags As Byte
        Downlink_1_256 = 0
        Downlink_1_4 = 1
        ReadMode_Slow = 0
        ReadMode_Fast = 2
        XmitMod_100 = 0
        XmitMod_10 = 4
        TagMod_FSK = 0
        TagMod_ASK = 8
        TagUnAddressed = 0
        TagAddressed = 16
        ReaderUnAddressed = 0
        ReaderAddressed = 32
        Spare = 0
        NonRequest = 0
        Request = 128
    End Enum

    Private Enum DeviceType As Byte
        Etag4 = 16
    End Enum

    ''' <summary>
    ''' Mode2 bits for SET_LED_AUDIO. They combine by addition or Or, as in SetLEDAudioOption.
    ''' </summary>
    <Flags()>
    Public Enum LEDAudioModes As Byte
        BOTHOFF = 0
        LEDON = 4
        AUDIOON = 8
        eTagBitStream = 16
    End Enum

    Public Enum LEDColors As Byte
        RED = 1
        GREEN = 2
        AMBER = 3
    End Enum

    Public Enum ReaderMode1 As Byte
        TURN_RF_OFF = 3
        TURN_RF_ON = 4
        SET_LED_AUDIO = 7
        WIEGAND_ISO14443A = 9
        WIEGAND_ISO15693 = 10
        WIEGAND_TAGIT = 11
        WIEGAND_OFF = 12
        SET_BAUDRATE_9600 = 14
        SET_BAUDRATE_19200 = 15
        SET_BAUDRATE_38400 = 16
        SET_BAUDRATE_57600 = 17
        CMD_MODE_ISO15693 = 18
        RSSI = 19
        BuzzesAndLed = 20
    End Enum

    ''' <summary>
    ''' Byte 3 of the version reply. UpdateReaderVersion maps any other value to Unknown.
    ''' </summary>
    Public Enum ReaderType As Byte
        Unknown = 0
        eTag5 = 32
        eTagIV = 2
    End Enum

    ''' <summary>
    ''' NONE and REPORT_UID_26 share the value 0, so they send the same byte and the reader cannot
    ''' tell them apart.
    ''' </summary>
    Public Enum ReaderWiegandMode2 As Byte
        NONE = 0
        REPORT_UID_26 = 0
        REPORT_ENCRYPTED_WIEGAND = 1
        REPORT_UID_32 = 2
        REPORT_UID_36 = 3
        REPORT_UID_64 = 4
        ReaderSetting = 5
    End Enum

    ''' <summary>
    ''' Values of the reply flags byte that ErrorMessages distinguishes. HandlePacket treats any
    ''' nonzero value as an error reply.
    ''' </summary>
    Private Enum ResponseFlag As Byte
        NoError = 0
        TagError = 1
        ReaderError = 2
        RFU = 3
    End Enum

End Class
