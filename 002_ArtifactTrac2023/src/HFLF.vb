' Drives an HF/LF RFID reader over a serial link using a binary framed protocol, and also offers a
' test path through an ASCII-protocol reader library. Each command method builds a frame body
' holding a length byte, device byte, flag byte, command code and payload. SendCommand adds a DLE
' prefix and an XOR checksum, then transmits the frame. The method then waits on a fresh pair of
' ManualResetEvents, one for success and one for error, for up to replyTimeout. The outcome goes
' into lastStatus and lastResponseFlag, which LastStatusMessage turns into text. Nested classes
' parse reply payloads into UIDs, tag information and reader setup records. ConnectSerial must
' come first, since commands throw InvalidOperationException when not connected.
Imports System.Threading
Imports System.IO.Ports
Imports ObleMex

Public Class HFLF
    Implements IDisposable

#Region "Internal Types"

    ''' <summary>
    ''' Device byte carried in every frame; the commands here send &amp;H10, the Etag4 value, in the
    ''' third header byte.
    ''' </summary>
    Private Enum DeviceType As Byte
        Etag4 = &H10
    End Enum

    ''' <summary>
    ''' Reply flag values; LastStatusMessage picks its table of positive codes from the stored flag,
    ''' using TagError and ReaderError.
    ''' </summary>
    Private Enum ResponseFlag As Byte
        NoError = &H0
        TagError = &H1
        ReaderError = &H2
        RFU = &H3
    End Enum

    ''' <summary>
    ''' Bit flags for the fourth header byte. Members valued 0 only name the cleared state of a bit,
    ''' so a frame's byte is the sum of the nonzero ones. &amp;H80 is Request, &amp;H83 adds
    ''' ReadMode_Fast and Downlink_1_4 (128+2+1), and &amp;H93 further adds TagAddressed (16) for
    ''' frames that carry a UID.
    ''' </summary>
    <Flags()> _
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


    ''' <summary>
    ''' Command codes that go in the fifth header byte; the methods below write them as literals,
    ''' e.g. &amp;HEB for ReaderInformation and &amp;H23 for ReadMultiblock.
    ''' </summary>
    Private Enum CMD As Byte
        Inventory = &H01
        StayQuiet = &H02
        ReadSingleBlock = &H20
        WriteSingleBlock = &H21
        LockSingleBlock = &H22
        ReadMultiblock = &H23
        WriteMultiblock = &H24
        [Select] = &H25
        ResettoReady = &H26
        WriteTagAFI = &H27
        LockTagAFI = &H28
        WriteTagDSFID = &H29
        LockTagDSFID = &H2A
        ReadTagInformation = &H2B
        ReadMultiblockSecurityStatus = &H2C
        ReaderVersion = &HE0
        SetTagMode = &HE1
        ReaderReset = &HE5
        AntennaTune = &HE6
        ReaderSetup = &HE7
        StartFlashLoader = &HE8
        Reserved = &HEA
        ReaderInformation = &HEB
        SetSecondaryDESKey = &HEC
        SetReaderMode = &HED
        ActivateLED = &HEE
        ActivateAudio = &HEF
    End Enum

    ''' <summary>
    ''' First mode byte of SetReaderMode; SET_LED_AUDIO (7) is the value the LEDAudioModes overload
    ''' sends.
    ''' </summary>
    Public Enum ReaderMode1 As Byte
        TURN_RF_OFF = &H3
        TURN_RF_ON = &H4
        SET_LED_AUDIO = &H7
        WIEGAND_ISO14443A = &H9
        WIEGAND_ISO15693 = &HA
        WIEGAND_TAGIT = &HB
        WIEGAND_OFF = &HC
        SET_BAUDRATE_9600 = &HE
        SET_BAUDRATE_19200 = &HF
        SET_BAUDRATE_38400 = &H10
        SET_BAUDRATE_57600 = &H11
        CMD_MODE_ISO15693 = &H12
    End Enum

    ''' <summary>
    ''' NONE and REPORT_UID_26 share the value 0, so they cannot be told apart once cast back from a
    ''' byte.
    ''' </summary>
    Public Enum ReaderWiegandMode2 As Byte
        NONE = &H0

        REPORT_UID_26 = &H0
        REPORT_ENCRYPTED_WIEGAND = &H1
        REPORT_UID_32 = &H2
        REPORT_UID_36 = &H3
        REPORT_UID_64 = &H4
    End Enum

    Public Enum LEDAudioModes As Byte
        BOTHOFF = &H0
        LEDON = &H4
        AUDIOON = &H8
    End Enum

    ''' <summary>
    ''' Encoding held in ReaderSetup.BaudRate: codes 0 to 3, not bit rates, and different from the
    ''' SET_BAUDRATE members of ReaderMode1.
    ''' </summary>
    Public Enum BaudRates As Byte
        BAUD_9600 = &H0
        BAUD_19200 = &H1
        BAUD_38400 = &H2
        BAUD_57600 = &H3
    End Enum

    <Serializable()> _
    Private Class TalvoriaManualResetEvent
        Public evt As ManualResetEvent
        Public RxPkt As RxPacket

        ''' <summary>
        ''' Every command passes False, so the event starts unsignalled and a signal left over from
        ''' an earlier command is never seen.
        ''' </summary>
        Public Sub New(status As Boolean)
            evt = New ManualResetEvent(status)
        End Sub
    End Class

    ''' <summary>
    ''' Decoded reply frame, from the DLE byte through the checksum; Data holds the payload that
    ''' parsers such as ISOTagInformation.TryParse consume.
    ''' </summary>
    Private Class RxPacket
        Public Dle As Byte
        Public Length As UShort
        Public Device As DeviceType
        Public Flag As Byte
        Public Command As Byte
        Public Checksum As UShort
        Public Data(0) As Byte

        ''' <summary>
        ''' An empty format gives plain decimal digits with no separator, so bytes 1 and 23 give
        ''' "123"; Nothing data gives an empty string.
        ''' </summary>
        Public ReadOnly Property DataString() As String
            Get
                If Data Is Nothing Then Return ""
                Dim s As String = ""
                For Each b As Byte In Data
                    s = s & b.ToString("") & ""
                Next
                Return s
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Eight-byte tag UID kept in the order produced by TryParse, which is the reverse of the order
    ''' on the wire.
    ''' </summary>
    Public Class ISOTransponderData
        Public UID(7) As Byte

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies only when the source UID has exactly eight bytes; in any other case the new UID
        ''' keeps its default bytes.
        ''' </summary>
        Public Sub New(Tag As ISOTransponderData)
            If Tag IsNot Nothing AndAlso Tag.UID IsNot Nothing AndAlso Tag.UID.Length = 8 Then
                Array.Copy(Tag.UID, 0, UID, 0, 8)
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return FormatUID()
        End Function

        ''' <summary>
        ''' Uses the same decimal, separator-free formatting as RxPacket.DataString.
        ''' </summary>
        Private Function FormatUID() As String
            Dim s As String = ""
            For Each b As Byte In UID
                s &= b.ToString("")
            Next
            Return s
        End Function

        ''' <summary>
        ''' Takes eight bytes starting at StartChar and reverses them, so the last byte read becomes
        ''' UID(0). With a 10-byte array, StartChar 2 succeeds and StartChar 3 returns Nothing
        ''' because only 7 bytes remain. A Nothing array or a negative StartChar throws inside the
        ''' Try and also returns Nothing.
        ''' </summary>
        Public Shared Function TryParse(Data() As Byte, Optional StartChar As Integer = 0) As ISOTransponderData
            Dim tmp(7) As Byte
            Dim tag As New ISOTransponderData
            Try
                If Data.Length - StartChar < 8 Then Return Nothing
                Array.Copy(Data, StartChar, tmp, 0, 8)
                Array.Reverse(tmp)
                Array.Copy(tmp, 0, tag.UID, 0, 8)
            Catch ex As Exception
                Return Nothing
            End Try
            Return tag
        End Function
    End Class

    ''' <summary>
    ''' Fields of a tag information reply; BlockSize and NumBlocks hold the values as sent, one less
    ''' than the real counts.
    ''' </summary>
    Public Class ISOTagInformation
        Public DSFID As Byte
        Public AFI As Byte
        Public BlockSize As Byte
        Public NumBlocks As Byte
        Public ICRef As Byte
        Public UID(7) As Byte

        ''' <summary>
        ''' Adds one to the sent value. A raw 255 makes the sum 256, which the byte conversion
        ''' rejects with an OverflowException; ActualNumBlocks behaves the same way.
        ''' </summary>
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

        ''' <summary>
        ''' Widens to Integer before multiplying so the product can exceed 255: BlockSize 3 and
        ''' NumBlocks 27 give 4 × 28 = 112 bytes.
        ''' </summary>
        Public ReadOnly Property TotalMemory() As Integer
            Get
                Return CInt(ActualBlockSize) * ActualNumBlocks
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return UIDString
        End Function

        Private ReadOnly Property UIDString() As String
            Get
                Dim s As String = ""
                For Each b As Byte In UID
                    s &= b.ToString("")
                Next
                Return s
            End Get
        End Property

        ''' <summary>
        ''' Byte 0 is an info-flags byte and bytes 1 to 8 are the UID, reversed here into display
        ''' order. Optional fields then follow in bit order, each present only when its bit is set:
        ''' DSFID (bit 0), AFI (bit 1), NumBlocks then BlockSize (bit 2), ICRef (bit 3). With flags
        ''' &amp;H0F they sit at indexes 9, 10, 11–12 and 13, so 14 bytes are needed; a shorter
        ''' array throws inside the Try and yields Nothing. Data itself must not be Nothing, since
        ''' its length is read before the Try.
        ''' </summary>
        Public Shared Function TryParse(Data() As Byte) As ISOTagInformation
            Dim tmp(Data.Length - 1) As Byte
            Dim info As New ISOTagInformation
            Try
                Dim idx As Integer = 9
                Array.Copy(Data, 0, tmp, 0, Data.Length)
                Dim flags As Byte = tmp(0)
                Array.Reverse(tmp, 1, 8)
                Array.Copy(tmp, 1, info.UID, 0, 8)
                If (flags And 1) = 1 Then
                    info.DSFID = tmp(idx)
                    idx += 1
                End If
                If ((flags >> 1) And 1) = 1 Then
                    info.AFI = tmp(idx)
                    idx += 1
                End If
                If ((flags >> 2) And 1) = 1 Then
                    info.NumBlocks = tmp(idx)
                    info.BlockSize = tmp(idx + 1)
                    idx += 2
                End If
                If ((flags >> 3) And 1) = 1 Then
                    info.ICRef = tmp(idx)
                    idx += 1
                End If
            Catch ex As Exception
                info = Nothing
            End Try
            Return info
        End Function
    End Class

    Public Class ReaderSetup
        Public Mode1 As Byte
        Public Mode2 As Byte
        Public BaudRate As BaudRates
        Public WeiganAFI As Byte
        Public EncryptionMode As Byte

        ''' <summary>
        ''' Accepts only a five-byte payload, mapped field by field. Any other length, or a Nothing
        ''' array caught in the Try, yields Nothing. The baud byte is cast without a range check, so
        ''' values above 3 pass through as unnamed BaudRates.
        ''' </summary>
        Public Shared Function TryParse(Data() As Byte) As ReaderSetup
            Dim tmp(4) As Byte
            Dim setup As New ReaderSetup
            Try
                If Data.Length <> 5 Then Return Nothing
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

