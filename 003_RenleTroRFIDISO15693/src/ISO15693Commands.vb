' Models ISO 15693 command and response frames and the system information a tag reports.
' ISO15693Command holds the flags, command byte and payload of a request. ISO15693Response.Parse
' splits a raw reply: the first byte is the response flags, and the rest becomes either a data
' payload or an error code. TagInfo.Parse then reads the data of a Get System Information reply
' field by field with ByteReader. The Functions module turns error and command codes into readable
' text.
Imports RenleTro
Imports RenleTro.Utility

Public Class ISO15693Command
    Protected mRequestFlags As RequestFlags
    Protected mCommandId As Byte
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so DataLength and ToString work when no
    ''' payload is given.
    ''' </summary>
    Protected mData() As Byte = {}

    Public Sub New(ByVal Flags As RequestFlags)
        Me.mRequestFlags = Flags
    End Sub

    Public Sub New(ByVal Flags As RequestFlags, ByVal CmdId As CommandId)
        Me.mRequestFlags = Flags
        ' The CommandId enum value is stored as a plain byte, so CmdId can later hold codes that
        ' the enum does not name.
        Me.mCommandId = CmdId
    End Sub

    Public Sub New(ByVal Flags As RequestFlags, ByVal CmdId As CommandId, ByVal Data() As Byte)
        Me.mRequestFlags = Flags
        Me.mCommandId = CmdId
        
        ' A Nothing payload leaves the empty default array in place. Otherwise the bytes are
        ' copied, so later changes to the caller's array do not alter the command.
        If Data IsNot Nothing Then
            ReDim Me.mData(Data.Length - 1)
            Array.Copy(Data, 0, Me.mData, 0, Data.Length)
        End If
    End Sub
    
    Public Property Flags As RequestFlags
        Get
            Return mRequestFlags
        End Get

        Set(ByVal Value As RequestFlags)
            mRequestFlags = Value
        End Set
    End Property

    Public Property CmdId As Byte
        Get
            Return mCommandId
        End Get

        Set(ByVal Value As Byte)
            mCommandId = Value
        End Set
    End Property

    Public Sub SetData(ByVal Data() As Byte)
        ' Unlike the constructor, this keeps a reference to the caller's array instead of copying
        ' it.
        mData = Data
    End Sub

    Public ReadOnly Property Data As Byte()
        Get
            Return mData
        End Get
    End Property

    Public ReadOnly Property DataLength As Integer
        Get
            Return mData.Length
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("[ISO15693Command] Flags={0}, Cmd={1}, Data={2}", Flags, CmdId, mData.AsString)
    End Function
End Class

