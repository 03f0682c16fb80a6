''' <summary>
''' Gathers the types the RFID reader code passes around: tag type codes, raw tag memory and its
''' views, event payloads and per-tag read tracking. Raw bytes from a reader are either wrapped in
''' C320Data, which exposes the same 32 bytes as blocks or pages, or turned into an RFIDTag whose
''' hex text serves as its ID. The event argument classes carry values set once in their
''' constructors. ISOSystemInfo stores block counts and sizes one below their real values and
''' derives the real totals from them.
''' </summary>
Public Module DataTypes

    ''' <summary>
    ''' The underlying type is Byte, so each code fits in one byte. NoTag = 0 is also the value of
    ''' an unassigned RFTagType field.
    ''' </summary>
    Public Enum RFTagType As Byte
        NoTag = 0
        C210 = 7
        C240 = 8
        CAuto = &H10
        C220 = 11
        C320 = 12
        C270 = 13
        ISO15693 = 14
        ICODEUID = 15
        ICODEEPC = 18
        TAGIT = 128
    End Enum

    Public Class C320Data

        Private mblnEas As Boolean
        ''' <summary>
        ''' Always 32 bytes, viewed either as four 8-byte blocks or as sixteen 2-byte pages over the
        ''' same memory.
        ''' </summary>
        Private mbytTagData(31) As Byte

        Public Sub New()
        End Sub

        Public Sub New(ByVal EAS As Boolean, ByVal tagData() As Byte)
            Me.mblnEas = EAS
            ' ReDim Preserve to the same bound keeps the 32-byte array. The copy then needs at
            ' least 32 bytes in tagData or Array.Copy throws.
            ReDim Preserve Me.mbytTagData(31)
            System.Array.Copy(tagData, 0, mbytTagData, 0, 32)
        End Sub

        Public ReadOnly Property Eas() As Boolean
            Get
                Return mblnEas
            End Get
        End Property

        ''' <summary>
        ''' GetBlock refills and returns this same array on each call, so a block a caller kept
        ''' earlier is overwritten by the next call; copy it to keep it.
        ''' </summary>
        Private mBlock(7) As Byte

        Public Function GetBlock(ByVal blockNumber As Integer) As Byte()

            If (blockNumber < 0) Or (blockNumber > 3) Then
                Throw New ArgumentException("Block Number Must be from 0 to 3.", "Block Number")
            End If

            ' Block n starts at byte n*8, so block 2 returns bytes 16 through 23.
            System.Array.Copy(mbytTagData, (blockNumber * 8), mBlock, 0, 8)

            Return mBlock

        End Function

        ''' <summary>
        ''' GetPage shares this buffer across calls in the same way GetBlock shares its own.
        ''' </summary>
        Private mPage(1) As Byte

        Public Function GetPage(ByVal pageNumber As Integer) As Byte()

            If (pageNumber < 1) Or (pageNumber > 16) Then
                Throw New ArgumentException("Page Number Must be from 1 to 16.", "Page Number")
            End If

            ' Pages are numbered from 1, so page p starts at byte (p-1)*2: page 1 is bytes 0-1 and
            ' page 16 is bytes 30-31.
            System.Array.Copy(mbytTagData, ((pageNumber - 1) * 2), mPage, 0, 2)

            Return mPage

        End Function

        Public Overrides Function ToString() As String

            Dim tagData As New System.Text.StringBuilder()

            For Each bytVal As Byte In mbytTagData
                ' Two lower-case hex digits per byte give 64 characters for the 32 bytes. RFIDTag
                ' uses upper case instead.
                tagData.Append(bytVal.ToString("x2"))
            Next

            Return tagData.ToString

        End Function

    End Class  'C320Data


    Public Class TagReadEventArgs
        Inherits System.EventArgs
        '
        'Used for passing data on reader tag read events
        '
        Private mstrRFIDTagID As String
        Private mintLoops As Integer
        Private mstrElapsedTime As String

        ''' <summary>
        ''' The three values are set only here, and the properties expose them read-only.
        ''' </summary>
        Public Sub New(ByVal RFIDTag As String, ByVal Loops As Integer, ByVal ElapsedTime As String)
            MyBase.New()

            mstrRFIDTagID = RFIDTag
            mintLoops = Loops
            mstrElapsedTime = ElapsedTime
        End Sub

        Public ReadOnly Property RFIDTagID() As String
            Get
                Return mstrRFIDTagID
            End Get
        End Property

        Public ReadOnly Property Loops() As Integer
            Get
                Return mintLoops
            End Get
        End Property
        Public ReadOnly Property ElapsedTime() As String
            Get
                Return mstrElapsedTime
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Carries one command string that cannot be changed after construction.
    ''' </summary>
    Public Class CommandEventArgs
        Inherits System.EventArgs

        Private mstrCommand As String

        Public Sub New(ByVal Command As String)
            MyBase.New()

            mstrCommand = Command
        End Sub

        Public ReadOnly Property Command() As String
            Get
                Return mstrCommand
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Tracks one detected tag: its raw ID bytes, their hex text, the tag type, and the first and
    ''' last times it was seen.
    ''' </summary>
    Public Class RFIDTag
        Private TagData() As Byte
        Private mstrTagID As String = ""

        ''' <summary>
        ''' Both times start at construction. FirstRead never changes after that, while LastRead
        ''' moves through the setter or ReRead.
        ''' </summary>
        Private mdatFirstRead As Date = Date.Now
        Private mdatLastRead As Date = Date.Now
        Private mProtocol As RFTagType

        Private mBuffer1() As Byte
        Private mBuffer2() As Byte
        Private mBuffer3() As Byte

        Public ReadOnly Property FirstRead() As Date
            Get
                Return mdatFirstRead
            End Get
        End Property

        Public Property LastRead() As Date
            Get
                Return mdatLastRead
            End Get
            Set(ByVal Value As Date)
                mdatLastRead = Value
            End Set
        End Property

        Public ReadOnly Property TagType() As RFTagType
            Get
                Return mProtocol
            End Get
        End Property


        Public ReadOnly Property TagID() As String
            Get
                Return mstrTagID
            End Get
        End Property
        ''' <summary>
        ''' Returns the array given to the constructor, not a copy. Changing it does not change
        ''' TagID, which keeps the hex text built at construction.
        ''' </summary>
        Public ReadOnly Property ToByteArray() As Byte()
            Get
                Return TagData
            End Get
        End Property

        Public Sub New(ByVal tagID() As Byte, ByVal protocol As RFTagType)
            TagData = tagID
            mProtocol = protocol
            ' Each byte becomes two upper-case hex digits, so {&HE0, &H04} gives "E004". A Nothing
            ' array makes For Each throw.
            For Each value As Byte In tagID
                mstrTagID &= String.Format("{0:X2}", value)
            Next value
        End Sub

        Public Overrides Function ToString() As String
            '
            'Show the Tag ID when printing this object
            '
            Return mstrTagID

        End Function

        ''' <summary>
        ''' Has the same effect as setting LastRead.
        ''' </summary>
        Public Sub ReRead(ByVal lastread As Date)
            '
            'Support Re-Read logic
            '
            mdatLastRead = lastread

        End Sub
    End Class

    ''' <summary>
    ''' NumBlocks and BlockSize hold one less than the real values, and the Actual properties add
    ''' the one back.
    ''' </summary>
    Public Class ISOSystemInfo
        Public DSFID As Byte
        Public AFI As Byte
        Public ICRef As Byte
        ''' <summary>
        ''' A bound of 7 gives 8 bytes.
        ''' </summary>
        Public UID(7) As Byte
        Public TagID As String
        Public NumBlocks As Integer
        Public BlockSize As Integer

        Public ReadOnly Property ActualBlockSize() As Integer
            Get
                Return BlockSize + 1
            End Get
        End Property

        Public ReadOnly Property ActualNumBlocks() As Integer
            Get
                Return NumBlocks + 1
            End Get
        End Property

        ''' <summary>
        ''' BlockSize 3 and NumBlocks 27 give 4 * 28 = 112 bytes.
        ''' </summary>
        Public ReadOnly Property TotalMemory() As Integer
            Get
                Return ActualBlockSize * ActualNumBlocks
            End Get
        End Property

    End Class

End Module