#End Region

#Region "Fields"

    ''' <summary>
    ''' Start byte of every frame; SendCommand writes the same value 1 as a literal.
    ''' </summary>
    Private Const DLE As Byte = 1
    ''' <summary>
    ''' Milliseconds each command waits for its success or error event before reporting status -2.
    ''' </summary>
    Private replyTimeout As Integer = 1000
    Private longReplyTimeout As Integer = 2500
    Private Const AsyncMode As String = "ASYNC"
    Private Const SyncMode As String = "SYNC"

    ''' <summary>
    ''' Raised without arguments by InventoryTestAsync after it swaps in a new barcode command.
    ''' </summary>
    Public Event BarcodeReceived()

    Private barcodeCmd As New Rfid.AsciiProtocol.Commands.BarcodeCommand()
    Private inventoryCmd As New Rfid.AsciiProtocol.Commands.InventoryTranspondersCommand()
    ''' <summary>
    ''' Serial link used by SendCommand and IsConnected; it is created once in the constructor.
    ''' </summary>
    Private readerConnection As ReaderCommunication
    Private comPortName As String
    Private rxBuffer() As Byte
    ''' <summary>
    ''' Holds 0 for success, a negative value for local failures (-1 send failed, -2 timeout) or a
    ''' code supplied by an error reply; LastStatusMessage translates it.
    ''' </summary>
    Private lastStatus As Integer = 0
    ''' <summary>
    ''' Decides which table LastStatusMessage uses for positive codes.
    ''' </summary>
    Private lastResponseFlag As ResponseFlag
    ''' <summary>
    ''' Shared by all commands and replaced at the start of each, so only the most recently started
    ''' command waits on the current instance.
    ''' </summary>
    Private errorEvent As TalvoriaManualResetEvent
    ''' <summary>
    ''' Success events, one per reply kind; WriteReaderMode reuses setupEvent rather than having its
    ''' own.
    ''' </summary>
    Private versionEvent As TalvoriaManualResetEvent
    Private readerInfoEvent As TalvoriaManualResetEvent
    Private resetEvent As TalvoriaManualResetEvent
    Private setupEvent As TalvoriaManualResetEvent
    Private tagModeEvent As TalvoriaManualResetEvent
    Private antennaEvent As TalvoriaManualResetEvent
    Private ledEvent As TalvoriaManualResetEvent
    Private audioEvent As TalvoriaManualResetEvent
    Private blockReadEvent As TalvoriaManualResetEvent
    Private blockWriteEvent As TalvoriaManualResetEvent
    Private tagInfoEvent As TalvoriaManualResetEvent

#End Region

    ''' <summary>
    ''' Hooks OnBarcodeReceived to the field's first BarcodeCommand instance.
    ''' </summary>
    Public Sub New()
        readerConnection = New SerialConnection()
        AddHandler barcodeCmd.BarcodeReceived, AddressOf OnBarcodeReceived
    End Sub