Public Class ISO15693Response
    Protected mResponseFlags As ResponseFlags
    Protected mErrorId As Byte
    Protected mData() As Byte = {}
    Protected mIsVariableLength As Boolean

    Public Sub New(ByVal Flags As ResponseFlags)
        Me.mResponseFlags = Flags
    End Sub

    Public Sub New(ByVal Flags As ResponseFlags, ByVal ErrId As Byte)
        Me.mResponseFlags = Flags
        Me.mErrorId = ErrId
        ' An error reply carries no payload, so the data is reset to an empty array.
        Me.mData = {}
    End Sub

    Public Sub New(ByVal Flags As ResponseFlags, ByVal data() As Byte)
        Me.mResponseFlags = Flags
        Me.mData = data
    End Sub
    
    Public Sub SetData(ByVal Data() As Byte)
        mData = Data
    End Sub

    Public ReadOnly Property Data As Byte()
        Get
            Return mData
        End Get
    End Property

    Public ReadOnly Property DataLength As Integer
        Get
            Return mData.Length
        End Get
    End Property

    Public Property ErrId As ErrorId
        Get
            Return CType(mErrorId, ErrorId)
        End Get

        Set (value As ErrorId)
            mErrorId = value
        End Set
    End Property

    Public ReadOnly Property IsError As Boolean
        Get
            ' The Error bit of the flags byte decides whether the rest of the reply is read as
            ' data or as an error code.
            Return (mResponseFlags And ResponseFlags.Error) <> 0
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' A successful reply shows its payload bytes, and a failed one shows its error code.
        If Not IsError Then
            Return String.Format("[ISO15693Response] Flags={0}, Error={1}", mResponseFlags, mData.AsString)
        Else
            Return String.Format("[ISO15693Response] Flags={0}, Error={1}", mResponseFlags, ErrId)
        End If
    End Function

    Public Property IsVariableLength As Boolean
        Get 
            Return mIsVariableLength
        End Get

        Set (value As Boolean)
            mIsVariableLength = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Length bytes from StartIndex into a new buffer before parsing. For example,
    ''' StartIndex 2 and Length 5 parse bytes 2 to 6. A bad range, a Nothing array or a failure
    ''' inside Parse all return Nothing.
    ''' </summary>
    Public Overloads Shared Function TryParse(ByVal Bytes() As Byte, ByVal StartIndex As Integer, ByVal Length As Integer) As ISO15693Response
        Try
            Dim Buf(Length - 1) As Byte
            Array.Copy(Bytes, StartIndex, Buf, 0, Length)
            Return Parse(Buf)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any exception from Parse is swallowed and reported as Nothing.
    ''' </summary>
    Public Overloads Shared Function TryParse(ByVal Bytes() As Byte) As ISO15693Response
        Try
            Return Parse(Bytes)
        Catch
        End Try

        Return Nothing
    End Function

    Public Overloads Shared Function Parse(ByVal Bytes() As Byte) As ISO15693Response
        ' Nothing or an empty array returns Nothing without throwing, because there is not even a
        ' flags byte to read.
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then
            Return Nothing
        End If
        
        Dim rsp As New ISO15693Response(CType(Bytes(0), ResponseFlags))

        If Not rsp.IsError Then
            ' The upper bound Length - 2 gives exactly Length - 1 elements. A 5-byte reply yields
            ' 4 data bytes taken from indices 1 to 4, and a reply of only the flags byte yields an
            ' empty payload.
            Dim data(Bytes.Length - 2) As Byte
            Array.Copy(Bytes, 1, data, 0, Bytes.Length - 1)
            rsp.SetData(data)
        Else
            ' An error reply must have at least two bytes. A one-byte error frame makes Bytes(1)
            ' throw, which the TryParse overloads turn into Nothing.
            rsp.ErrId = CType(Bytes(1), ErrorId)
        End If

        Return rsp
    End Function
End Class

