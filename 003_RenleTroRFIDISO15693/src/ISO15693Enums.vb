''' <summary>
''' Request flags of ISO/IEC 15693-3. Bits 5 and 6 mean Select and Address in a normal request,
''' AFI and NbSlots (one slot) in an Inventory request.
''' </summary>
<Flags>
Public Enum RequestFlags As Byte
    SubCarrier = &H1
    DataRate = &H2
    Inventory = &H4
    ProtocolExtension = &H8
    [Select] = &H10
    Address = &H20
    [Option] = &H40
    RFU = &H80
End Enum

<Flags>
Public Enum ResponseFlags As Byte
    [Error] = &H1
    Extension = &H8
End Enum

Public Enum CommandId As Byte
    Inventory = &H1
    StayQuiet = &H2
    ReadSingleBlock = &H20
    WriteSingleBlock = &H21
    LockBlock = &H22
    ReadMultipleBlocks = &H23
    WriteMultipleBlocks = &H24
    [Select] = &H25
    ResetToReadey = &H26
    WriteAFI = &H27
    LockAFI = &H28
    WriteDSFID = &H29
    LockDSFID = &H2A
    GetSystemInformation = &H2B
    GetMultipleBlockSecurityStatus = &H2C
End Enum

Public Enum ErrorId As Byte
    NoError = &H0
    CommandNotSupported = &H1
    CommandNotRecognized = &H2
    OptionNotSupported = &H3
    UnknownError = &HF
    BlockNotAvailable = &H10
    BlockAlreadyLocked = &H11
    BlockIsLocked = &H12
    BlockProgFailed = &H13
    BlockLockFailed = &H14
End Enum

''' <summary>
''' Information flags of the Get System Information reply: which optional fields follow the UID.
''' </summary>
<Flags>
Public Enum InfoFlag As Byte
    DSFIDPresent = &H1
    AFIPresent = &H2
    VICCMemorySizePresent = &H4
    ICReferencePresent = &H8
End Enum