#Region "Properties"

    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Reports False when there is no connection object; otherwise it defers to the
            ' connection's own state.
            If readerConnection Is Nothing Then Return False
            Return readerConnection.IsConnected
        End Get
    End Property

    ' If any command from this class returns false, then read
    ' the following properties for more information.
    ' Consider them properties of the bool return value
    Public ReadOnly Property LastStatusMessage As String
        Get
            Return Me.LastStatusMessage(lastStatus)
        End Get
    End Property

    Public ReadOnly Property LastStatusCode() As Integer
        Get
            Return lastStatus
        End Get
    End Property

#End Region

#Region "Debug Code"

    ''' <summary>
    ''' Codes 0 to -4 are matched first, whatever lastResponseFlag holds. Positive codes are read
    ''' against the flag of the last error reply, and TagError and ReaderError have separate tables.
    ''' Code 1, for example, reads "Invalid Command" under TagError but "Reader failed to
    ''' initialize" under ReaderError. Anything unmatched, including any positive code while the
    ''' flag is NoError, becomes "Unknown Error n".
    ''' </summary>
    Private ReadOnly Property LastStatusMessage(ErrCode As Integer) As String
        Get
            Select Case ErrCode
                Case 0
                    Return "No Error"
                Case -1
                    Return "Comm transmit failed"
                Case -2
                    Return "Reader reply timeout"
                Case -3
                    Return "HF/LF not connected"
                Case -4
                    Return "Invalid parameter"
            End Select

            If lastResponseFlag = ResponseFlag.TagError Then
                Select Case ErrCode

                    Case 17
                        Return "Tag mem location is locked or error writing"
                    Case 18
                        Return "Tag does not support the function requested"
                    Case 19
                        Return "Tag reports that EAS is enabled"
                    Case 20
                        Return "Tag reports that item is unprotected"

                    Case 1
                        Return "Invalid Command"
                    Case 2
                        Return "Command Not Supported"
                    Case 3
                        Return "Message Parsing Error"
                    Case 15
                        Return "Version flag is wrong on waiting cmd??"
                    Case 16
                        Return ""
                End Select
            End If

            If lastResponseFlag = ResponseFlag.ReaderError Then
                Select Case ErrCode
                    Case 1
                        Return "Reader failed to initialize"
                    Case 2
                        Return "Subcommand not supported"
                    Case 3
                        Return "Context failure"
                    Case 5
                        Return "Error reading DB header block at startup"
                    Case 15
                        Return "Version flag is wrong on waiting cmd??"
                End Select
            End If

            Return String.Format("Unknown Error {0}", ErrCode)
        End Get
    End Property

    ''' <summary>
    ''' XORs the bytes from index i up to x - 1, then puts the complement of that byte in the high
    ''' half. An XOR result of &amp;H5A gives (&amp;HA5 &lt;&lt; 8) + &amp;H5A = &amp;HA55A. XOR of
    ''' bytes sets only the low eight bits, so the shift stays within UInt16.
    ''' </summary>
    Private Function CalcChkSum(i As Integer, x As Integer, ByVal y As Byte()) As UInt16
        Dim chk As UInt16 = 0
        For idx As Integer = i To x - 1
            chk = chk Xor y(idx)
        Next

        chk = CUShort((((chk Xor &HFF) << 8) + chk))
        Return chk
    End Function