Public Module Functions
    ''' <summary>
    ''' Named codes are matched first, then the A0 to DF range, and anything else is reported as
    ''' unknown. The number is the byte value in decimal, so &amp;HA5 gives "Reserved 165".
    ''' </summary>
    Public Function ErrorIdToString(ByVal ErrId As ErrorId) As String
        Select Case ErrId
            Case ErrorId.NoError
                Return "No Error"
            Case ErrorId.CommandNotSupported
                Return "Command Not Supported"
            Case ErrorId.CommandNotRecognized
                Return "Command Not Recognized"
            Case ErrorId.OptionNotSupported
                Return "Option Not Supported"
            Case ErrorId.UnknownError
                Return "Unknown Error"
            Case ErrorId.BlockNotAvailable
                Return "Block Not Available"
            Case ErrorId.BlockAlreadyLocked
                Return "Block Already Locked"
            Case ErrorId.BlockIsLocked
                Return "Block Is Locked"
            Case ErrorId.BlockProgFailed
                Return "Block Programming Failed"
            Case ErrorId.BlockLockFailed
                Return "Block Locking Failed"
            Case &HA0 To &HDF
                Return "Reserved " & CType(ErrId, Byte)
            Case Else
                Return "Unknown " & CType(ErrId, Byte)
        End Select
    End Function

    ''' <summary>
    ''' Named commands take priority over the ranges that follow. A code outside them is labelled by
    ''' range with its decimal value, so &amp;H30 gives "Reserved for future use 48" and &amp;HE2
    ''' gives "Proprietary 226".
    ''' </summary>
    Public Function CommandIdToString(ByVal CmdCode As CommandId) As String
        Select Case CmdCode
            Case CommandId.Inventory
                Return "Inventory"
            Case CommandId.StayQuiet
                Return "Stay Quiet"
            Case CommandId.ReadSingleBlock
                Return "Read Single Block"
            Case CommandId.WriteSingleBlock
                Return "Write Single Block"
            Case CommandId.LockBlock
                Return "Lock Block"
            Case CommandId.ReadMultipleBlocks
                Return "Read Multiple Blocks"
            Case CommandId.WriteMultipleBlocks
                Return "Write Multiple Blocks"
            Case CommandId.Select
                Return "Select"
            Case CommandId.ResetToReadey
                Return "Reset To Ready"
            Case CommandId.WriteAFI
                Return "Write AFI"
            Case CommandId.LockAFI
                Return "Lock AFI"
            Case CommandId.WriteDSFID
                Return "Write DSFID"
            Case CommandId.LockDSFID
                Return "Lock DSFID"
            Case CommandId.GetSystemInformation
                Return "Get System Information"
            Case CommandId.GetMultipleBlockSecurityStatus
                Return "Get Multiple Block Security Status"
            Case &H3 To &H1F
                Return "Reserved " & CType(CmdCode, Byte)
            Case &H2D To &H9F
                Return "Reserved for future use " & CType(CmdCode, Byte)
            Case &HA0 To &HDF
                Return "Custom " & CType(CmdCode, Byte)
            Case &HE0 To &HFF
                Return "Proprietary " & CType(CmdCode, Byte)
            Case Else
                Return "Unknown " & CType(CmdCode, Byte)
        End Select
    End Function
End Module

''' <summary>
''' Fields whose flag bit was not set in the reply keep their default of zero.
''' </summary>
Public Class TagInfo
    Public InformationFlag As InfoFlag
    Public DSFID As Byte
    Public AFI As Byte
    Public ICRef As Byte

    Public UID As UInt64
    Public NumBlocks As Integer
    Public BlockSize As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal TagUID As UInt64)
        UID = TagUID
    End Sub

    ''' <summary>
    ''' The stored block size and block count are one less than the real values. For example,
    ''' NumBlocks 27 and BlockSize 3 give 28 blocks of 4 bytes, so TotalMemory is 112.
    ''' </summary>
    Public ReadOnly Property ActualBlockSize As Integer
        Get
            Return BlockSize + 1
        End Get
    End Property

    Public ReadOnly Property ActualNumBlocks As Integer
        Get
            Return NumBlocks + 1
        End Get
    End Property

    Public ReadOnly Property TotalMemory As Integer
        Get
            Return ActualBlockSize * ActualNumBlocks
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Formats the UID as sixteen hex digits with leading zeros.
        Return UID.ToString("X16")
    End Function

    ''' <summary>
    ''' A Nothing response, or data too short for the fields its flags announce, makes Parse throw,
    ''' and this returns Nothing instead.
    ''' </summary>
    Public Overloads Shared Function TryParse(ByVal Rsp As ISO15693Response) As TagInfo
        Try
            Return Parse(Rsp)
        Catch
        End Try

        Return Nothing
    End Function

    ' This method parses the response to the GetSystemInformation command
    Public Overloads Shared Function Parse(ByVal Rsp As ISO15693Response) As TagInfo
        ' Fields are consumed in a fixed order: the flag byte, the 64-bit UID, then DSFID, AFI,
        ' memory size and IC reference. Each optional field is read only when its flag bit is set,
        ' which keeps every later field at the right offset.
        Dim Tag As New TagInfo
        Dim br As New ByteReader(Rsp.Data, True)

        Tag.InformationFlag = CType(br.ReadByte(), InfoFlag)
        Tag.UID = br.ReadUInt64()

        ' The masked enum value counts as true when it is nonzero, so only this flag's bit is
        ' tested.
        If (Tag.InformationFlag And InfoFlag.DSFIDPresent) Then
            Tag.DSFID = br.ReadByte()
        End If

        If (Tag.InformationFlag And InfoFlag.AFIPresent) Then
            Tag.AFI = br.ReadByte()
        End If

        If (Tag.InformationFlag And InfoFlag.VICCMemorySizePresent) Then
            ' The count byte comes before the size byte. Both are stored raw, and ActualNumBlocks
            ' and ActualBlockSize add one to each.
            Tag.NumBlocks = br.ReadByte()
            Tag.BlockSize = br.ReadByte()
        End If

        If (Tag.InformationFlag And InfoFlag.ICReferencePresent) Then
            Tag.ICRef = br.ReadByte()
        End If
        
        Return Tag
    End Function
End Class
