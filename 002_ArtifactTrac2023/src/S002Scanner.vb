' Drives an RFID reader over a serial port through the Win32 comm functions in coredll.dll, with a
' group of methods for each tag family it handles. OpenReader sets up the port and then turns the
' RF field on. Every command goes through InterpretResponse, which frames the bytes with a start
' byte and CRC, writes them, and uses ReadDataInput to collect one reply frame. Most command
' methods fill a small TxData array whose leading byte selects the operation and whose second byte
' counts the bytes after it, then unpack RxData. Results come back as a Boolean plus the shared
' m_ErrorCode, which ReaderStatus turns into text, while port failures and timeouts surface as
' exceptions. The multi-block methods first refresh the cached RF_Types or ISO_Types and then loop
' over single-block commands.
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class S002Scanner

    Const Version As String = "2.2"

    Const BYTABLESIZE As Byte = 2

    Dim DLLLastErr As String

    ''' <summary>
    ''' Tag geometry stored by TAGITReadTagVersion at the start of each TAGIT buffer read or write;
    ''' every such call overwrites it, so it describes only the tag most recently asked.
    ''' </summary>
    Dim RF_Types As TagITVersion

    ''' <summary>
    ''' System info stored by ISOGetSystemInfo at the start of each ISO buffer method; its NumBlock
    ''' and BlockLen bound the ranges and size the receive buffer there.
    ''' </summary>
    Dim ISO_Types As ISOSystemInfo

    Public Const S002_READER As String = "LF10149"

    Public Const S001_READER As String = "LF10149-S01R2"

    ' Key to unlock RFID tag
    Private C240Key As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    ' Default key byte (0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00)
    Private DefKeyByte As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}

    ''' <summary>
    ''' Set by OpenReader just before the RF-on command and cleared by CloseReader; the public
    ''' commands check it and throw InvalidOperationException when it is False.
    ''' </summary>
    Private IsComOpen As Boolean
    ''' <summary>
    ''' Rate applied at the next OpenReader; the two-argument overload changes it, and the value
    ''' stays for later opens.
    ''' </summary>
    Private m_BaudRate As Integer = 38400
    ''' <summary>
    ''' Last outcome shared by all operations: 0 for success, the negative local codes, a reader
    ''' status byte from an error reply, a Win32 error from port calls, or a code picked by a method
    ''' here (1, 196, 250, 251, 302). A method can return False while this still reads 0, for
    ''' example when a reply had the wrong length.
    ''' </summary>
    Private m_ErrorCode As Integer
    Private m_CLStartBlock As Integer
    Private m_CLNumBlocks As Integer
    Private m_CLBytesPerPage As Integer
    Private m_OpenComReadTimeout As Integer
    ''' <summary>
    ''' -1 means no port; OpenReader opens only when it is -1, and CloseReader sets it back only
    ''' after CloseHandle succeeds.
    ''' </summary>
    Private m_ComPortHandle As Integer = -1
    ''' <summary>
    ''' Tag type the reader named in answer to the last SetTagType; reset to NOTAG at the start of
    ''' each call, so a failed call leaves NOTAG.
    ''' </summary>
    Private m_currTagType As TagType

    'structures and enumartions used by the API
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure COMMTIMEOUTS
        ''' <summary>
        ''' Fields follow the Win32 order with Sequential layout so GetCommTimeouts and
        ''' SetCommTimeouts can fill and read the structure by reference; OpenReader sets all five.
        ''' </summary>
        Public ReadIntervalTimeout As Integer
        Public ReadTotalTimeoutMultiplier As Integer
        Public ReadTotalTimeoutConstant As Integer
        Public WriteTotalTimeoutMultiplier As Integer
        Public WriteTotalTimeoutConstant As Integer
    End Structure

    ''' <summary>
    ''' Mirrors the Win32 DCB so GetCommState and SetCommState can pass it by reference. Flags packs
    ''' the Win32 bit fields into one Integer, and OpenReader hands it back as read, so handshake
    ''' settings come from the port's existing state.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure DCB
        Public DCBlength As Integer
        Public BaudRate As Integer
        Public Flags As Integer
        Public wReserved As Int16
        Public XonLim As Int16
        Public XoffLim As Int16
        Public ByteSize As Byte
        Public Parity As Byte
        Public StopBits As Byte
        Public XonChar As Byte
        Public XoffChar As Byte
        Public ErrorChar As Byte
        Public EofChar As Byte
        Public EvtChar As Byte
        Public wReserved1 As Short
    End Structure


    'These structures are used to hold various RF ID data
    Public Structure RFIDTag
        ''' <summary>
        ''' Hex text built by the reading methods from IDByte, two uppercase digits per byte; it
        ''' starts as Nothing, which the &amp; operator treats as empty while appending.
        ''' </summary>
        Public IDString As String
        ' unique series of hex
        Public IDByte() As Byte
        ' unique series of bytes
        ' ID number

        Public Sub New(ByVal Len As Integer)
            ' VB array bounds are upper indexes, so New RFIDTag(7) gives an 8-byte IDByte, the
            ' size every reader method here copies into.
            IDByte = New Byte(Len) {}
        End Sub
    End Structure

    'RF Scanning
    Public Structure TagITVersion
        ''' <summary>
        ''' Filled as four decimal byte values joined by dashes, such as "1-2-3-4", not as hex.
        ''' </summary>
        Public TagID As String
        ' chip ID
        Public ManufactureCode As Byte
        ' standard is 0x07
        Public ManufactureCodeVersion As Byte
        ''' <summary>
        ''' Both come from single reply bytes; the TAGIT buffer methods multiply them to size their
        ''' buffers and bound their ranges.
        ''' </summary>
        Public BlockSize As Integer
        Public TotalBlocks As Integer
    End Structure

    'ISO RF Scanning
    Public Structure ISOSystemInfo
        ''' <summary>
        ''' ISOGetSystemInfo stores NumBlock and BlockLen as reply bytes plus one, so a reply byte
        ''' of 27 becomes 28 blocks and 3 becomes 4-byte blocks.
        ''' </summary>
        Public DSFID As Byte
        ' Data storage format identifier
        Public AFI As Byte
        ' Application Family Identifier
        Public ICRef As Byte
        ' IC reference
        Public NumBlock As Integer
        ' Number of blocks
        Public BlockLen As Integer
        ' Block length
        Public TagID As String
        ' ID
    End Structure

    ' ICODE memory tag read type
    Public Enum ICODE_ReadType As Byte
        ''' <summary>
        ''' C270ReadSerial and C270ReadBlock send the time slot for SELECTED_RW and the family code
        ''' and application number for UNSELECTED_RW; any other value is refused with
        ''' ArgumentException.
        ''' </summary>
        SELECTED_RW = 1
        ' Sected by serial number reader
        UNSELECTED_RW = 2
        ' Unselected, any tag
    End Enum

    ''' <summary>
    ''' Byte values exchanged through command 0: SetTagType sends one as its payload, and ScanRF and
    ''' SetTagType convert the first reply byte back, so a reply outside these members still becomes
    ''' a TagType value.
    ''' </summary>
    Public Enum TagType As Byte
        NOTAG = &H0
        C210 = &H7
        C240 = &H8
        CAUTO = &H10
        C220 = &H20
        ICode = &H40
        TAGIT = &H80
        ISO15693 = &HC0
    End Enum

    ''' <summary>
    ''' C240CheckPassword adds this value to 8 to form its address byte, so Password_1 gives 9.
    ''' </summary>
    Public Enum C240Password As Byte
        Password_0 = 0
        Password_1 = 1
    End Enum

    Private Const MAX_PACKET_DATA As Integer = 256
    ''' <summary>
    ''' Placed in byte 3 of the unaddressed ISO write, DSFID and AFI requests when the caller sets
    ''' WriteOptionFlag; otherwise that byte is 0.
    ''' </summary>
    Private Const ISO_OPTION_FLAG As Integer = &H40
    Private Const PACKET_OVERHEAD As Integer = 4

    Private Const NO_ERROR As Integer = 0

    ' No error
    ' Custom error codes from here below

    Private Const ERR_INVALID_RESPONSE As Integer = -1
    ''' <summary>
    ''' Negative codes are local, and GetCom_Status has text for each; ReadDataInput and
    ''' InterpretResponse write -2 and -3 as literals rather than through these names.
    ''' </summary>
    Private Const ERR_SERIAL_TIMEOUT As Integer = -2
    Private Const ERR_CRC As Integer = -3
    Private Const ERR_NO_COMM As Integer = -8
    Private Const ERR_INVALID_PARAM As Integer = -5
    Private Const ERR_NO_DATA As Integer = -7
    Private Const ERR_TIMEOUT As Integer = -4

    Private Const INVALID_HANDLE_VALUE As Integer = -1

    Private Const OPEN_EXISTING As Integer = 3

    ' FileFlag used by API calls

    Private Const GENERIC_READ As Integer = -2147483648

    ' (&H80000000)
    Private Const GENERIC_WRITE As Integer = &H40000000

    ' CancelIo functions
    Private Const PURGE_RXCLEAR As Integer = &H8
    Private Const PURGE_TXCLEAR As Integer = &H4

    Private Const CLRDTR As Integer = 6
    Private Const SETDTR As Integer = 5
    Private Const CLRRTS As Integer = 4
    Private Const SETRTS As Integer = 3
    Private Const CLRIR As Integer = 11

    Private Const NOPARITY As Integer = 0
    Private Const ONESTOPBIT As Integer = 0
    Private Const FILE_SHARE_NONE As Integer = 0

    ''' <summary>
    ''' ReadDataInput sizes its receive buffer to this many bytes before a frame arrives, then trims
    ''' it to the bytes actually received.
    ''' </summary>
    Private Const scdMaxBuffer As Integer = 257

    Private Const ERR_51 As Integer = 50
    Private Const ERR_122 As Integer = &H7A

    ' Possible values in BAUD
    Private Const BAUD_4800 As Integer = 1
    Private Const BAUD_9600 As Integer = 2
    Private Const BAUD_19200 As Integer = 3
    Private Const BAUD_38400 As Integer = 4

    Private Const KEY_ALL_ACCESS As Integer = &HF003F
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_USERS As Integer = &H80000003
    Private Const REG_NONE As Integer = 0
    Private Const REG_SZ As Integer = 1
    Private Const REG_EXPAND_SZ As Integer = 2

    'External function calls GetTickCount

    Private Declare Function GetTickCount Lib "coredll.dll" () As Integer

    'External function calls
    Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As Integer) As Integer
    Private Declare Function CreateFileW Lib "coredll.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function EscapeCommFunction Lib "coredll.dll" (ByVal hFile As Integer, ByVal dwFunc As Integer) As Integer
    Private Declare Function GetCommState Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function GetCommTimeouts Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Integer
    Private Declare Function PurgeComm Lib "coredll.dll" (ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' ReadDataInput calls this for one byte at a time with a zero overlapped argument, so each
    ''' call blocks for at most the timeouts OpenReader installs.
    ''' </summary>
    Private Declare Function ReadFile Lib "coredll.dll" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function SetCommTimeouts Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Integer
    Private Declare Function SetCommState Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function WriteFile Lib "coredll.dll" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Integer

    ''' <summary>
    ''' Bitwise CRC with initial value 0, taking each byte least significant bit first with
    ''' polynomial 0x8408 (0x1021 bit-reversed) and no final XOR. Length is an exclusive end index,
    ''' not a count: Crc16(1, 7, Buff) covers indexes 1 to 6. InterpretResponse uses it both to sign
    ''' requests and to check replies.
    ''' </summary>
    Private Function Crc16(ByVal Index As Integer, ByVal Length As Integer, ByVal Data() As Byte) As Integer
        Dim tcrc As Integer = 0

        For I As Integer = Index To Length - 1
            tcrc = tcrc Xor Data(I)

            For J As Integer = 0 To 7
                ' Convert.ToBoolean of the masked value tests the low bit: a 1 shifts and folds in
                ' the polynomial, a 0 only shifts.
                If Convert.ToBoolean(tcrc And 1) Then
                    tcrc = (tcrc >> 1) Xor &H8408
                Else
                    tcrc = tcrc >> 1
                End If
            Next
        Next

        Return tcrc
    End Function

    ''' <summary>
    ''' Collects one reply frame byte by byte with a small state machine: wait for 0x02, pass two
    ''' header bytes, read a length byte, count that many data bytes, then take two CRC bytes.
    ''' Timeout is in milliseconds for the whole frame. It returns with Buffer trimmed to exactly
    ''' the bytes read, or sets m_ErrorCode and throws on a ReadFile failure or when the deadline
    ''' passes.
    ''' </summary>
    Private Sub ReadDataInput(ByRef Buffer() As Byte, ByVal Timeout As Integer)
        Dim BytesRead As Integer
        Dim TotBytes As Integer
        Dim PMState As Integer
        Dim PktByts As Integer = 0
        Dim ByteCount As Integer = 0
        Dim Timeup As Boolean = False
        Dim SBuff(0) As Byte
        Dim TimeoutTicks As Long
        Dim TOut As DateTime

        ' The deadline is fixed once from the clock and compared after each ReadFile, so a read
        ' that blocks near the deadline can run past it by up to the per-read timeout, about 1010
        ' ms with OpenReader's settings.
        TOut = Now
        TOut = TOut.AddMilliseconds(Timeout)
        TimeoutTicks = TOut.Ticks
        ' ReDim without Preserve replaces whatever array the caller passed, so Buffer always
        ' starts as 257 zeroed bytes.
        ReDim Buffer(scdMaxBuffer - 1)

        Do
            If ReadFile(m_ComPortHandle, SBuff, 1, BytesRead, 0) = 0 Then
                m_ErrorCode = Marshal.GetLastWin32Error()
                Throw New Exception("Serial Port Failure: " & m_ErrorCode)
            End If
            ' BytesRead 0 means the read timed out with nothing; the loop simply tries again until
            ' the deadline.
            If BytesRead = 1 Then
                ' Every byte is stored, including any read while still waiting for 0x02, so
                ' ByteCount counts all bytes received since the call began.
                Buffer(ByteCount) = SBuff(0)

                Select Case PMState
                    Case 0
                        ' State 0 is the only one that tests a byte's value apart from the length
                        ' byte; states 1 and 2 pass over the two bytes InterpretResponse reads at
                        ' indexes 1 and 2.
                        If Buffer(ByteCount) = &H2 Then
                            PMState += 1
                        End If
                    Case 1
                        PMState += 1
                    Case 2
                        PMState += 1
                    Case 3
                        PMState += 1
                        PktByts = 0
                        ' The length byte at index 3 sets how many data bytes state 4 counts; a
                        ' length of 0 jumps straight to state 5, so the next two bytes are taken
                        ' as the CRC.
                        TotBytes = Buffer(ByteCount)
                        If TotBytes = 0 Then
                            PMState += 1
                        End If
                    Case 4
                        ' Example: length 3 puts data at indexes 4, 5 and 6; after the third,
                        ' PktByts equals TotBytes and the state moves on to the first CRC byte.
                        PktByts += 1
                        If PktByts >= TotBytes Then
                            PMState += 1
                        End If
                    Case 5
                        PMState += 1
                    Case 6
                        ' The second CRC byte completes the frame; Timeup here means finished, not
                        ' expired, and it ends the loop.
                        Timeup = True
                End Select

                ByteCount += 1
            End If
        Loop While TimeoutTicks > Now.Ticks AndAlso Timeup = False

        ' Timeup still False means the deadline passed before a full frame arrived; Buffer shrinks
        ' to one byte and -2 (Serial Port Timeout) is recorded before the throw.
        If Timeup = False Then
            ReDim Buffer(0)
            m_ErrorCode = -2
            Throw New Exception("Serial Port Timeout")
        Else
            ' Trims to the bytes received: a frame with 3 data bytes and nothing ahead of 0x02
            ' gives 4 + 3 + 2 = 9 bytes.
            ReDim Preserve Buffer(ByteCount - 1)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sends one command and parses its single reply. TxData goes out as 0x02, 0x00, TxData, then
    ''' the CRC of TxData high byte first. The reply is checked by CRC and by its status byte at
    ''' index 2. On success RxData is replaced by exactly the data bytes and True returned; on a CRC
    ''' or status error m_ErrorCode is set, RxData is left untouched and False returned. Port
    ''' failures and timeouts thrown below are not caught here.
    ''' </summary>
    Private Function InterpretResponse(ByVal TxData() As Byte, ByRef RxData() As Byte) As Boolean
        Dim BytesWritten As Integer = 0
        Dim DataSize As Integer
        Dim TCRC As Integer
        Dim PPState As Integer = 0
        Dim PackFound As Boolean = False
        Dim ErrFlag As Boolean = False
        ' An upper bound of TxData.Length + 3 gives TxData.Length + 4 bytes: start byte, zero
        ' byte, payload and two CRC bytes. Example: TxData {0x0C, 0x00} becomes a 6-byte frame.
        Dim TxBuff(TxData.Length + 3) As Byte
        Dim Buff(0) As Byte

        TxBuff(0) = &H2
        TxBuff(1) = &H0

        Array.Copy(TxData, 0, TxBuff, 2, TxData.Length)

        ' The CRC covers TxData only, not the 0x02 and 0x00 placed ahead of it.
        TCRC = Crc16(0, TxData.Length, TxData)
        TxBuff(TxData.Length + 2) = Convert.ToByte((TCRC >> 8) And &HFF)
        TxBuff(TxData.Length + 3) = Convert.ToByte(TCRC And &HFF)
        DataSize = TxBuff.Length

        ' Three passes of a small state machine: 0 writes, 1 reads and parses, 2 ends the loop.
        ' Error paths leave through Exit Function, so state 2 is reached only on success.
        Do While PackFound = False And ErrFlag = False
            Select Case PPState
                Case 0
                    PPState += 1
                    ' Both purges drop stale input and any unsent output, so the frame read next
                    ' belongs to this request.
                    PurgeComm(m_ComPortHandle, PURGE_RXCLEAR)
                    PurgeComm(m_ComPortHandle, PURGE_TXCLEAR)
                    If WriteFile(m_ComPortHandle, TxBuff, TxBuff.Length, BytesWritten, 0) = 0 Then
                        m_ErrorCode = Marshal.GetLastWin32Error()
                        Throw New Exception("Serial Port Failure: " & m_ErrorCode)
                    End If
                Case 1
                    ' 2500 ms is the budget for the whole reply frame; ReadDataInput throws rather
                    ' than returning when it runs out.
                    ReadDataInput(Buff, 2500)
                    PPState += 1

                    ' ReadDataInput returns only complete frames of at least six bytes, so this
                    ' test passes whenever control reaches it.
                    If Buff.Length >= 4 Then
                        ' The last two bytes are the received CRC, high byte first as in requests;
                        ' it is checked over indexes 1 to Length - 3, everything after 0x02 except
                        ' the CRC itself. Example: a 9-byte reply is checked over indexes 1 to 6.
                        TCRC = (CInt(Buff(Buff.Length - 2)) << 8) + Buff(Buff.Length - 1)
                        If TCRC <> Crc16(1, Buff.Length - 2, Buff) Then
                            ' CRC Error
                            m_ErrorCode = -3

                            InterpretResponse = False
                            Exit Function
                        End If

                        ' Index 2 is the status byte: 0x80 and above is stored as the error code,
                        ' so 0x87 becomes 135, which ReaderStatus shows as No Tag Present.
                        If Buff(2) >= &H80 Then
                            ' ErrorResponse
                            m_ErrorCode = Buff(2)

                            InterpretResponse = False
                            Exit Function
                        Else
                            ' Index 3 is the data length; the value 0xFF makes the size come from
                            ' the frame length instead.
                            DataSize = Buff(3)
                            If DataSize = &HFF Then
                                DataSize = Buff.Length - 7
                            End If

                            ' With no data bytes RxData is not replaced, so callers see the array
                            ' they passed in, usually a single zero byte; ScanRF and the C240
                            ' password checks then read that zero.
                            If DataSize > 0 Then
                                ReDim RxData(DataSize - 1)
                                Array.Copy(Buff, 4, RxData, 0, DataSize)
                            End If

                            m_ErrorCode = NO_ERROR
                        End If
                    End If
                Case 2
                    PackFound = True
            End Select
        Loop

        InterpretResponse = True
    End Function

    ''' <summary>
    ''' Text for the shared m_ErrorCode through GetCom_Status; it reflects whatever the last
    ''' operation stored, including Win32 error numbers from opening or closing the port.
    ''' </summary>
    Public ReadOnly Property ReaderStatus() As String
        Get
            ReaderStatus = GetCom_Status(m_ErrorCode)
        End Get
    End Property

    ''' <summary>
    ''' Get sends 0x07 with no payload and returns the first reply byte, or 0 when the reader
    ''' reports an error or sends no data. Set sends 0x07 with the two bytes 0x30 and the value and
    ''' ignores the outcome, so a refused write shows only through ReaderStatus.
    ''' </summary>
    Public Property IO() As Byte
        Get
            Dim RespLen As Integer
            Dim TxData(1) As Byte
            Dim RxData(0) As Byte

            If IsComOpen = False Then
                Throw New InvalidOperationException("No Open Communications")
            Else
                RespLen = 0

                TxData(0) = &H7
                TxData(1) = &H0

                If InterpretResponse(TxData, RxData) Then
                    RespLen = RxData(0)
                End If

                Return CByte(RespLen)
            End If
        End Get
        Set(ByVal value As Byte)
            Dim TxData(3) As Byte
            Dim RxData(0) As Byte

            If IsComOpen = False Then
                Throw New InvalidOperationException("No Open Communications")
            Else
                TxData(0) = &H7
                TxData(1) = &H2
                TxData(2) = &H30
                TxData(3) = value

                InterpretResponse(TxData, RxData)
            End If
        End Set
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            IsConnected = IsComOpen
        End Get
    End Property

    ''' <summary>
    ''' A fixed string; nothing is asked of the reader.
    ''' </summary>
    Public ReadOnly Property DLLVersion() As String
        Get
            DLLVersion = ("2.0 - Serial Interface 1.2")
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when the port is closed or the reader reports an error. It prints reply bytes 0,
    ''' 1 and 3 in decimal, skipping byte 2: a reply of 2, 1, 0, 5 gives "2_1_5". The reply must
    ''' carry at least four data bytes, or the index raises IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property GetVersion() As String
        Get
            Dim TxData(1) As Byte
            Dim RxData(0) As Byte

            If IsComOpen = False Then
                GetVersion = ""
            Else
                TxData(0) = &HB
                TxData(1) = &H0

                If InterpretResponse(TxData, RxData) Then
                    'Format M_V_B
                    GetVersion = (String.Format("{0}_{1}_{2}", RxData(0), RxData(1), RxData(3)))
                Else
                    GetVersion = ""
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds text from the reply bytes after the first two, one character per byte through Chr.
    ''' With two or fewer data bytes the loop does not run and the result is Nothing rather than "".
    ''' </summary>
    Public ReadOnly Property ReaderIdentification() As String
        Get
            Dim RspStr As String = Nothing
            Dim TxData(1) As Byte
            Dim RxData() As Byte
            Dim Ix As Integer

            RxData = New Byte((0)) {}
            If IsComOpen = False Then
                ReaderIdentification = ""
            Else
                TxData(0) = &H60
                TxData(1) = &H0

                If InterpretResponse(TxData, RxData) Then
                    For Ix = 2 To RxData.Length - 1
                        RspStr = RspStr & Chr(RxData(Ix))
                    Next
                    'Format String (don't know format)

                    ReaderIdentification = RspStr
                Else
                    ReaderIdentification = ""
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps a code to text. The table does not care where a code came from: reader status bytes,
    ''' first reply bytes stored by the ISO methods, codes set by methods here and Win32 error
    ''' numbers are all looked up alike. Several entries share text, such as 160 and 163, or 227 and
    ''' 999. Anything unlisted yields "Error = " plus the number, for example "Error = 42".
    ''' </summary>
    Private ReadOnly Property GetCom_Status(ByVal ErrCode As Integer) As String
        Get
            Select Case ErrCode
                ' Case Is = n is an exact match, so the order of entries does not matter; 227
                ' listed after 999 still matches.
                Case Is = -8
                    GetCom_Status = ("No Open Communications")
                    Exit Property

                Case Is = -4
                    GetCom_Status = ("Timeout")
                    Exit Property

                Case Is = -3
                    GetCom_Status = ("CRC Error")
                    Exit Property

                Case Is = -2
                    GetCom_Status = ("Serial Port Timeout")
                    Exit Property

                Case Is = -1
                    GetCom_Status = ("Invalid Response")
                    Exit Property

                Case Is = 0
                    GetCom_Status = ("No Error")
                    Exit Property

                Case Is = 1
                    GetCom_Status = ("Communications Error")
                    Exit Property

                Case Is = 2
                    GetCom_Status = ("Hardware Error")
                    Exit Property

                Case Is = 15
                    GetCom_Status = ("Execute Command  Error")
                    Exit Property

                Case Is = 55
                    GetCom_Status = ("Bad Parameter")
                    Exit Property

                Case Is = 128
                    GetCom_Status = ("Reset Command Error")
                    Exit Property

                Case Is = 129
                    GetCom_Status = ("Reset Failure")
                    Exit Property

                Case Is = 130
                    GetCom_Status = ("Motor Command Error")
                    Exit Property

                Case Is = 131
                    GetCom_Status = ("Configuration File Error")
                    Exit Property

                Case Is = 133
                    GetCom_Status = ("Door Command Error")
                    Exit Property

                Case Is = 134
                    GetCom_Status = ("Illegal Command")
                    Exit Property

                Case Is = 135
                    GetCom_Status = ("No Tag Present")
                    Exit Property

                Case Is = 136
                    GetCom_Status = ("Select Command Error")
                    Exit Property

                Case Is = 138
                    GetCom_Status = ("Checksum Error")
                    Exit Property

                Case Is = 139
                    GetCom_Status = ("Version Command Error")
                    Exit Property

                Case Is = 140
                    GetCom_Status = ("Motor Error")
                    Exit Property

                Case Is = 141
                    GetCom_Status = ("Input Command Error")
                    Exit Property

                Case Is = 142
                    GetCom_Status = ("Multiple Tags in Field")
                    Exit Property

                Case Is = 150
                    GetCom_Status = ("File System Error")
                    Exit Property

                Case Is = 160
                    GetCom_Status = ("Data Lost")
                    Exit Property

                Case Is = 162
                    GetCom_Status = ("Invalid File Ptr")
                    Exit Property

                Case Is = 163
                    GetCom_Status = ("Data Lost")
                    Exit Property

                Case Is = 164
                    GetCom_Status = ("Illegal Sector")
                    Exit Property

                Case Is = 171
                    GetCom_Status = ("Chip Select Error")
                    Exit Property

                Case Is = 175
                    GetCom_Status = ("Illegal Block")
                    Exit Property

                Case Is = 192
                    GetCom_Status = ("Too Many Tags Error")
                    Exit Property

                Case Is = 193
                    GetCom_Status = ("Stamped Tag Count Error")
                    Exit Property

                Case Is = 194
                    GetCom_Status = ("Time Slot Error")
                    Exit Property

                Case Is = 195
                    GetCom_Status = ("Time Slots Shorted")
                    Exit Property

                Case Is = 196
                    GetCom_Status = ("Recover Command Error")
                    Exit Property

                Case Is = 197
                    GetCom_Status = ("Read Command Error")
                    Exit Property

                Case Is = 198
                    GetCom_Status = ("Illegal Block Number")
                    Exit Property

                Case Is = 199
                    GetCom_Status = ("Block Page Boundary")
                    Exit Property

                Case Is = 200
                    GetCom_Status = ("Read Block Failed")
                    Exit Property

                Case Is = 201
                    GetCom_Status = ("Missing Close Paren")
                    Exit Property

                Case Is = 202
                    GetCom_Status = ("Execute Command Error")
                    Exit Property

                Case Is = 203
                    GetCom_Status = ("Configure Error")
                    Exit Property

                Case Is = 204
                    GetCom_Status = ("Format Command Error")
                    Exit Property

                Case Is = 205
                    GetCom_Status = ("Illegal Format")
                    Exit Property

                Case Is = 206
                    GetCom_Status = ("Tag Not Present")
                    Exit Property

                Case Is = 208
                    GetCom_Status = ("Close Door First")
                    Exit Property

                Case Is = 209
                    GetCom_Status = ("Reserved")
                    Exit Property

                Case Is = 210
                    GetCom_Status = ("Reserved")
                    Exit Property

                Case Is = 211
                    GetCom_Status = ("Reserved")
                    Exit Property

                Case Is = 224
                    GetCom_Status = ("Door Interlock Engaged")
                    Exit Property

                Case Is = 250
                    GetCom_Status = ("Password Set Error")
                    Exit Property

                Case Is = 251
                    GetCom_Status = ("Protection Set Error")
                    Exit Property

                Case Is = 252
                    GetCom_Status = ("ReadMem Command Error")
                    Exit Property

                Case Is = 301
                    GetCom_Status = ("Time Slot Fault")
                    Exit Property

                Case Is = 302
                    GetCom_Status = ("Program Error")
                    Exit Property

                Case Is = 998
                    GetCom_Status = ("Read Timeout")
                    Exit Property

                Case Is = 999
                    GetCom_Status = ("Write Timeout")
                    Exit Property

                Case Is = 227
                    GetCom_Status = ("Write Timeout")
                    Exit Property

                Case Else
                    GetCom_Status = String.Format("Error = {0}", ErrCode)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Opens COMn: exclusively, sets 8 data bits, no parity and one stop bit at m_BaudRate,
    ''' installs timeouts, clears the buffers, waits 250 ms and turns the RF field on. True comes
    ''' back only when all of that succeeds. When a handle is already stored it does nothing and
    ''' returns the current IsComOpen.
    ''' </summary>
    Public Function OpenReader(ByVal Port As Integer) As Boolean
        Dim EIndx As Integer
        Dim DeviceName As String
        Dim DCBData As DCB
        Dim Timeouts As COMMTIMEOUTS

        DCBData = Nothing
        Timeouts = Nothing
        ' Only the low byte of Port is used, so 3 and 259 both open "COM3:"; after masking the
        ' value cannot be negative, and 100 to 255 are refused.
        EIndx = Port And &HFF
        DeviceName = String.Format("COM{0}:", EIndx)
        m_ErrorCode = NO_ERROR
        If (m_ComPortHandle = -1) Then
            If ((EIndx < 0) OrElse (EIndx > 99)) Then
                Return False
            Else
                ' GENERIC_READ + GENERIC_WRITE is -2147483648 + 1073741824 = -1073741824, the bit
                ' pattern 0xC0000000 that asks for both; share mode 0 keeps other handles off the
                ' port.
                m_ComPortHandle = CreateFileW(DeviceName, (GENERIC_READ + GENERIC_WRITE), 0, 0, OPEN_EXISTING, 0, 0)
                If (m_ComPortHandle = -1) Then
                    m_ErrorCode = Marshal.GetLastWin32Error()
                    Return False
                End If

                EscapeCommFunction(m_ComPortHandle, CLRIR)
                ' The current state is read first so only baud rate, byte size, parity and stop
                ' bits change; every other DCB field goes back as read.
                GetCommState(m_ComPortHandle, DCBData)
                DCBData.BaudRate = m_BaudRate
                DCBData.ByteSize = 8
                DCBData.Parity = 0
                ' 0 is ONESTOPBIT in the Win32 DCB, not zero stop bits.
                DCBData.StopBits = 0
                ' A failure here or at SetCommTimeouts returns False with the handle still stored,
                ' and OpenReader opens only when the handle is -1, so CloseReader has to run
                ' before another attempt.
                If (SetCommState(m_ComPortHandle, DCBData) = 0) Then
                    MessageBox.Show("Error setting up Serial Port", "HH Draw", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    m_ErrorCode = Marshal.GetLastWin32Error()
                    Return False
                End If

                GetCommTimeouts(m_ComPortHandle, Timeouts)
                ' Under Win32 rules a one-byte read with these values waits about 10 × 1 + 1000 ms
                ' before returning empty, which ReadDataInput treats as a retry; writes get 10 ms
                ' per byte plus 1000 ms.
                Timeouts.ReadIntervalTimeout = Integer.MaxValue
                Timeouts.ReadTotalTimeoutConstant = 1000
                Timeouts.ReadTotalTimeoutMultiplier = 10
                Timeouts.WriteTotalTimeoutConstant = 1000
                Timeouts.WriteTotalTimeoutMultiplier = 10
                If (SetCommTimeouts(m_ComPortHandle, Timeouts) = 0) Then
                    MessageBox.Show("Error setting Timeouts - Please Try Again", "HH Draw", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    m_ErrorCode = Marshal.GetLastWin32Error()
                    Return False
                End If

                PurgeComm(m_ComPortHandle, PURGE_RXCLEAR)
                PurgeComm(m_ComPortHandle, PURGE_TXCLEAR)
                Thread.Sleep(250)
                ' IsComOpen must be True before TurnRFOn, which throws on a closed port; if the RF
                ' command fails, CloseReader clears it again, and an exception is rethrown after
                ' closing.
                IsComOpen = True
                Try
                    If (TurnRFOn() = False) Then
                        CloseReader()
                    End If
                Catch ex As Exception
                    CloseReader()
                    Throw
                End Try
            End If
        End If

        Return IsComOpen
    End Function

    ''' <summary>
    ''' Accepts only 4800, 9600, 19200 or 38400; any other rate returns False without touching the
    ''' port. The chosen rate stays in m_BaudRate, and it is not applied to a port that is already
    ''' open.
    ''' </summary>
    Public Function OpenReader(ByVal Port As Integer, ByVal BaudRate As Integer) As Boolean
        Select Case BaudRate
            Case 4800
                m_BaudRate = 4800
            Case 9600
                m_BaudRate = 9600
            Case 19200
                m_BaudRate = 19200
            Case 38400
                m_BaudRate = 38400
            Case Else
                Return False
        End Select

        Return OpenReader(Port)
    End Function

    ''' <summary>
    ''' Clears m_ErrorCode, closes the handle if one is stored, and clears IsComOpen in Finally
    ''' whatever happens; no RF-off command is sent. If CloseHandle fails, its Win32 error is kept
    ''' and the handle stays stored, so OpenReader will not reopen until a later close succeeds.
    ''' </summary>
    Public Sub CloseReader()
        ' Close the reader and the comm port

        m_ErrorCode = 0

        Try
            If m_ComPortHandle <> -1 Then
                If Not Convert.ToBoolean(CloseHandle(m_ComPortHandle)) Then
                    m_ErrorCode = Marshal.GetLastWin32Error()
                Else
                    m_ComPortHandle = -1
                End If
            End If
        Catch ex As Exception
        Finally
            IsComOpen = False
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other commands the payload is the single byte 0x0F with no length byte after it;
    ''' the result is InterpretResponse's verdict.
    ''' </summary>
    Public Function ResetReader() As Boolean
        ' resets the reader hardware
        Dim RspStr(0) As Byte
        Dim CmdStr(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            CmdStr(0) = (&HF)

            ResetReader = InterpretResponse(CmdStr, RspStr)
        End If
    End Function

#Region "************************ RF Special Functions ************************************"

    ''' <summary>
    ''' Command 0x0C with an empty payload; OpenReader calls it as its last step and closes the port
    ''' if it fails.
    ''' </summary>
    Public Function TurnRFOn() As Boolean
        ' turns on the radio frequency of the reader
        Dim RspStr(0) As Byte
        Dim CmdStr(1) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            CmdStr(0) = &HC
            CmdStr(1) = &H0

            TurnRFOn = InterpretResponse(CmdStr, RspStr)
        End If
    End Function

    ''' <summary>
    ''' Command 0x0D with an empty payload, built like TurnRFOn's frame.
    ''' </summary>
    Public Function TurnRFOff() As Boolean
        ' turns off the radio frequency of the reader
        Dim RspStr(0) As Byte
        Dim CmdStr(1) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            CmdStr(0) = &HD
            CmdStr(1) = &H0

            TurnRFOff = InterpretResponse(CmdStr, RspStr)
        End If
    End Function

    ''' <summary>
    ''' Sends command 0 with the one-byte payload 0x12 and, when the first reply byte is nonzero,
    ''' returns it as the tag type. An empty reply leaves RX_Data as its initial zero byte, which
    ''' reads as no tag. Unlike SetTagType it leaves m_currTagType alone.
    ''' </summary>
    Public Function ScanRF(ByRef RFTagType As TagType) As Boolean
        ' if there is a tag present then returns Tag Type,if no tag present, returns NOTAG
        Dim TX_Data(2) As Byte
        Dim RX_Data(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            RFTagType = TagType.NOTAG
            TX_Data(0) = 0
            TX_Data(1) = 1
            TX_Data(2) = &H12

            If InterpretResponse(TX_Data, RX_Data) Then
                If RX_Data.Length >= 1 Then
                    If RX_Data(0) <> 0 Then
                        ' The byte is converted to TagType as it stands, so a value outside the
                        ' enum passes through.
                        RFTagType = RX_Data(0)
                        Return True
                    End If
                End If
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the same command 0 as ScanRF but sends the requested TagType as the payload. A nonzero
    ''' first reply byte is stored in m_currTagType and True returned; an error reply, an empty
    ''' reply or a zero byte leaves NOTAG and returns False.
    ''' </summary>
    Public Function SetTagType(ByVal RFTagType As TagType) As Boolean
        Dim TX_Data(2) As Byte
        Dim RX_Data(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            m_currTagType = TagType.NOTAG

            TX_Data(0) = 0
            TX_Data(1) = 1
            TX_Data(2) = RFTagType

            If InterpretResponse(TX_Data, RX_Data) Then
                If RX_Data.Length >= 1 Then
                    If RX_Data(0) <> 0 Then
                        m_currTagType = RX_Data(0)
                        Return True
                    End If
                End If
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Asks for CAUTO through SetTagType and returns the type the reader answers with, or NOTAG; it
    ''' reads the m_currTagType that SetTagType has just written, and like it throws on a closed
    ''' port.
    ''' </summary>
    Public Function CheckTagPresent() As TagType
        ' if there is a tag present then returns Tag Type,if no tag present, returns NOTAG

        If SetTagType(TagType.CAUTO) Then
            CheckTagPresent = m_currTagType
        Else
            CheckTagPresent = TagType.NOTAG
        End If

    End Function

#End Region

#Region "7 Bytes Chip Type 1"

    ''' <summary>
    ''' Sends command 1 with payload 0, 1 and needs exactly 8 reply bytes, which become IDByte and a
    ''' 16-character uppercase hex IDString; bytes 01 AB … give an IDString starting "01AB". TagID
    ''' is reset to an empty structure first, so after False its IDByte is Nothing.
    ''' </summary>
    Public Function C210ReadTagID(ByRef TagID As RFIDTag) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TagID = Nothing

            TxData(0) = 1
            TxData(1) = 2
            TxData(2) = 0
            TxData(3) = 1

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 8 Then
                    TagID = New RFIDTag(7)
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

        ' Reached only after the 8-byte check, so the copy fills IDByte exactly.
        Array.Copy(RxData, 0, TagID.IDByte, 0, 8)

        For Each ID As Byte In TagID.IDByte
            TagID.IDString = TagID.IDString & ID.ToString(("X2"))
        Next

        Return True
    End Function

#End Region

#Region "7 Bytes Chip Type 2 (not used yet)"

    ''' <summary>
    ''' Sends the same frame as C210ReadTagID and unpacks the reply the same way.
    ''' </summary>
    Public Function C240ReadTagID(ByRef TagID As RFIDTag) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TagID = Nothing

            TxData(0) = 1
            TxData(1) = 2
            TxData(2) = 0
            TxData(3) = 1

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 8 Then

                    ' Let's inizialize our TagID
                    TagID = New RFIDTag(7)
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

        Array.Copy(RxData, 0, TagID.IDByte, 0, 8)

        For Each ID As Byte In TagID.IDByte
            TagID.IDString = TagID.IDString & ID.ToString(("X2"))
        Next

        Return True
    End Function

    ''' <summary>
    ''' The address byte puts the block in the high nibble and page 0 in the low nibble, so Block 3
    ''' sends 0x30; the last byte is 4, the form C240ReadTagBuffer treats as a 32-byte block. Blocks
    ''' 1 to 7 are accepted here, while C240ReadBlockPage also allows 0. BlockData receives whatever
    ''' length the reply carries.
    ''' </summary>
    Public Function C240ReadBlock(ByVal Block As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Block < 1 OrElse Block > 7 Then
            Throw New ArgumentException("Block number out of range [1..7]", NameOf(Block))
        Else
            BlockData = Nothing

            TxData(0) = 1
            TxData(1) = 2
            TxData(2) = CByte((Block << 4) + 0)
            TxData(3) = 4

            If InterpretResponse(TxData, RxData) Then
                ReDim BlockData(RxData.Length - 1)
                Array.Copy(RxData, 0, BlockData, 0, RxData.Length)

                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads one page: the address byte is Block * 16 + Page, so Block 2 Page 3 sends 0x23, and the
    ''' last byte 1 is the form C240ReadTagBuffer treats as 8 bytes. BlockData receives whatever
    ''' length the reply carries.
    ''' </summary>
    Public Function C240ReadBlockPage(ByVal Block As Integer, ByVal Page As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Block < 0 OrElse Block > 7 Then
            Throw New ArgumentException("Block number out of range [0..7]", NameOf(Block))
        ElseIf Page < 0 OrElse Page > 3 Then
            Throw New ArgumentException("Page number out of range [0..3]", NameOf(Page))
        Else
            BlockData = Nothing

            TxData(0) = 1
            TxData(1) = 2
            TxData(2) = CByte((Block << 4) + Page)
            TxData(3) = 1

            If InterpretResponse(TxData, RxData) Then
                ReDim BlockData(RxData.Length - 1)
                Array.Copy(RxData, 0, BlockData, 0, RxData.Length)

                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes one 8-byte page with command 3 and 9 following bytes, the address and then the data.
    ''' The address adds 8 to Block * 16 + Page, so Block 2 Page 1 sends 0x29. ReDim Preserve gives
    ''' the parameter a new 8-byte array, padding short data with zeros and dropping bytes past 8,
    ''' and leaves the caller's array as it was.
    ''' </summary>
    Public Function C240WriteBlockPage(ByVal Block As Integer, ByVal Page As Integer, ByVal BlockData() As Byte) As Boolean
        Dim TxData(10) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Block < 0 OrElse Block > 7 Then
            Throw New ArgumentException("Block number out of range [0..7]", NameOf(Block))
        ElseIf Page < 0 OrElse Page > 3 Then
            Throw New ArgumentException("Page number out of range [0..3]", NameOf(Page))
        Else
            ReDim Preserve BlockData(7)

            TxData(0) = 3
            TxData(1) = 9
            TxData(2) = CByte(((Block << 4) + 8) + Page)

            Array.Copy(BlockData, 0, TxData, 3, BlockData.Length)

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

    ''' <summary>
    ''' Reads address 0x01 (block 0, page 1) and needs exactly 8 reply bytes, returned as decimal
    ''' values joined by dashes, such as "1-2-3-4-5-6-7-8". C240ReadProtection sends the same frame.
    ''' </summary>
    Public Function C240ReadAccessRights(ByRef AccessRights As String) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            AccessRights = Nothing

            TxData(0) = &H1
            TxData(1) = &H2
            TxData(2) = &H1
            TxData(3) = &H1

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 8 Then
                    AccessRights = String.Format("{0}-{1}-{2}-{3}-{4}-{5}-{6}-{7}", RxData(0), RxData(1), RxData(2), RxData(3), RxData(4), RxData(5), RxData(6), RxData(7))
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Presents an 8-byte password with command 2 at address 8 + PasswordToCheck. A reader error
    ''' returns False with its status in m_ErrorCode. Otherwise the reply counts as a refusal only
    ''' when its first byte is nonzero and its second is not 11, which sets 250 (Password Set
    ''' Error). An empty reply leaves RxData as one zero byte and counts as accepted.
    ''' </summary>
    Public Function C240CheckPassword(ByVal PasswordToCheck As C240Password, ByVal Password() As Byte) As Boolean
        Dim TxData(10) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf PasswordToCheck <> 0 AndAlso PasswordToCheck <> 1 Then
            Throw New ArgumentException("Password to check out of range [0..1]", NameOf(PasswordToCheck))
        Else
            ' Same fit to 8 bytes in a fresh array as in C240WriteBlockPage; the caller's array
            ' keeps its length.
            ReDim Preserve Password(7)

            TxData(0) = &H2
            TxData(1) = &H9
            TxData(2) = CByte(&H8 + CByte(PasswordToCheck))

        End If

        Array.Copy(Password, 0, TxData, 3, Password.Length)

        If InterpretResponse(TxData, RxData) Then
            ' AndAlso skips index 1 when byte 0 is zero; a nonzero first byte needs a second reply
            ' byte to be present.
            If RxData(0) <> 0 AndAlso RxData(1) <> 11 Then
                m_ErrorCode = 250

                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Two steps in order: present C240Key as password 0, then write DefKeyByte with address 0x09.
    ''' The second command is sent only if the first was not refused, and a refusal of the second
    ''' sets 251 (Protection Set Error).
    ''' </summary>
    Public Function C240ClearAccessRights() As Boolean
        Dim TxData(10) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ' First frame is the C240CheckPassword request for password 0, carrying C240Key as the
            ' password.
            TxData(0) = 2
            TxData(1) = 9
            TxData(2) = 8

            Array.Copy(C240Key, 0, TxData, 3, C240Key.Length)

            If InterpretResponse(TxData, RxData) Then
                If RxData(0) <> 0 AndAlso RxData(1) <> 11 Then
                    m_ErrorCode = 250

                    Return False
                End If
            Else
                Return False
            End If
        End If

        ' Now let's reset the keybyte
        TxData(0) = &H3
        ' Second frame is the one C240WriteProtection builds, address 9 with 8 data bytes, filled
        ' here from DefKeyByte; all 11 bytes of the reused TxData are overwritten.
        TxData(1) = &H9
        TxData(2) = &H9

        Array.Copy(DefKeyByte, 0, TxData, 3, DefKeyByte.Length)

        ' RxData is shared by both steps, and InterpretResponse replaces it only when a reply
        ' carries data, so the test below reads the first reply's bytes if the second has none.
        If InterpretResponse(TxData, RxData) Then
            If RxData(0) <> 0 AndAlso RxData(1) <> 11 Then
                m_ErrorCode = 251

                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Reads BytesToRead bytes starting at an 8-byte section, four sections to a block: Section \ 4
    ''' is the block and Section Mod 4 the page. A partial first block is read a page at a time,
    ''' then whole 32-byte blocks follow until enough has arrived, and the surplus is cut off.
    ''' Sections 4 to 31 cover blocks 1 to 7, and (32 - Section) * 8 is exactly the space from
    ''' Section to the end of block 7, so reads stay within it and within the 224-byte buffer.
    ''' </summary>
    Public Function C240ReadTagBuffer(ByVal Section As Integer, ByVal BytesToRead As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData(3) As Byte
        Dim RxData() As Byte
        Dim RxBuffer(223) As Byte
        Dim RcvdBytes As Integer
        Dim StartBlock As Integer
        Dim Fract As Double
        Dim StartSection As Integer
        Dim TSec As Integer
        Dim TByte As Integer
        Dim Done As Boolean

        If Section < 4 Or Section > 31 Then
            Throw New ArgumentException("Section address out of range [4..31]", NameOf(Section))
        ElseIf BytesToRead > ((32 - Section) * 8) Then
            Throw New ArgumentException("Trying to read more than (32 - Section) * 8 bytes", NameOf(BytesToRead))
        Else
            BlockData = Nothing
        End If

        ' Calculate which is our first block
        Fract = (Section Mod 4) / 4
        ' Example: Section 6 gives block 1 here and StartSection 2 below; Fract * 4 just recovers
        ' Section Mod 4.
        StartBlock = Section \ 4

        ' Calculate which is our first section inside the first block
        StartSection = CInt(Fract * 4)

        ' These checks come after the section checks, so a bad Section throws ArgumentException
        ' even on a closed port; BytesToRead 0 passes the first checks and is refused here.
        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf BytesToRead < 1 Or BytesToRead > 224 Then
            Throw New ArgumentException("Bytes to read range are [1..224]", NameOf(BytesToRead))
        Else
            RcvdBytes = 0
            Done = False

            ' Example, Section 6 and 40 bytes: pages 0x12 and 0x13 bring 16 bytes, StartBlock
            ' becomes 2, block 2 brings 32 more for 48, and the first 40 are returned.
            If StartSection <> 0 Then
                For TByte = StartSection To 3
                    TxData(0) = &H1
                    TxData(1) = &H2
                    TxData(2) = (StartBlock << 4) + TByte
                    TxData(3) = &H1

                    If InterpretResponse(TxData, RxData) Then
                        ' Each page reply has to hold at least 8 bytes for this copy.
                        Array.Copy(RxData, 0, RxBuffer, RcvdBytes, 8)
                        RcvdBytes += 8

                        If RcvdBytes >= BytesToRead Then
                            Done = True

                            Exit For
                        End If
                    Else
                        Return False
                    End If
                Next
                ' Moves past the partly read block; the Done test below skips block reads when the
                ' pages were enough.
                StartBlock += 1
            End If

            If Not Done Then
                ' The byte limit checked above makes the loop finish by block 7, before the upper
                ' bound of 8.
                For TSec = StartBlock To 8
                    TxData(0) = &H1
                    TxData(1) = &H2
                    TxData(2) = (TSec << 4)
                    TxData(3) = &H4

                    If InterpretResponse(TxData, RxData) Then
                        Array.Copy(RxData, 0, RxBuffer, RcvdBytes, 32)
                        RcvdBytes += 32

                        If RcvdBytes >= BytesToRead Then
                            Done = True

                            Exit For
                        End If
                    Else
                        Return False
                    End If
                Next
            End If

            ' Trims to the requested count; RxBuffer can hold up to 31 extra bytes from the last
            ' block read.
            ReDim BlockData(BytesToRead - 1)
            Array.Copy(RxBuffer, 0, BlockData, 0, BytesToRead)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes from Section onward with C240WriteBlockPage's frame, one 8-byte page per request.
    ''' BytesToWrite is rounded up to a multiple of 8 and BlockData fitted to that length with zero
    ''' padding in a local copy. The first block starts at Section Mod 4, later blocks at page 0. A
    ''' refused page returns False at once, leaving earlier pages written.
    ''' </summary>
    Public Function C240WriteTagBuffer(ByVal Section As Integer, ByVal BytesToWrite As Integer, ByVal BlockData() As Byte) As Boolean
        Dim TxData(10) As Byte
        Dim RxData() As Byte
        Dim TxBuffer(7) As Byte
        Dim SentBytes As Integer
        Dim StartBlock As Integer
        Dim Fract As Double
        Dim StartSection As Integer
        Dim TSec As Integer
        Dim TByte As Integer
        Dim Done As Boolean

        If Section < 4 Or Section > 31 Then
            Throw New ArgumentException("Section address out of range [4..31]", NameOf(Section))
        ElseIf BytesToWrite > ((32 - Section) * 8) Then
            Throw New ArgumentException("Trying to read more than (32 - Section) * 8 bytes", NameOf(BytesToWrite))
            ' Should pad with 0x0  bytes 
        Else
            ' Example: 20 bytes become 24, three pages. Rounding cannot pass the limit, since (32
            ' - Section) * 8 is itself a multiple of 8.
            Do While BytesToWrite Mod 8 <> 0
                BytesToWrite += 1
            Loop

            ReDim Preserve BlockData(BytesToWrite - 1)

            ' Calculate which is our first block
            Fract = (Section Mod 4) / 4
            StartBlock = Section \ 4

            ' Calculate which is our first section inside the first block
            StartSection = CInt(Fract * 4)
        End If

        ' BytesToWrite is already rounded here; a count of 0 comes through the rounding unchanged
        ' and is refused.
        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf BytesToWrite < 1 Or BytesToWrite > 224 Then
            Throw New ArgumentException("Bytes to read range are [1..224]", "BytesToRead")
        Else
            SentBytes = 0
            Done = False

            ' Example, Section 6 and 24 bytes: pages go to 0x1A and 0x1B in block 1, StartSection
            ' is then reset, and 0x28 in block 2 completes the write.
            For TSec = StartBlock To 8
                ' Done is set inside the page loop, whose Exit For leaves only that loop; this
                ' test stops the block loop as well.
                If Done Then Exit For

                For TByte = StartSection To 3
                    ' SentBytes walks BlockData in 8-byte steps and stays inside the padded
                    ' length, since writing stops once SentBytes reaches BytesToWrite.
                    Array.Copy(BlockData, SentBytes, TxBuffer, 0, 8)

                    TxData(0) = &H3
                    TxData(1) = &H9
                    TxData(2) = CByte(((TSec << 4) + 8) + TByte)

                    Array.Copy(TxBuffer, 0, TxData, 3, 8)

                    If InterpretResponse(TxData, RxData) Then
                        SentBytes += 8

                        ' Writing also stops after 224 bytes, whatever BytesToWrite says.
                        If SentBytes >= 224 Or SentBytes >= BytesToWrite Then
                            Done = True

                            Exit For
                        End If
                    Else
                        Return False
                    End If
                Next

                ' Only the first block can start partway; every later block starts at page 0.
                StartSection = 0
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same request as C240ReadAccessRights; here the reply is formatted with no length check, so
    ''' it needs at least 8 data bytes.
    ''' </summary>
    Public Function C240ReadProtection(ByRef Protection As String) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            Protection = Nothing

            TxData(0) = &H1
            TxData(1) = &H2
            TxData(2) = &H1
            TxData(3) = &H1

            If InterpretResponse(TxData, RxData) Then
                Protection = String.Format("{0}-{1}-{2}-{3}-{4}-{5}-{6}-{7}", RxData(0), RxData(1), RxData(2), RxData(3), RxData(4), RxData(5), RxData(6), RxData(7))
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes 8 bytes at address 9 with command 3, the frame C240ClearAccessRights uses for
    ''' DefKeyByte; the data is fitted to 8 bytes in a local copy.
    ''' </summary>
    Public Function C240WriteProtection(ByVal Protection() As Byte) As Boolean
        Dim TxData(10) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ReDim Preserve Protection(7)

            TxData(0) = &H3
            TxData(1) = &H9
            TxData(2) = &H9

            Array.Copy(Protection, 0, TxData, 3, Protection.Length)

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

#End Region

#Region "5 Bytes Chip"


    ''' <summary>
    ''' Sends command 0x1C with the single Config byte and reports only success; C220ReadBlock and
    ''' C220RecoverTag use the same command with 0x0A and 0x0C.
    ''' </summary>
    Public Function C220ConfigChipRead(ByVal Config As Byte) As Boolean
        Dim TxData(2) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Config < 0 Then
            Throw New ArgumentException("Block number out of range [0..]", NameOf(Config))
        Else
            TxData(0) = &H1C
            TxData(1) = &H1
            TxData(2) = Config

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

    ''' <summary>
    ''' Uses command 0x1C with value 0x0A and needs exactly 10 reply bytes. The 9-byte result is
    ''' reply bytes 0 to 4 followed by 6 to 9; reply byte 5 is left out.
    ''' </summary>
    Public Function C220ReadBlock(ByRef BlockData() As Byte) As Boolean
        Dim TxData(2) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            BlockData = Nothing

            TxData(0) = &H1C
            TxData(1) = &H1
            TxData(2) = &HA

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 10 Then
                    ReDim BlockData(8)
                    Array.Copy(RxData, 0, BlockData, 0, 5)
                    Array.Copy(RxData, 6, BlockData, 5, 4)

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Command 0x1D with 12 following bytes: 0x80, BlockData 0 to 4, two zero bytes, then BlockData
    ''' 5 to 8. BlockData is fitted to 9 bytes in a local copy, the same 5 + 4 split C220ReadBlock
    ''' returns.
    ''' </summary>
    Public Function C220WriteBlock(ByVal BlockData() As Byte) As Boolean
        Dim TxData(13) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = &H1D
            TxData(1) = &HC
            TxData(2) = &H80

            ReDim Preserve BlockData(8)

            Array.Copy(BlockData, 0, TxData, 3, 5)

            TxData(8) = 0
            TxData(9) = 0

            Array.Copy(BlockData, 5, TxData, 10, 4)

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

    ''' <summary>
    ''' Two steps: command 0x1D with twelve zero bytes, then the 0x1C query with 0x0C. Each reply's
    ''' first byte must equal its command byte (0x1D, then 0x1C), or m_ErrorCode becomes 196
    ''' (Recover Command Error). An empty first reply leaves RxData(0) at 0 and fails the test.
    ''' </summary>
    Public Function C220RecoverTag() As Boolean
        ' Tries to recover the tag
        Dim TxData(13) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = &H1D
            TxData(1) = &HC
            TxData(2) = &H0
            TxData(3) = &H0
            TxData(4) = &H0
            TxData(5) = &H0
            TxData(6) = &H0
            TxData(7) = &H0
            TxData(8) = &H0
            TxData(9) = &H0
            TxData(10) = &H0
            TxData(11) = &H0
            TxData(12) = &H0
            TxData(13) = &H0

            If Not InterpretResponse(TxData, RxData) Then
                Return False
            Else
                If RxData(0) <> &H1D Then
                    m_ErrorCode = 196

                    Return False
                Else
                    ' Recheck the tag status
                    ReDim TxData(2)
                    ' ReDim without Preserve has just swapped in a fresh 3-byte array, so nothing
                    ' of the 14-byte frame carries over.
                    TxData(0) = &H1C
                    TxData(1) = &H1
                    TxData(2) = &HC

                    If InterpretResponse(TxData, RxData) Then
                        If RxData(0) <> &H1C Then
                            m_ErrorCode = 196

                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return False
                    End If
                End If
            End If
        End If
    End Function
#End Region

#Region "32 Bytes Chip"
    ''' <summary>
    ''' Sends command 27 with five zero bytes and splits the reply after its first two bytes into
    ''' 4-byte IDs, each shown as four decimal values joined by dashes; TotalTags counts them. The
    ''' reply must be at least 6 bytes, and its length minus 2 a multiple of 4 for every ID to be
    ''' complete.
    ''' </summary>
    Public Function TAGITReadIDs(ByRef TagIDs() As String, ByRef TotalTags As Integer) As Boolean
        Dim RxData(0) As Byte
        Dim TxData(6) As Byte
        Dim MemPointer As Integer
        Dim TotalLen As Integer
        Dim Offset As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TagIDs = Nothing
            TotalTags = 0

            TxData(0) = 27
            TxData(1) = 5
            TxData(2) = 0
            TxData(3) = 0
            TxData(4) = 0
            TxData(5) = 0
            TxData(6) = 0

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length >= 6 Then
                    TotalLen = RxData.Length
                    MemPointer = 0
                    TotalLen -= 2

                    ' Example: a 10-byte reply leaves 8 bytes, 8 / 4 - 1 = 1 gives two slots, and
                    ' the IDs come from indexes 2 to 5 and 6 to 9; the division yields a Double
                    ' that CInt rounds.
                    ReDim TagIDs(CInt(((TotalLen / 4) - 1)))

                    For Offset = 0 To TotalLen - 1 Step 4
                        TagIDs(MemPointer) = String.Format("{0}-{1}-{2}-{3}", RxData(Offset + 2), RxData(Offset + 3), RxData(Offset + 4), RxData(Offset + 5))

                        MemPointer += 1
                    Next

                    TotalTags = MemPointer

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Command 0x19 with no payload; an 8-byte reply gives a 4-byte ID, two code bytes, block size
    ''' and block count. Any other length returns False with TagITInfo left empty. The TAGIT buffer
    ''' methods call this to refresh RF_Types.
    ''' </summary>
    Public Function TAGITReadTagVersion(ByRef TagITInfo As TagITVersion) As Boolean
        Dim TxData(1) As Byte
        Dim RxData() As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            RxData = New Byte((0)) {}
            TagITInfo = Nothing

            TxData(0) = &H19
            TxData(1) = 0

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 8 Then
                    TagITInfo.TagID = String.Format("{0}-{1}-{2}-{3}", RxData(0), RxData(1), RxData(2), RxData(3))
                    TagITInfo.ManufactureCode = RxData(4)
                    TagITInfo.ManufactureCodeVersion = RxData(5)
                    TagITInfo.BlockSize = RxData(6)
                    TagITInfo.TotalBlocks = RxData(7)

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Same command as the other overload (25 is 0x19), with a 4-byte chip address as payload, so
    ''' the length byte is 4. ChipAddress must be exactly 8 hex digits, and Byte.Parse throws
    ''' FormatException on anything else. Example: "0A1B2C3D" sends 0x0A, 0x1B, 0x2C, 0x3D.
    ''' </summary>
    Public Function TAGITReadTagVersion(ByVal ChipAddress As String, ByRef TagITInfo As TagITVersion) As Boolean
        Dim TxData(5) As Byte
        Dim RxData(0) As Byte
        Dim CAddress(3) As Byte
        Dim Indx As Integer
        Dim TP As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf ChipAddress Is Nothing Then
            Throw New ArgumentException("Chip's serial number missing", NameOf(ChipAddress))
        ElseIf ChipAddress.Length <> 8 Then
            Throw New ArgumentException("Wrong chip's serial number", NameOf(ChipAddress))
        Else
            TagITInfo = Nothing
            Indx = 0

            ' Chip's adress is in hex format
            Do While Indx <= 7
                ' Indx steps 0, 2, 4, 6, so TP is exactly 0 to 3 and each character pair fills one
                ' byte in order.
                TP = CInt(Indx / 2)
                CAddress(TP) = Byte.Parse(ChipAddress.Substring(Indx, 2), Globalization.NumberStyles.HexNumber)

                Indx += 2
            Loop

            TxData(0) = 25
        End If

        TxData(1) = 4

        Array.Copy(CAddress, 0, TxData, 2, 4)

        If InterpretResponse(TxData, RxData) Then
            If RxData.Length = 8 Then
                TagITInfo.TagID = String.Format("{0}-{1}-{2}-{3}", RxData(0), RxData(1), RxData(2), RxData(3))
                TagITInfo.ManufactureCode = RxData(4)
                TagITInfo.ManufactureCodeVersion = RxData(5)
                TagITInfo.BlockSize = RxData(6)
                TagITInfo.TotalBlocks = RxData(7)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Command 0x18 with the block number. The reply's first byte comes back as WriteProtected and
    ''' the next four as BlockData, so at least 5 reply bytes are needed. WriteProtected starts at
    ''' -1 and stays -1 when the reader reports an error; the addressed overload starts it at 0.
    ''' </summary>
    Public Function TAGITReadBlock(ByVal Block As Byte, ByRef WriteProtected As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData(2) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            WriteProtected = -1
            BlockData = Nothing

            TxData(0) = &H18
            TxData(1) = &H1
            TxData(2) = Block
        End If

        If InterpretResponse(TxData, RxData) Then
            WriteProtected = RxData(0)

            ReDim BlockData(3)
            Array.Copy(RxData, 1, BlockData, 0, BlockData.Length)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Command 24 (0x18) with 5 following bytes: the four address bytes parsed from ChipAddress,
    ''' then the block. The reply is unpacked as in the unaddressed overload.
    ''' </summary>
    Public Function TAGITReadBlock(ByVal ChipAddress As String, ByVal Block As Byte, ByRef WriteProtected As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData(6) As Byte
        Dim RxData(0) As Byte
        Dim CAddress(3) As Byte
        Dim Indx As Integer
        Dim TP As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf ChipAddress Is Nothing Then
            Throw New ArgumentException("Chip's serial number missing", NameOf(ChipAddress))
        ElseIf ChipAddress.Length <> 8 Then
            Throw New ArgumentException("Wrong chip's serial number", NameOf(ChipAddress))
        Else
            WriteProtected = 0
            BlockData = Nothing
            Indx = 0

            ' Chip's adress is in hex format
            Do While Indx <= 6
                ' The loop stops at 6 here and at 7 in TAGITReadTagVersion, but both visit 0, 2, 4
                ' and 6 and fill the same four bytes.
                TP = CInt(Indx / 2)
                CAddress(TP) = Byte.Parse(ChipAddress.Substring(Indx, 2), Globalization.NumberStyles.HexNumber)

                Indx += 2
            Loop

        End If

        TxData(0) = 24
        TxData(1) = 5

        Array.Copy(CAddress, 0, TxData, 2, 4)

        TxData(6) = Block

        If InterpretResponse(TxData, RxData) Then
            WriteProtected = RxData(0)

            ReDim BlockData(3)
            Array.Copy(RxData, 1, BlockData, 0, BlockData.Length)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Command 26 with 6 following bytes: block, four data bytes, then WriteProtected. BlockData is
    ''' fitted to 4 bytes in a local copy. The 257-byte RxData is replaced if the reply carries
    ''' data; only the Boolean comes back.
    ''' </summary>
    Public Function TAGITWriteBlock(ByVal Block As Byte, ByVal WriteProtected As Byte, ByVal BlockData() As Byte) As Boolean
        Dim TxData(7) As Byte
        Dim RxData(scdMaxBuffer - 1) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ReDim Preserve BlockData(3)

            TxData(0) = 26
            TxData(1) = 6
            TxData(2) = Block

            Array.Copy(BlockData, 0, TxData, 3, BlockData.Length)

            TxData(7) = WriteProtected
        End If

        Return InterpretResponse(TxData, RxData)
    End Function

    ''' <summary>
    ''' Command 26 with 10 following bytes: four address bytes, block, four data bytes and
    ''' WriteProtected, at TxData indexes 2 to 5, 6, 7 to 10 and 11.
    ''' </summary>
    Public Function TAGITWriteBlock(ByVal ChipAddress As String, ByVal Block As Byte, ByVal WriteProtected As Byte, ByVal BlockData() As Byte) As Boolean
        Dim TxData(11) As Byte
        Dim RxData(0) As Byte
        Dim CAddress(3) As Byte
        Dim Indx As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf ChipAddress Is Nothing Then
            Throw New ArgumentException("Chip's serial number missing", NameOf(ChipAddress))
        ElseIf ChipAddress.Length <> 8 Then
            Throw New ArgumentException("Wrong chip's serial number", NameOf(ChipAddress))
        Else
            Indx = 0

            ' Chip's adress is in hex format
            Do While Indx <= 6
                CAddress(CInt(Indx / 2)) = Byte.Parse(ChipAddress.Substring(Indx, 2), Globalization.NumberStyles.HexNumber)

                Indx += 2
            Loop

            ReDim Preserve BlockData(3)

            TxData(0) = 26
            TxData(1) = 10
        End If

        Array.Copy(CAddress, 0, TxData, 2, 4)

        TxData(6) = Block

        Array.Copy(BlockData, 0, TxData, 7, BlockData.Length)

        TxData(11) = WriteProtected

        Return InterpretResponse(TxData, RxData)
    End Function

    ''' <summary>
    ''' Refreshes RF_Types, checks the range against that geometry, then reads block after block
    ''' with TAGITReadBlock, appending four bytes per block until BytesToRead is covered, and
    ''' returns exactly BytesToRead bytes. A failed block returns False with BlockData Nothing.
    ''' </summary>
    Public Function TAGITReadTagBuffer(ByVal StartBlock As Byte, ByVal BytesToRead As Integer, ByRef BlockData() As Byte) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim WProtect As Integer
        Dim SysReturnData() As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not TAGITReadTagVersion(RF_Types) Then
            ' A failed version read ends here, before the range checks that depend on RF_Types.
            Return False
        ElseIf StartBlock > (RF_Types.TotalBlocks - 1) Then
            ' StartBlock must be below TotalBlocks and BytesToRead at most (TotalBlocks -
            ' StartBlock) * BlockSize: with 8 blocks of 4 bytes and StartBlock 6, up to 8 bytes.
            Throw New ArgumentException("Out of range [0.." & RF_Types.TotalBlocks, NameOf(StartBlock))
        ElseIf BytesToRead > ((RF_Types.TotalBlocks - StartBlock) * RF_Types.BlockSize) Then
            Throw New ArgumentException("Trying to read more than (blocks * Len)", NameOf(BytesToRead))
        Else
            Dim RxBuffer(RF_Types.TotalBlocks * RF_Types.BlockSize - 1) As Byte

            BlockData = Nothing

            BPointer = 0

            ' Example: StartBlock 2 and 10 bytes read blocks 2, 3 and 4 for 12 bytes and return
            ' the first 10. Four bytes are taken from each block whatever BlockSize reports, and
            ' the loop ends once enough is in.
            For CBlock = StartBlock To RF_Types.TotalBlocks

                If Not TAGITReadBlock(CByte(CBlock), WProtect, SysReturnData) Then
                    Return False
                Else
                    Array.Copy(SysReturnData, 0, RxBuffer, BPointer, 4)
                    BPointer += 4

                    If BPointer >= BytesToRead Then Exit For
                End If
            Next

            ReDim BlockData(BytesToRead - 1)
            Array.Copy(RxBuffer, 0, BlockData, 0, BytesToRead)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as the unaddressed overload, but each block goes through the addressed
    ''' TAGITReadBlock and m_ErrorCode is cleared before the loop; RF_Types still comes from the
    ''' unaddressed TAGITReadTagVersion.
    ''' </summary>
    Public Function TAGITReadTagBuffer(ByVal ChipAddress As String, ByVal StartBlock As Byte, ByVal BytesToRead As Integer, ByRef BlockData() As Byte) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim WProtect As Integer
        Dim SysReturnData() As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf ChipAddress Is Nothing Then
            Throw New ArgumentException("Chip's serial number missing", NameOf(ChipAddress))
        ElseIf ChipAddress.Length <> 8 Then
            Throw New ArgumentException("Wrong chip's serial number", NameOf(ChipAddress))
        ElseIf Not TAGITReadTagVersion(RF_Types) Then
            Return False
        ElseIf StartBlock > (RF_Types.TotalBlocks - 1) Then
            Throw New ArgumentException("Out of range [0.." & RF_Types.TotalBlocks, NameOf(StartBlock))
        ElseIf BytesToRead > ((RF_Types.TotalBlocks - StartBlock) * RF_Types.BlockSize) Then
            Throw New ArgumentException("Trying to read more than (blocks * Len)", NameOf(BytesToRead))
        Else
            Dim RxBuffer(RF_Types.TotalBlocks * RF_Types.BlockSize - 1) As Byte

            BlockData = Nothing

            BPointer = 0
            m_ErrorCode = 0

            For CBlock = StartBlock To RF_Types.TotalBlocks

                If Not TAGITReadBlock(ChipAddress, CByte(CBlock), WProtect, SysReturnData) Then
                    Return False
                Else
                    Array.Copy(SysReturnData, 0, RxBuffer, BPointer, 4)
                    BPointer += 4

                    If BPointer >= BytesToRead Then Exit For
                End If
            Next

            ReDim BlockData(BytesToRead - 1)
            Array.Copy(RxBuffer, 0, BlockData, 0, BytesToRead)

            Return True
        End If
    End Function
    ''' <summary>
    ''' Refreshes RF_Types, fits BlockData to BytesToWrite, rounds that up to a multiple of 4 with
    ''' zero padding, and writes four bytes per block from StartBlock on. Each block's outcome goes
    ''' into m_ErrorCode as 0 or 1, so a failed block replaces the reader's status with 1
    ''' (Communications Error) and stops the loop.
    ''' </summary>
    Public Function TAGITWriteTagBuffer(ByVal StartBlock As Byte, ByVal BytesToWrite As Integer, ByVal WriteProtection As Byte, ByVal BlockData() As Byte) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim TempBuffer(3) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not TAGITReadTagVersion(RF_Types) Then
            Return False
        ElseIf StartBlock > (RF_Types.TotalBlocks - 1) Then
            Throw New ArgumentException("Out of range [0.." & RF_Types.TotalBlocks, NameOf(StartBlock))
        ElseIf BytesToWrite > ((RF_Types.TotalBlocks - StartBlock) * RF_Types.BlockSize) Then
            Throw New ArgumentException("Trying to write more than (blocks * Len)", NameOf(BytesToWrite))
            ' Should pad with 0x0  bytes 
        Else

            ReDim Preserve BlockData(BytesToWrite - 1)

            ' Example: 10 bytes become 12 over three blocks; the ReDim just above drops anything
            ' past the original count, so only zeros are padded in.
            Do While BytesToWrite Mod 4 <> 0
                BytesToWrite += 1
            Loop

            ReDim Preserve BlockData(BytesToWrite - 1)
            BPointer = 0
        End If

        For CBlock = StartBlock To RF_Types.TotalBlocks
            Array.Copy(BlockData, BPointer, TempBuffer, 0, 4)
            BPointer += 4

            m_ErrorCode = If(TAGITWriteBlock(CByte(CBlock), WriteProtection, TempBuffer), 0, 1)

            If m_ErrorCode <> 0 OrElse (BPointer >= BytesToWrite) Then
                Exit For
            End If
        Next

        Return (m_ErrorCode = 0)
    End Function

    ''' <summary>
    ''' Same preparation as the unaddressed overload; each block goes through the addressed
    ''' TAGITWriteBlock, and a failure returns False at once, keeping the status InterpretResponse
    ''' stored.
    ''' </summary>
    Public Function TAGITWriteTagBuffer(ByVal ChipAddress As String, ByVal StartBlock As Byte, ByVal BytesToWrite As Integer, ByVal WriteProtection As Byte, ByVal BlockData() As Byte) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim TempBuffer(3) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf ChipAddress Is Nothing Then
            Throw New ArgumentException("Chip's serial number missing", NameOf(ChipAddress))
        ElseIf ChipAddress.Length <> 8 Then
            Throw New ArgumentException("Wrong chip's serial number", NameOf(ChipAddress))
        ElseIf Not TAGITReadTagVersion(RF_Types) Then
            Return False
        ElseIf StartBlock > (RF_Types.TotalBlocks - 1) Then
            Throw New ArgumentException("Out of range [0.." & RF_Types.TotalBlocks, NameOf(StartBlock))
        ElseIf BytesToWrite > ((RF_Types.TotalBlocks - StartBlock) * RF_Types.BlockSize) Then
            Throw New ArgumentException("Trying to write more than (blocks * Len)", NameOf(BytesToWrite))
            ' Should pad with 0x0  bytes 
        Else
            ReDim Preserve BlockData(BytesToWrite - 1)

            Do While BytesToWrite Mod 4 <> 0
                BytesToWrite += 1
            Loop

            ReDim Preserve BlockData(BytesToWrite - 1)
        End If

        BPointer = 0

        For CBlock = StartBlock To RF_Types.TotalBlocks
            Array.Copy(BlockData, BPointer, TempBuffer, 0, 4)
            BPointer += 4

            If Not TAGITWriteBlock(ChipAddress, CByte(CBlock), WriteProtection, TempBuffer) Then
                Return False
            Else
                If BPointer >= BytesToWrite Then
                    Exit For
                End If
            End If
        Next

        Return True
    End Function

#End Region

#Region "ISO15693 Chip"

    ''' <summary>
    ''' Sends command 40 with payload 2, 0, 43 and takes the UID from reply bytes 3 to 10, reversed,
    ''' as IDByte and a 16-digit hex IDString. The addressed ISO methods reverse a UID again before
    ''' sending it, so IDs from here can be passed back as they are. A reply of 10 bytes or fewer
    ''' returns False.
    ''' </summary>
    Public Function ISOReadTagID(ByRef TagID As RFIDTag) As Boolean
        Dim TxData(4) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TagID = Nothing

            TxData(0) = 40
            TxData(1) = 3
            TxData(2) = 2
            TxData(3) = 0
            TxData(4) = 43

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length > 10 Then
                    TagID = New RFIDTag(7)

                    ' Reverses in place: reply bytes 3 to 10 of 01 02 … 08 become 08 07 … 01, and
                    ' IDString reads "0807060504030201".
                    Array.Reverse(RxData, 3, 8)
                Else
                    If RxData.Length = 1 Then
                        m_ErrorCode = RxData(0)
                    End If

                    Return False
                End If
            Else
                If RxData.Length = 1 Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        End If

        Array.Copy(RxData, 3, TagID.IDByte, 0, 8)

        For Each ID As Byte In TagID.IDByte
            TagID.IDString = TagID.IDString & ID.ToString(("X2"))
        Next

        Return True
    End Function

    ''' <summary>
    ''' Same request as ISOReadTagID except byte 3 is 1. Needs exactly 16 reply bytes: the UID in 3
    ''' to 10, shown in reverse order as decimal values with dashes, then DSFID, AFI, block count
    ''' less one, block length less one and IC reference in 11 to 15. The ISO buffer methods call
    ''' this first to refresh ISO_Types.
    ''' </summary>
    Public Function ISOGetSystemInfo(ByRef ISOTagInfo As ISOSystemInfo) As Boolean
        Dim TxData(4) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ISOTagInfo = Nothing

            TxData(0) = 40
            TxData(1) = 3
            TxData(2) = 2
            TxData(3) = 1
            TxData(4) = 43

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 16 Then
                    ISOTagInfo.TagID = String.Format("{0}-{1}-{2}-{3}-{4}-{5}-{6}-{7}", RxData(10), RxData(9), RxData(8), RxData(7), RxData(6), RxData(5), RxData(4), RxData(3))
                    ISOTagInfo.DSFID = RxData(11)
                    ISOTagInfo.AFI = RxData(12)
                    ISOTagInfo.NumBlock = RxData(13) + 1
                    ISOTagInfo.BlockLen = RxData(14) + 1
                    ISOTagInfo.ICRef = RxData(15)

                    Return True
                Else
                    If RxData.Length = 1 Then
                        m_ErrorCode = RxData(0)
                    End If

                    Return False
                End If
            Else
                If RxData.Length = 1 Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Command 40 with 4 following bytes ending in the block number; a 6-byte reply returns bytes 2
    ''' to 5 as the block. On any other outcome reply byte 0 is stored when byte 0 or 1 is nonzero;
    ''' after an error reply RxData is still the initial single zero byte, so the status from
    ''' InterpretResponse stays.
    ''' </summary>
    Public Function ISOReadBlock(ByVal Block As Byte, ByRef BlockData() As Byte) As Boolean
        Dim TxData(5) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            BlockData = Nothing

            TxData(0) = 40
            TxData(1) = 4
            TxData(2) = 2
            TxData(3) = 0
            TxData(4) = 32
            TxData(5) = Block

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 6 Then
                    ReDim BlockData(3)
                    Array.Copy(RxData, 2, BlockData, 0, 4)

                    Return True
                Else
                    If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                        m_ErrorCode = RxData(0)
                    End If

                    Return False
                End If
            Else
                If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        End If
    End Function


    ''' <summary>
    ''' Addressed form: 12 following bytes with the 8-byte UID at indexes 5 to 12 and the block at
    ''' 13. UID is fitted to 8 bytes in a new array before being reversed, so the caller's array
    ''' keeps its order. The reply is handled as in the unaddressed overload.
    ''' </summary>
    Public Function ISOReadBlock(ByVal UID As Byte(), ByVal Block As Byte, ByRef BlockData() As Byte) As Boolean
        Dim TxData(13) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            BlockData = Nothing

            ReDim Preserve UID(7)
            TxData(0) = 40
            TxData(1) = 12
            TxData(2) = 2
            TxData(3) = 32
            TxData(4) = 32

            ' Reverse byte street :)
            Array.Reverse(UID, 0, 8)
            Array.Copy(UID, 0, TxData, 5, 8)
        End If


        TxData(13) = Block

        If InterpretResponse(TxData, RxData) Then
            If RxData.Length = 6 Then
                ReDim BlockData(3)
                Array.Copy(RxData, 2, BlockData, 0, 4)

                Return True
            Else
                If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        Else
            If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                m_ErrorCode = RxData(0)
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends FirstBlock and NumBlocks less one, so 3 blocks sends 2 and NumBlocks must be at least
    ''' 1. Any reply longer than 6 bytes is accepted, and BlockData is everything after its first
    ''' two bytes: two 4-byte blocks arrive as a 10-byte reply and give 8 bytes of data.
    ''' </summary>
    Public Function ISOReadMultipleBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByRef BlockData() As Byte) As Boolean
        Dim TxData(6) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            BlockData = Nothing

            TxData(0) = 40
            TxData(1) = 5
            TxData(2) = 2
            TxData(3) = 0
            TxData(4) = 35
            TxData(5) = FirstBlock
            TxData(6) = NumBlocks - 1

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length > 6 Then
                    ' RxData.Length - 3 is the upper bound, giving Length - 2 bytes.
                    ReDim BlockData(RxData.Length - 3)
                    Array.Copy(RxData, 2, BlockData, 0, RxData.Length - 2)

                    Return True
                Else
                    If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                        m_ErrorCode = RxData(0)
                    End If

                    Return False
                End If
            Else
                If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' UID handling as in the addressed ISOReadBlock; FirstBlock and NumBlocks less one follow at
    ''' indexes 13 and 14, and the reply is unpacked as in the unaddressed overload.
    ''' </summary>
    Public Function ISOReadMultipleBlocks(ByVal UID() As Byte, ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByRef BlockData() As Byte) As Boolean
        Dim TxData(14) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            BlockData = Nothing

            ReDim Preserve UID(7)
            TxData(0) = 40
            TxData(1) = 13
            TxData(2) = 2
            TxData(3) = 32
            TxData(4) = 35

            ' Reverse byte street :)
            Array.Reverse(UID, 0, 8)
            Array.Copy(UID, 0, TxData, 5, 8)
        End If

        TxData(13) = FirstBlock
        TxData(14) = NumBlocks - 1

        If InterpretResponse(TxData, RxData) Then
            If RxData.Length > 6 Then
                ReDim BlockData(RxData.Length - 3)
                Array.Copy(RxData, 2, BlockData, 0, RxData.Length - 2)

                Return True
            Else
                If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                    m_ErrorCode = RxData(0)
                End If

                Return False
            End If
        Else
            If RxData(0) <> 0 OrElse (RxData.Length > 1 AndAlso RxData(1) <> 0) Then
                m_ErrorCode = RxData(0)
            End If

            Return False
        End If
    End Function


    ''' <summary>
    ''' Command 40 with 8 following bytes: 3, the option byte, 33, the block and four data bytes.
    ''' BlockData is fitted to 4 bytes in a local copy; only InterpretResponse's verdict comes back.
    ''' </summary>
    Public Function ISOWriteBlock(ByVal Block As Byte, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim TxData(9) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ReDim Preserve BlockData(3)

            TxData(0) = 40
            TxData(1) = 8
            TxData(2) = 3
        End If


        If WriteOptionFlag = True Then
            TxData(3) = (ISO_OPTION_FLAG)
        Else
            TxData(3) = 0
        End If

        TxData(4) = 33
        TxData(5) = Block

        Array.Copy(BlockData, 0, TxData, 6, 4)

        Return InterpretResponse(TxData, RxData)
    End Function

    ''' <summary>
    ''' 16 following bytes: 3, an option byte, 33, the reversed 8-byte UID, the block and four data
    ''' bytes. Here the option byte is 0x61 or 33 rather than ISO_OPTION_FLAG or 0 as in the
    ''' unaddressed form.
    ''' </summary>
    Public Function ISOWriteBlock(ByVal UID() As Byte, ByVal Block As Byte, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim TxData(17) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ReDim Preserve BlockData(3)
            ReDim Preserve UID(7)
            TxData(0) = 40
            TxData(1) = 16
            TxData(2) = 3
            If WriteOptionFlag = True Then
                TxData(3) = &H61
            Else
                TxData(3) = 33
            End If

            TxData(4) = 33

            ' Reverse byte street :)
            Array.Reverse(UID, 0, 8)
            Array.Copy(UID, 0, TxData, 5, UID.Length)
        End If


        TxData(13) = Block

        Array.Copy(BlockData, 0, TxData, 14, 4)

        Return InterpretResponse(TxData, RxData)
    End Function

    ''' <summary>
    ''' Builds the same frame as ISOWriteBlock with FirstBlock as the block and BlockData fitted to
    ''' 4 bytes, so each call writes one block.
    ''' </summary>
    Public Function ISOWriteMultipleBlocks(ByVal FirstBlock As Byte, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim TxData(9) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ReDim Preserve BlockData(3)

            TxData(0) = 40
            TxData(1) = 8
            TxData(2) = 3
        End If

        If WriteOptionFlag = True Then
            TxData(3) = (ISO_OPTION_FLAG)
        Else
            TxData(3) = 0
        End If

        TxData(4) = 33
        TxData(5) = FirstBlock
        Array.Copy(BlockData, 0, TxData, 6, 4)

        Return InterpretResponse(TxData, RxData)
    End Function

    ''' <summary>
    ''' Refreshes ISO_Types, checks the range, then reads chunks of up to 7 blocks with
    ''' ISOReadMultipleBlocks and returns BlocksToRead * 4 bytes. The result is True only when the
    ''' last chunk read succeeded; after False BlockData is Nothing.
    ''' </summary>
    Public Function ISOReadTagBuffer(ByVal StartBlock As Byte, ByVal BlocksToRead As Integer, ByRef BlockData() As Byte) As Boolean
        Dim MultiBlock() As Byte = New Byte(0) {}
        Dim mBBlocks As Integer
        Dim mBPointer As Integer
        Dim mBIndex As Integer
        Dim mBResult As Boolean

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not ISOGetSystemInfo(ISO_Types) Then
            ' ISO_Types has to be current for the checks and the buffer size below; without a
            ' 16-byte system-info reply the call returns False before any block is read.
            Return False
        ElseIf StartBlock > (ISO_Types.NumBlock - 1) Then
            Throw New ArgumentOutOfRangeException("Tag Buffer address out of range [0..")
        ElseIf BlocksToRead > (ISO_Types.NumBlock - StartBlock) Then
            Throw New ArgumentOutOfRangeException("Trying to read more than blocks * Len")
        Else
            Dim RxBuffer(ISO_Types.NumBlock * ISO_Types.BlockLen - 1) As Byte

            BlockData = Nothing
            mBPointer = 0

            ' BlocksToRead of 0 skips every read, so mBResult keeps its default False and the call
            ' returns False.
            If BlocksToRead < 7 Then
                mBBlocks = BlocksToRead
            Else
                mBBlocks = 7
            End If

            ' Example: 28 blocks of 4 bytes, StartBlock 0 and 10 blocks: the first chunk reads 0
            ' to 6, mBIndex moves to 7, the second reads 7 to 13, and at 14 the loop ends. Chunks
            ' shrink only near the tag's end, not to the blocks still wanted, so the last chunk
            ' can read beyond the request.
            For mBIndex = StartBlock To ISO_Types.NumBlock
                If mBIndex >= (StartBlock + BlocksToRead) Then Exit For

                ' Clamps the chunk to the blocks left on the tag: at mBIndex 25 of 28 only 3 are
                ' asked for.
                If (ISO_Types.NumBlock - mBIndex) < mBBlocks Then
                    mBBlocks = ISO_Types.NumBlock - mBIndex
                End If

                mBResult = ISOReadMultipleBlocks(CByte(mBIndex), CByte(mBBlocks), MultiBlock)

                If Not mBResult Then Exit For

                If Not MultiBlock Is Nothing Then
                    ' Copies mBBlocks * BlockLen bytes, so each reply must carry at least that
                    ' many data bytes.
                    Array.Copy(MultiBlock, 0, RxBuffer, mBPointer, mBBlocks * ISO_Types.BlockLen)

                    mBPointer += mBBlocks * ISO_Types.BlockLen
                    ' Adding mBBlocks - 1 here plus the For step of 1 lands mBIndex on the first
                    ' block after the chunk.
                    mBIndex += (mBBlocks - 1)
                Else
                    Exit For
                End If
            Next

            If mBResult Then
                ' The result length uses 4 bytes per block, while the buffer was filled at
                ' BlockLen bytes per block.
                ReDim BlockData(BlocksToRead * 4 - 1)

                Array.Copy(RxBuffer, 0, BlockData, 0, BlocksToRead * 4)
            End If

            Return mBResult
        End If
    End Function

    ''' <summary>
    ''' Same chunked loop as the unaddressed overload, with every chunk read through the addressed
    ''' ISOReadMultipleBlocks using UID.
    ''' </summary>
    Public Function ISOReadTagBuffer(ByVal UID() As Byte, ByVal StartBlock As Byte, ByVal BlocksToRead As Integer, ByRef BlockData() As Byte) As Boolean
        Dim MultiBlock() As Byte = New Byte(0) {}
        Dim mBBlocks As Integer
        Dim mBPointer As Integer
        Dim mBIndex As Integer
        Dim mBResult As Boolean

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not ISOGetSystemInfo(ISO_Types) Then
            Return False
        ElseIf StartBlock > (ISO_Types.NumBlock - 1) Then
            Throw New ArgumentOutOfRangeException("Tag Buffer address out of range [0..")
        ElseIf BlocksToRead > (ISO_Types.NumBlock - StartBlock) Then
            Throw New ArgumentOutOfRangeException("Trying to read more than blocks * Len")
        Else
            Dim RxBuffer(ISO_Types.NumBlock * ISO_Types.BlockLen - 1) As Byte

            BlockData = Nothing

            mBPointer = 0

            If BlocksToRead < 7 Then
                mBBlocks = BlocksToRead
            Else
                mBBlocks = 7
            End If

            For mBIndex = StartBlock To ISO_Types.NumBlock
                If mBIndex >= (StartBlock + BlocksToRead) Then Exit For

                If (ISO_Types.NumBlock - mBIndex) < mBBlocks Then
                    mBBlocks = ISO_Types.NumBlock - mBIndex
                End If

                mBResult = ISOReadMultipleBlocks(UID, CByte(mBIndex), CByte(mBBlocks), MultiBlock)

                If Not mBResult Then Exit For

                If Not MultiBlock Is Nothing Then
                    Array.Copy(MultiBlock, 0, RxBuffer, mBPointer, mBBlocks * ISO_Types.BlockLen)

                    mBPointer += mBBlocks * ISO_Types.BlockLen
                    mBIndex += (mBBlocks - 1)
                Else
                    Exit For
                End If
            Next

            If mBResult Then
                ReDim BlockData(BlocksToRead * 4 - 1)

                Array.Copy(RxBuffer, 0, BlockData, 0, BlocksToRead * 4)
            End If

            Return mBResult
        End If
    End Function

    ''' <summary>
    ''' Refreshes ISO_Types, then writes four bytes per block from StartBlock with ISOWriteBlock
    ''' until BytesToWrite, rounded up to a multiple of 4, is covered. Out-of-range arguments return
    ''' False here instead of throwing as the read overloads do. The first failed block ends the
    ''' loop and comes back as False.
    ''' </summary>
    Public Function ISOWriteTagBuffer(ByVal StartBlock As Byte, ByVal BytesToWrite As Integer, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim TempBuffer(3) As Byte
        Dim mbWriteResult As Boolean

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not ISOGetSystemInfo(ISO_Types) Then
            Return False
        ElseIf StartBlock > (ISO_Types.NumBlock - 1) Then
            Return False
        ElseIf BytesToWrite > ((ISO_Types.NumBlock - StartBlock) * ISO_Types.BlockLen) Then
            Return False
        Else
            ' Fitting to the exact count first means the rounding adds only zeros: 10 bytes become
            ' 12 over three blocks, the last ending in two zeros.
            ReDim Preserve BlockData(BytesToWrite - 1)

            ' make the bytes to write to a multiple of 4 padding also 
            Do While BytesToWrite Mod 4 <> 0
                BytesToWrite += 1
            Loop

            ReDim Preserve BlockData(BytesToWrite - 1)
            BPointer = 0

            ' Cleared so an earlier status does not linger after a successful run.
            m_ErrorCode = 0

            For CBlock = StartBlock To ISO_Types.NumBlock
                Array.Copy(BlockData, BPointer, TempBuffer, 0, 4)
                BPointer += 4

                mbWriteResult = ISOWriteBlock(CByte(CBlock), TempBuffer, WriteOptionFlag)

                If Not mbWriteResult Or (BPointer >= BytesToWrite) Then
                    Exit For
                End If
            Next

            Return mbWriteResult
        End If
    End Function

    ''' <summary>
    ''' Same flow as the unaddressed overload, with each block sent to the addressed ISOWriteBlock
    ''' using UID.
    ''' </summary>
    Public Function ISOWriteTagBuffer(ByVal UID() As Byte, ByVal StartBlock As Byte, ByVal BytesToWrite As Integer, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim BPointer As Integer
        Dim CBlock As Integer
        Dim TempBuffer(3) As Byte
        Dim mbWriteResult As Boolean

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf Not ISOGetSystemInfo(ISO_Types) Then
            Return False
        ElseIf StartBlock > (ISO_Types.NumBlock - 1) Then
            Return False
        ElseIf BytesToWrite > ((ISO_Types.NumBlock - StartBlock) * ISO_Types.BlockLen) Then
            Return False
        Else
            ReDim Preserve BlockData(BytesToWrite - 1)

            ' make the bytes to write to a multiple of 4 padding also 
            Do While BytesToWrite Mod 4 <> 0
                BytesToWrite += 1
            Loop

            ReDim Preserve BlockData(BytesToWrite - 1)
            BPointer = 0

            m_ErrorCode = 0

            For CBlock = StartBlock To ISO_Types.NumBlock
                Array.Copy(BlockData, BPointer, TempBuffer, 0, 4)
                BPointer += 4

                mbWriteResult = ISOWriteBlock(UID, CByte(CBlock), TempBuffer, WriteOptionFlag)

                If Not mbWriteResult Or (BPointer >= BytesToWrite) Then
                    Exit For
                End If
            Next

            Return mbWriteResult
        End If
    End Function

    ''' <summary>
    ''' Command 40 with 4 following bytes: 3, the option byte, 41 and the new DSFID; ISOWriteAFI has
    ''' the same shape with 39.
    ''' </summary>
    Public Function ISOWriteDSFID(ByVal DSFID As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim TxData(5) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = 40
            TxData(1) = 4
            TxData(2) = 3

            If WriteOptionFlag = True Then
                TxData(3) = (ISO_OPTION_FLAG)
            Else
                TxData(3) = 0
            End If

            TxData(4) = 41
            TxData(5) = DSFID

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

    ''' <summary>
    ''' Sends 39 and the new AFI in the frame shape ISOWriteDSFID uses; only InterpretResponse's
    ''' verdict comes back.
    ''' </summary>
    Public Function ISOWriteAFI(ByVal AFI As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim TxData(5) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = 40
            TxData(1) = 4
            TxData(2) = 3

            If WriteOptionFlag = True Then
                TxData(3) = (ISO_OPTION_FLAG)
            Else
                TxData(3) = &H0
            End If

            TxData(4) = 39
            TxData(5) = AFI

            Return InterpretResponse(TxData, RxData)
        End If
    End Function

#End Region

#Region "ICODE Chip"


    ''' <summary>
    ''' Command 0x20 with family code, application number and 0x08. Needs exactly 3 reply bytes: a
    ''' 16-bit time-slot mask, high byte first, then the unselected-chip count. TotalTags counts the
    ''' set bits: mask bytes 0x00, 0x05 give 5, bits 0 and 2, so 2 tags.
    ''' </summary>
    Public Function C270Select(ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByRef UsedTimeSlots As Integer, ByRef UnselectedChips As Integer, ByRef TotalTags As Integer) As Boolean
        Dim TxData(4) As Byte
        Dim RxData(0) As Byte
        Dim MemCount As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            ' Nothing assigned to an Integer is 0, so all three outputs read 0 after a failure.
            UsedTimeSlots = Nothing
            UnselectedChips = Nothing
            TotalTags = Nothing

            TxData(0) = &H20
            TxData(1) = &H3
            TxData(2) = FamilyCode
            TxData(3) = ApplicationNumber
            TxData(4) = &H8

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 3 Then
                    UsedTimeSlots = (CInt(RxData(0)) << 8) + RxData(1)
                    UnselectedChips = RxData(2)

                    For TagIndex As Integer = 0 To &HF
                        If (UsedTimeSlots And (1 << TagIndex)) > 0 Then MemCount += 1
                    Next

                    TotalTags = MemCount

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Command 0x21 with value 3, expecting 8 reply bytes. The mask in bytes 0 and 1 replaces
    ''' UsedTimeSlots only when the check below holds; otherwise UsedTimeSlots keeps the value the
    ''' caller passed in. Either way an 8-byte reply returns True with TotalTags counted from
    ''' UsedTimeSlots.
    ''' </summary>
    Public Function C270Refresh(ByRef UsedTimeSlots As Integer, ByRef TotalTags As Integer) As Boolean
        Dim TxData(2) As Byte
        Dim RxData(0) As Byte
        Dim MemCount As Integer

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = &H21
            TxData(1) = &H1
            TxData(2) = &H3

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length = 8 Then
                    ' Check time slot one chip
                    If Not (RxData(0) + RxData(1)) = (RxData(4) + RxData(5)) Then GoTo SkipGoodResponse

                    ' Reached only when bytes 0 + 1 sum to the same as bytes 4 + 5; sums are
                    ' compared, so 0x01, 0x02 and 0x02, 0x01 match. Otherwise the GoTo above skips
                    ' this assignment.
                    UsedTimeSlots = (CInt(RxData(0)) << 8) + RxData(1)
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

' Reached both from the normal path and by the GoTo; MemCount starts at 0 because locals default
' to zero.
SkipGoodResponse:
        For TagIndex As Integer = 0 To &HF
            If (UsedTimeSlots And (1 << TagIndex)) > 0 Then MemCount += 1
        Next

        TotalTags = MemCount

        Return True
    End Function

    ''' <summary>
    ''' Command 0x24 with no payload; a reply of 8 or more bytes yields four 16-bit values, each
    ''' high byte first, from byte pairs 0–1, 2–3, 4–5 and 6–7. Example: bytes 0x80, 0x01 give
    ''' 32769.
    ''' </summary>
    Public Function C270ResetQuiet(ByRef FilledTimeSlots As Integer, ByRef QuietProtectionMask As Integer, ByRef TimeSlotOneChip As Integer, ByRef CollisionTimeSlot As Integer) As Boolean
        Dim TxData(1) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            FilledTimeSlots = Nothing
            QuietProtectionMask = Nothing
            TimeSlotOneChip = Nothing
            CollisionTimeSlot = Nothing

            TxData(0) = &H24
            TxData(1) = 0

            If InterpretResponse(TxData, RxData) Then
                If RxData.Length >= 8 Then
                    FilledTimeSlots = (CInt(RxData(0)) << 8) + RxData(1)
                    QuietProtectionMask = (CInt(RxData(2)) << 8) + RxData(3)
                    TimeSlotOneChip = (CInt(RxData(4)) << 8) + RxData(5)
                    CollisionTimeSlot = (CInt(RxData(6)) << 8) + RxData(7)

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Command 0x23 with the low 16 bits of TimeSlotsToHalt, high byte first: 0x0105 sends 0x01
    ''' then 0x05. Bits above 16 are dropped by the masks.
    ''' </summary>
    Public Function C270Halt(ByVal TimeSlotsToHalt As Integer) As Boolean
        Dim TxData(3) As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            TxData(0) = &H23
            TxData(1) = &H2
            TxData(2) = Convert.ToByte((CInt(TimeSlotsToHalt >> 8)) And &HFF)

            ' Most significative half (MSH)
            TxData(3) = Convert.ToByte((TimeSlotsToHalt) And &HFF)

            ' Lessersignificative half (LSH)
            Return InterpretResponse(TxData, RxData)
        End If
    End Function

    ''' <summary>
    ''' SELECTED_RW sends command 31 with 0, 2 and the time slot; UNSELECTED_RW sends 31 with 0, 2,
    ''' family code and application number, the frame C270ReadBlock builds for FirstBlock 0 and
    ''' NumBlocks 2. The serial is reply bytes 4 to 7 followed by 0 to 3: reply 00 11 22 33 44 55 66
    ''' 77 gives "4455667700112233".
    ''' </summary>
    Public Function C270ReadSerial(ByVal ReadType As ICODE_ReadType, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByVal TimeSlot As Integer, ByRef SerialNumber As RFIDTag) As Boolean
        Dim TxData() As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf TimeSlot < 0 Then
            Throw New ArgumentException("Time Slot out of range [0..Up]", NameOf(TimeSlot))
        Else
            SerialNumber = Nothing

            If (ReadType <> ICODE_ReadType.SELECTED_RW) AndAlso (ReadType <> ICODE_ReadType.UNSELECTED_RW) Then
                Throw New ArgumentException("Invalid Read Type", NameOf(ReadType))
            Else
                If ReadType = ICODE_ReadType.SELECTED_RW Then
                    TxData = New Byte(4) {}

                    TxData(0) = 31
                    TxData(1) = 3
                    TxData(2) = 0
                    TxData(3) = 2
                    TxData(4) = TimeSlot
                Else
                    If ReadType = ICODE_ReadType.UNSELECTED_RW Then
                        TxData = New Byte(5) {}

                        TxData(0) = 31
                        TxData(1) = 4
                        TxData(2) = 0
                        TxData(3) = 2
                        TxData(4) = FamilyCode
                        TxData(5) = ApplicationNumber
                    End If
                End If
            End If
        End If

        If InterpretResponse(TxData, RxData) Then
            ' Both copies read reply indexes 0 to 7, so the reply needs 8 bytes.
            If RxData.Length >= 3 Then
                SerialNumber = New RFIDTag(7)

                Array.Copy(RxData, 4, SerialNumber.IDByte, 0, 4)
                Array.Copy(RxData, 0, SerialNumber.IDByte, 4, 4)

                For Each ID As Byte In SerialNumber.IDByte
                    SerialNumber.IDString = SerialNumber.IDString & ID.ToString(("X2"))
                Next

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same command 31 as C270ReadSerial with FirstBlock and NumBlocks in bytes 2 and 3. Blocks run
    ''' 0 to 15, so FirstBlock + NumBlocks - 1 must stay at or below 15: FirstBlock 14 with 3 blocks
    ''' gives 16 and throws. Any reply of 3 or more bytes is returned whole.
    ''' </summary>
    Public Function C270ReadBlock(ByVal ReadType As ICODE_ReadType, ByVal FirstBlock As Byte, ByVal NumBlocks As Integer, ByVal FamilyCode As Byte, _
                                 ByVal ApplicationNumber As Byte, ByVal TimeSlot As Integer, ByRef BlockData() As Byte) As Boolean
        Dim TxData() As Byte
        Dim RxData(0) As Byte

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        ElseIf (ReadType <> ICODE_ReadType.SELECTED_RW) And (ReadType <> ICODE_ReadType.UNSELECTED_RW) Then
            Throw New ArgumentException("Invalid Read Type", NameOf(ReadType))
        ElseIf NumBlocks < 0 Then
            Throw New ArgumentException("NumBlocks out of range [0..]", NameOf(NumBlocks))
        ElseIf (FirstBlock + NumBlocks - 1) > 15 Then
            Throw New ArgumentException("Block Boundary Crossed", NameOf(NumBlocks))
            ' only 16 blocks 0 - 15
        Else
            BlockData = Nothing

            If ReadType = ICODE_ReadType.SELECTED_RW Then
                TxData = New Byte(4) {}

                TxData(0) = 31
                TxData(1) = 3
                TxData(2) = FirstBlock
                TxData(3) = NumBlocks
                TxData(4) = TimeSlot
            Else
                If ReadType = ICODE_ReadType.UNSELECTED_RW Then
                    TxData = New Byte(5) {}

                    TxData(0) = 31
                    TxData(1) = 4
                    TxData(2) = FirstBlock
                    TxData(3) = NumBlocks
                    TxData(4) = FamilyCode
                    TxData(5) = ApplicationNumber
                Else
                    Return False
                End If
            End If

        End If

        If InterpretResponse(TxData, RxData) Then
            If RxData.Length >= 3 Then
                ReDim BlockData(RxData.Length - 1)
                Array.Copy(RxData, 0, BlockData, 0, RxData.Length)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Command 0x22 with 7 following bytes: block, four data bytes and the UsedTimeSlots mask high
    ''' byte first. The reply's first two bytes are the mask after the write; if it differs from the
    ''' mask sent, m_ErrorCode becomes 302 (Program Error), yet the call still returns True and
    ''' UsedTimeSlots takes the new mask, so True alone does not mean the mask was kept.
    ''' </summary>
    Public Function C270WriteBlock(ByVal Block As Byte, ByRef UsedTimeSlots As Integer, ByVal BlockData() As Byte) As Boolean
        Dim MemBitStr As Integer
        Dim TxData() As Byte
        Dim RxData() As Byte
        Dim mbWriteResult As Boolean

        If IsComOpen = False Then
            Throw New InvalidOperationException("No Open Communications")
        Else
            MemBitStr = UsedTimeSlots
            TxData = New Byte(8) {}
            RxData = New Byte(0) {}

            ' Only 4 bytes of the block may be written
            ReDim Preserve BlockData(3)

            TxData(0) = &H22
            TxData(1) = 7
            TxData(2) = Convert.ToByte(Block)

            Array.Copy(BlockData, 0, TxData, 3, 4)

            TxData(7) = CInt(MemBitStr >> 8) And &HFF                        ' MSH of list of time slots to check
        End If

        ' Most significative half (MSH)
        TxData(8) = (MemBitStr) And &HFF                                    ' LSH of list of time slots to check
        ' Lessersignificative half (LSH)

        mbWriteResult = InterpretResponse(TxData, RxData)
        If mbWriteResult Then
            If RxData.Length >= 2 Then
                ' Example: sending mask 0x0005 and getting 0x00, 0x04 back sets 302 and returns 4
                ' in UsedTimeSlots.
                MemBitStr = (CInt(RxData(0)) << 8) + RxData(1)

                If MemBitStr <> UsedTimeSlots Then
                    m_ErrorCode = 302
                End If

                UsedTimeSlots = MemBitStr
            Else
                ' A reply with fewer than two data bytes returns False; with no data RxData is
                ' still the single byte it was created with.
                Return False
            End If
        End If

        Return mbWriteResult
    End Function

#End Region

End Class