#End Region

#Region "Device I/O"

    ''' <summary>
    ''' The frame is DLE, then the caller's bytes, then two checksum bytes, so it is three bytes
    ''' longer than data. Callers put that total in data(0): a 5-byte body is sent as an 8-byte
    ''' frame and carries &amp;H8. Exceptions from Send are rethrown as a generic Exception carrying
    ''' the original message, while a False from Send is returned for the caller to turn into status
    ''' -1.
    ''' </summary>
    Private Function SendCommand(ByVal data() As Byte) As Boolean
        Dim ptr(data.Length + 2) As Byte
        Dim status As Boolean = False
        ptr(0) = 1 'DLE
        Array.Copy(data, 0, ptr, 1, data.Length)

        ' add checksum
        Dim chkbytes() As Byte = BitConverter.GetBytes((CalcChkSum(0, ptr.Length, ptr)))
        ' The checksum spans the whole frame, but its two trailing slots are still zero at this
        ' point, so they add nothing to the XOR. BitConverter follows the machine's byte order; on
        ' a little-endian machine the XOR byte goes first and its complement last.
        Array.Copy(chkbytes, 0, ptr, ptr.Length - 2, 2)

        Try
            status = readerConnection.Send(ptr, ptr.Length)
        Catch ex As Exception
            Throw New Exception("RR18 Send Comm error:" & ex.Message)
        End Try

        Return status

    End Function

    Public Sub ConnectSerial(ComPort As String, Optional BaudRate As Integer = 38400, Optional parity As Parity = System.IO.Ports.Parity.None,
                             Optional dataBits As Int32 = 8, Optional stopBits As StopBits = System.IO.Ports.StopBits.One)
        ' Clears rxBuffer and records the port name on every call. The port is opened only when
        ' not already connected, so a second call with a different port or baud rate leaves the
        ' existing link as it is.
        rxBuffer = Nothing
        comPortName = ComPort
        If Not Me.IsConnected() Then
            readerConnection.ConnectSerial(ComPort, BaudRate, parity, dataBits, stopBits)
        End If
    End Sub

    Public Sub Disconnect()
        readerConnection.Disconnect()
    End Sub

    Private Sub WriteLine(s As String)
        Console.Out.WriteLine(s)
    End Sub

    Private Sub HandleCommandInstructions()
        WriteLine("Wave barcode 2D wand at the reader")
        WriteLine("A transponder response should be generated from new barcode")
        WriteLine("To test command API enter a command from below:")
        WriteLine(" i = Inventory")
        WriteLine(" t = Trigger RFID scan")
        WriteLine(" tagit = TagIt inventory for 5 seconds")
        WriteLine(" enable-tagit = Enable continuous TagIt inventory")
        WriteLine(" disable-tagit = Disable continuous TagIt inventory")
        WriteLine(" x = Exit Form1App")

    End Sub

    ''' <summary>
    ''' Writes the sending command name and the event arguments' string form to the console.
    ''' </summary>
    Private Sub OnBarcodeReceived(sender As String,
                                  e As Rfid.AsciiProtocol.BarcodeEventArgs)
        WriteLine(String.Format("Command {0} new barcode: {1}", sender, e))
    End Sub

    ''' <summary>
    ''' Writes one console line per transponder held by the command.
    ''' </summary>
    Private Sub ReportTransponders(ByVal sender As String,
                                   ByVal e As Rfid.AsciiProtocol.Commands.InventoryTranspondersCommand)
        For Each t As Rfid.SimpleProtocol.TransponderHfLf In e.Transponders
            WriteLine(String.Format("Command: {0} HFLF tag: {1} style: {2}", sender, t.Identifier, t.Style))
        Next
    End Sub
#End Region

    Public Function UpdateReaderInformation() As Boolean
        ' CMD = EB
        Dim tmp(4) As Byte
        Dim ret As Boolean = False
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")
        ' The header here is frame length 8, 0, device &H10, flags &H80 (Request) and command
        ' &HEB. Fresh events are made before sending so an earlier signal cannot be taken for this
        ' reply. WaitAny returns 0 for the info event, 1 for the error event, or
        ' WaitHandle.WaitTimeout, which falls to Case Else.
        readerInfoEvent = New TalvoriaManualResetEvent(False)
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {readerInfoEvent.evt, errorEvent.evt}
        tmp(0) = &H8
        tmp(1) = 0
        tmp(2) = &H10
        tmp(3) = &H80
        tmp(4) = &HEB
        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                lastResponseFlag = errorEvent.RxPkt.Flag
                ' The error packet must be attached before errorEvent is signalled; its flag and
                ' first data byte become lastResponseFlag and lastStatus so LastStatusMessage can
                ' name the error.
                lastStatus = errorEvent.RxPkt.Data(0)

            Case 0
                ret = True
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function

    Public Function GetReaderSetup(ByRef Setup As ReaderSetup) As Boolean
        ' CMD = E7
        Dim tmp(4) As Byte
        Dim ret As Boolean = False
        ' Setup is set to Nothing first, so the caller's variable never keeps a value from an
        ' earlier call; the frame matches UpdateReaderInformation except for command &HE7.
        Setup = Nothing
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")

        setupEvent = New TalvoriaManualResetEvent(False)
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {setupEvent.evt, errorEvent.evt}
        tmp(0) = &H8
        tmp(1) = 0
        tmp(2) = &H10
        tmp(3) = &H80
        tmp(4) = &HE7

        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                Exit Select

            Case 0
                ret = True
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function


    ''' <summary>
    ''' Passes both mode bytes straight through; the overload below fixes the first byte at 7,
    ''' ReaderMode1.SET_LED_AUDIO, and sends the LED/audio choice as the second.
    ''' </summary>
    Public Function SetReaderMode(Mode1 As ReaderMode1, Mode2 As ReaderWiegandMode2, Optional AFI As Byte = 0) As Boolean
        Return WriteReaderMode(Mode1, Mode2, AFI)
    End Function

    Public Function SetReaderMode(Mode2 As LEDAudioModes, Optional AFI As Byte = 0) As Boolean
        Return WriteReaderMode(7, Mode2, AFI)
    End Function


    Private Function WriteReaderMode(Mode1 As Byte, Mode2 As Byte, Optional AFI As Byte = 0) As Boolean
        ' CMD = ED
        Dim tmp(7) As Byte
        Dim ret As Boolean = False
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")

        setupEvent = New TalvoriaManualResetEvent(False)
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {setupEvent.evt, errorEvent.evt}
        ' The eight-byte body is framed to 11 bytes (&HB): device &H10, flags &H80, command &HED,
        ' then Mode1, Mode2 and AFI. Success is signalled on setupEvent, the same handle
        ' GetReaderSetup waits on.
        tmp(0) = &HB
        tmp(1) = 0
        tmp(2) = &H10
        tmp(3) = &H80
        tmp(4) = &HED
        tmp(5) = Mode1
        tmp(6) = Mode2
        tmp(7) = AFI

        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                Exit Select

            Case 0
                ret = True
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function


    Public Function ISOInventory(ByRef InventoryList As List(Of ISOTransponderData)) As Boolean

        ' Cmd = 01
        Return False
    End Function


    Public Function ISOReadMultipleBlocks(StartBlock As Byte, NumberOfBlocks As Byte, ByRef DataBuffer() As Byte, Optional UID() As Byte = Nothing) As Boolean
        ' CMD = 23
        Dim tmp(6) As Byte
        Dim ret As Boolean = False
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")

        DataBuffer = Nothing
        blockReadEvent = New TalvoriaManualResetEvent(False) ' block read
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {blockReadEvent.evt, errorEvent.evt}

        ' Without a UID the body is 7 bytes, framed to 10 (&HA), with flags &H83. With a UID it
        ' grows to 15 bytes, framed to 18 (&H12), with flags &H93 and the UID at index 5. UID must
        ' hold at least eight bytes, or Array.Copy throws.
        If UID Is Nothing Then
            tmp(0) = &HA
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H83
            tmp(4) = &H23
            tmp(5) = StartBlock
            tmp(6) = NumberOfBlocks
        Else
            ReDim tmp(14)
            tmp(0) = &H12
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H93
            tmp(4) = &H23
            Array.Copy(UID, 0, tmp, 5, 8)
            ' This reversal undoes the one in ISOTransponderData.TryParse, so a UID taken from
            ' that class can be passed back unchanged.
            Array.Reverse(tmp, 5, 8)
            tmp(13) = StartBlock
            tmp(14) = NumberOfBlocks
        End If

        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                Exit Select

            Case 0
                ret = True
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function

    Public Function ISOWriteMultipleBlocks(StartBlock As Byte, NumberOfBlocks As Byte, DataBuffer() As Byte, Optional UID() As Byte = Nothing) As Boolean
        ' CMD = 24
        Dim tmp(5 + DataBuffer.Length + 1) As Byte
        Dim ret As Boolean = False
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")

        blockWriteEvent = New TalvoriaManualResetEvent(False)
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {blockWriteEvent.evt, errorEvent.evt}

        If UID Is Nothing Then
            ' The length byte counts the data: four data bytes without a UID give an 11-byte body
            ' framed to 14 bytes, with the data at indexes 7 to 10. Because it is a single byte,
            ' DataBuffer is limited to 245 bytes here and 237 with a UID; longer buffers overflow
            ' the byte conversion. DataBuffer must not be Nothing, since its length is read before
            ' the connection check.
            tmp(0) = 10 + DataBuffer.Length
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H83
            tmp(4) = &H24
            tmp(5) = StartBlock
            tmp(6) = NumberOfBlocks
        Else
            ' ReDim replaces the first array; with a UID the body grows by eight bytes, so the
            ' data starts at index 15.
            ReDim tmp(13 + DataBuffer.Length + 1)
            tmp(0) = 18 + DataBuffer.Length
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H93
            tmp(4) = &H24
            Array.Copy(UID, 0, tmp, 5, 8)
            Array.Reverse(tmp, 5, 8)
            tmp(13) = StartBlock
            tmp(14) = NumberOfBlocks
        End If

        ' Placing the data at the end of the frame puts it after StartBlock and NumberOfBlocks in
        ' both layouts.
        Array.Copy(DataBuffer, 0, tmp, tmp.Length - DataBuffer.Length, DataBuffer.Length)
        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                Exit Select

            Case 0
                ret = True
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function

    Public Function ISOReadTagInformation(ByRef ISOTag As ISOTagInformation, Optional UID() As Byte = Nothing) As Boolean
        ' CMD = 2B
        Dim tmp(4) As Byte
        Dim ret As Boolean = False
        ISOTag = Nothing
        If Not Me.IsConnected() Then Throw New InvalidOperationException("Not connected")

        tagInfoEvent = New TalvoriaManualResetEvent(False) ' tag information
        errorEvent = New TalvoriaManualResetEvent(False)
        Dim r() As WaitHandle = {tagInfoEvent.evt, errorEvent.evt}
        ' Without a UID the 5-byte body is framed to 8 bytes. With one, 13 bytes are framed to 16
        ' (&H10), with the reversed UID at index 5 as in ISOReadMultipleBlocks.
        If UID Is Nothing Then
            tmp(0) = &H8
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H83
            tmp(4) = &H2B
        Else
            ReDim tmp(12)
            tmp(0) = &H10
            tmp(1) = 0
            tmp(2) = &H10
            tmp(3) = &H93
            tmp(4) = &H2B
            Array.Copy(UID, 0, tmp, 5, 8)
            Array.Reverse(tmp, 5, 8)
        End If

        If Not SendCommand(tmp) Then
            lastStatus = -1
            Return ret
        End If

        Dim i As Integer = WaitHandle.WaitAny(r, replyTimeout, False)

        Select Case i
            Case 1
                ' processed a reply but unsuccessful
                Exit Select

            Case 0
                ' The reply payload goes through ISOTagInformation.TryParse, so a reply that
                ' arrives but does not parse leaves lastStatus at 0 while the method returns
                ' False.
                ISOTag = ISOTagInformation.TryParse(tagInfoEvent.RxPkt.Data)
                ret = (ISOTag IsNot Nothing)
                lastStatus = 0

            Case Else
                lastStatus = -2
        End Select

        Return ret
    End Function

    Public Async Function InventoryTestAsync(ComPort As String) As Task(Of Boolean)
        ' Closes the serial connection first and then works only through the library's connection
        ' manager. It picks the first listed reader whose DisplayName contains the port name.
        Disconnect()
        Using manager As New Rfid.AsciiProtocol.Extensions.ReaderConnectionManager()
            Dim readers As List(Of Rfid.AsciiProtocol.Extensions.INamedReader) = (Await manager.ListAvailableReadersAsync()).ToList()
            ' If no display name contains the port, the test ends with False.
            Dim readerIndex As Integer = -1
            comPortName = ComPort
            For idx As Integer = 0 To readers.Count - 1
                If readers(idx).DisplayName.Contains("" & comPortName & "") Then
                    readerIndex = idx
                    Exit For
                End If
            Next
            If readerIndex < 0 Then Return False
            WriteLine(String.Format("", readers(readerIndex).DisplayName))

            Try
                ' Blocks the calling thread for one second before connecting. A connect failure is
                ' swallowed here, and the later commander.Connect call decides the result.
                Thread.Sleep(1000)
                Await manager.ConnectAsync(readers(readerIndex))
            Catch ex As Exception
            End Try

            Try
                Using transport As Rfid.AsciiProtocol.IAsciiSerialTransport = manager.ConnectionTransport
                    Using commander As New Rfid.AsciiProtocol.AsciiCommander()
                        ' This replaces the constructor's instance, so OnBarcodeReceived is
                        ' attached to this one too.
                        barcodeCmd = New Rfid.AsciiProtocol.Commands.BarcodeCommand()
                        AddHandler barcodeCmd.BarcodeReceived, AddressOf OnBarcodeReceived
                        RaiseEvent BarcodeReceived()
                        inventoryCmd = New Rfid.AsciiProtocol.Commands.InventoryTranspondersCommand()
                        ' inventoryCmd was just created, so this reports whatever transponders a
                        ' new command holds.
                        ReportTransponders("", inventoryCmd)
                        commander.AddSynchronousResponder()
                        commander.AddResponder(barcodeCmd.Responder)
                        commander.AddResponder(inventoryCmd.Responder)
                        ' Both branches clear commander.Transport and disconnect the manager
                        ' before the Using blocks dispose the commander and transport. An
                        ' exception anywhere in this block is swallowed and the function ends
                        ' without a Return, which yields False for a Task(Of Boolean).
                        If commander.Connect(transport) Then
                            commander.Transport = Nothing
                            manager.Disconnect()
                            Return True
                        End If
                        commander.Transport = Nothing
                        manager.Disconnect()
                        Return False
                    End Using
                End Using
            Catch ex As Exception
            End Try
        End Using
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The serial connection is closed when the object is disposed.
        If Not Me.disposedValue Then
            ' Disconnect runs only on the first call, and only when called through the public
            ' Dispose rather than with disposing False.
            If disposing Then Disconnect()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
