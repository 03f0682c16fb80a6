Public Class RDINTDll

    ''' <summary>
    ''' The enum is Integer-backed, so a native return code is read as a 32-bit int and compared by
    ''' value. A code with no member here still arrives as its raw number, so a Select Case over
    ''' results needs a Case Else.
    ''' </summary>
    Enum RDINT_RESULT
        LRSUCCESS         ' 0   
        LRSYSTEM          ' 1 //  Error detected by host operating system
        LRLASTCARD        ' 2 //  Use of card after final transaction
        LRNOCARD          ' 3 //  A card is not in the reader
        LRCTYPE           ' 4 //  Improper type of card in reader
        LRPARAM           ' 5 //  Invalid parameter in a library call
        LRACCESS          ' 6 //  Not authorized to access data
        LRREAD            ' 7 //  Could not read data from reader or card
        LRWRITE           ' 8 //  Could not write data to reader or card
        LRINCR            ' 9 //  Could not increment value
        LRDECR            ' 10 //  Could not decrement value
        LRTRANSFER        ' 11 //  Could not transfer value
        LRRESTORE         ' 12 //  Could not restore value
        LRPURSE           ' 13 //  Value block became negative
        LRMADERR          ' 14 //  Sector directory not formatted correctly
        LRFIXERR          ' 15 //  Double transaction could not complete
        LRFIXED           ' 16 //  Double transaction successful
        LRNOTOPEN         ' 17 //  Library is not open
        LRNOFILE          ' 18 //  Needed DLL files are missing
        LRBADSIZE         ' 19 //  Buffer error returned by library
        LRABORTED         ' 20 //  Transaction was aborted by the card
        LRMANYCARD        ' 21 //  Almost impossible occurrence. Discovered by the data integrity check
        LRFORMAT          ' 22 //  Could not format card
        LRCREATE          ' 23 //  Apply file could be created
        LRDELETE          ' 24 //  Apply file could be deleted
        LRALREADOPEN      ' 25 //  Reader already opened
        LRALREADCLOSED    ' 26 //  Reader has not been opened
        LRMSTRKEYLOAD     ' 27 //  Master key not yet loaded into crypt box
        LRAPPKEYLOAD      ' 28 //  Application keys not yet loaded into SAM
        LRKEYCARD         ' 29 //  Unexpected key card presented
        LRUNFORMAT        ' 30 // Card already formatted
        ''' <summary>
        ''' The explicit 32 leaves 31 unused. The members after it count on from 32, so inserting a
        ''' member into this run would shift every later value away from the code the library
        ''' returns.
        ''' </summary>
        LRNOKBDCHAR = 32  ' 32 //  No key pressed, or buffer empty
        LRAPIWRITE        ' 33 //  API Not available for writing
        LRAPIREAD         ' 34 //  API Not available for reading
        LRBLOCKERROR      ' 35 //  Useless command with the block
        LRWORKTYPEERROR   ' 36 //  Not supported working type
        LRNOTIMPL = 127   ' 127 //  Function not implemented by reader
        LRUNKNOWN = 128   ' 128
        LRCCRBUSY = 187   ' 187 //  CCR is busy
        LRCHANGEWROKTYPE = 238 '238 // Please change to ISO15693 or USCKEY or EV handle feature
        LRRDUNKNOWN = 239 ' 239 //  Reader returned an unknown response
        ''' <summary>
        ''' From 250 the values count up to 254 implicitly, and 255 is then set explicitly.
        ''' </summary>
        LRCRDNOTOPEN = 250    ' 250 //  Reader has been opened, but a card has not
        LRINUSE           ' 251 //  Attempt to open a port already in use
        LRAPPLICERR       ' 252 //  Apply file is not consistent
        LRRDLINKLOST      ' 253 //  Communication with the reader lost
        LRBADCOMPORT      ' 254 //  Could not open the COM port
        LRRDNOINIT = 255  ' 255 // Reader not initialized or unknown failure 
        ''' <summary>
        ''' The members from here down descend from 249 to 237, so each needs its explicit value.
        ''' Without one, this member would become 256, one past LRRDNOINIT.
        ''' </summary>
        LRNOCRYPTBOX = 249    ' 249 //  Can't find crypto box
        LRBADAPPACCESS = 248  ' 248 //  Unable to access the Apply directory
        LRBADRDACCESS = 247   ' 247 //  Unable to access reader specific line in the Apply 
        LRNOMAIDFILE = 246    ' 246 //  Can't find the maid file
        LRBOXREAD = 245       ' 245 //  Error reading from the crypt box
        LRBOXWRITE = 244      ' 244 //  Error writing to the crypt box
        LRBOXNOKEYS = 243     ' 243 //  No app-key in place
        LRSECURE = 242        ' 242 //  Unable to secure the disk
        LRERRSELREADER = 241  ' 241 //  Error selecting reader to which the box is attached
        LRRDNORESP = 240      ' 240 //  Reader is not responding
        LRSAMUNKNOWN = 237    ' 237 //  Unknown response from SAM
    End Enum

    Enum WORKING_TYPE
        WT_ISO15693 = 49
        WT_ISO14443_TYPEA = 65
        WT_ISO14443_TYPEB = 115
    End Enum

    ''' <summary>
    ''' Standard SAK bytes from ISO 14443 Type A selection, to compare with the pu8Sak value that
    ''' RDINT_OpenCard writes back.
    ''' </summary>
    Enum SAK
        MIFARE_ULTRA_LIGHT = 0
        MIFARE_S50 = 8
        MIFARE_S70 = 24
        MIFARE_DESFIRE = 32
    End Enum


    ''' <summary>
    ''' These are 16-bit values. The two ATQA bytes from RDINT_OpenCard must be combined in the byte
    ''' order these constants assume before they are compared.
    ''' </summary>
    Enum ATQA
        ATQA_MIFAER_S50 = &H400
        ATQA_MIFAER_S70 = &H200
        ATQA_ULTRA_LIGHT = &H4400
    End Enum

    ''' <summary>
    ''' ATQA_LEN matches the two-byte ATQA of ISO 14443 Type A, the size of the pu8Atqa buffer given
    ''' to RDINT_OpenCard.
    ''' </summary>
    Enum OPENCARD_DEF
        UID_LEN = 11
        ATQA_LEN = 2
        UID_END = 77
    End Enum

    Enum CARD_KEY_TYPE ' read/write key
        CARD_KEY_A = 0
        CARD_KEY_B = 1
        CARD_KEY_NONE_OR_FAIL = &H3
    End Enum

    Enum COMMON_KEY
        COMMON_KEY_FF = 0
        COMMON_KEY_AB = 1
    End Enum

    Enum TURN_ON_OFF
        TURN_OFF = 0
        TURN_ON = 1
    End Enum

    ''' <summary>
    ''' Raw entry points of RDINT.dll. The DLL is looked up on the first call, not at startup, so a
    ''' missing file shows up as DllNotFoundException at that call. Every function takes the port
    ''' number first, and that number selects the reader opened with RDINTsys_OpenReader.
    ''' </summary>
    Public Class c

        ''' <summary>
        ''' ByRef pu32Baudrate is passed as a pointer so the library can write a value back into the
        ''' caller's variable.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINTsys_OpenReaderW", CharSet:=Runtime.InteropServices.CharSet.Unicode)> _
        Public Shared Function RDINTsys_OpenReader(ByVal u8COMPort As Byte, ByVal u32Baudrate As Integer, ByVal strAccessCode As String, ByVal u1SecurityMode As Byte, ByVal u32OpenDelayMs As Integer, ByRef pu32Baudrate As Integer) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINTsys_CloseReader")> _
        Public Shared Function RDINTsys_CloseReader(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Byte() arguments are pinned and passed as pointers with no length. Each array must be
        ''' allocated at least as large as what the library writes into it.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReaderInfo")> _
        Public Shared Function RDINT_ReaderInfo(ByVal u8COMPort As Byte, ByVal pu8SerialNum() As Byte, ByVal pu8FirmwareVer() As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' The enum is marshaled as its Integer value, a 4-byte argument.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WorkingType")> _
        Public Shared Function RDINT_WorkingType(ByVal u8COMPort As Byte, ByVal u8Type As RDINTDll.WORKING_TYPE) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' An ISO 15693 UID is 8 bytes, so pu8Uid must hold at least that. pu8Dsfid is written back
        ''' through ByRef.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Inventory")> _
        Public Shared Function RDINT_ISO15693Inventory(ByVal u8COMPort As Byte, ByVal u8Flag As Byte, ByVal u8Afi As Byte, ByVal u8MaskLen As Byte, _
        ByVal pu8Mask() As Byte, ByRef pu8Dsfid As Byte, ByVal pu8Uid() As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Write")> _
        Public Shared Function RDINT_ISO15693Write(ByVal u8COMPort As Byte, ByVal u8Flag As Byte, ByVal pu8Uid() As Byte, ByVal u8Block As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' pu8Data must hold u8BlockCount blocks of the tag's block size.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Read")> _
        Public Shared Function RDINT_ISO15693Read(ByVal u8COMPort As Byte, ByVal u8Flag As Byte, ByVal pu8Uid() As Byte, ByVal u8BlockStart As Byte, ByVal u8BlockCount As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Inventory")> _
        Public Shared Function TI_ISO15693Inventory(ByVal u8COMPort As Byte, ByVal u8Afi As Byte, ByVal u8MaskLen As Byte, _
        ByVal pu8Mask() As Byte, ByRef pu8Dsfid As Byte, ByVal pu8Uid() As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Read")> _
        Public Shared Function TI_ISO15693Read(ByVal u8COMPort As Byte, ByVal u8BlockStart As Byte, ByVal u8BlockCount As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Write")> _
        Public Shared Function TI_ISO15693Write(ByVal u8COMPort As Byte, ByVal u8Block As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        '
        ' API for mifare 1k/4k or contact less smart card
        ' 
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_OpenCard")> _
        Public Shared Function RDINT_OpenCard(ByVal u8COMPort As Byte, ByVal u1AutoFind As Byte, ByVal pu8Uid() As Byte, ByVal pu8Atqa() As Byte, ByRef pu8Sak As Byte) As RDINT_RESULT
        End Function

        ' Closes the contactless card.
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_CloseCard")> _
        Public Shared Function RDINT_CloseCard(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' A MIFARE Classic block is 16 bytes, so pu8Data needs at least 16. A MIFARE Classic key
        ''' is 6 bytes.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReadMifareOneBlock")> _
        Public Shared Function RDINT_ReadMifareOneBlock(ByVal u8COMPort As Byte, ByVal u1KeyType As Byte, ByVal u1DefaultKey As Byte, ByVal u8DefaultKeyIndx As Byte, ByVal u8Block As Byte, ByVal pu8Key() As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' The last block of each MIFARE Classic sector is the sector trailer holding keys and
        ''' access bits. Writing it changes access to the whole sector.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WriteMifareOneBlock")> _
        Public Shared Function RDINT_WriteMifareOneBlock(ByVal u8COMPort As Byte, ByVal u1KeyType As Byte, ByVal u1DefaultKey As Byte, ByVal u8DefaultKeyIndx As Byte, ByVal u8Block As Byte, ByVal pu8Key() As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        '
        ' API for mifare ultra Light
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReadUltraLight")> _
        Public Shared Function RDINT_ReadUltraLight(ByVal u8COMPort As Byte, ByVal u8Block As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' An Ultralight page is 4 bytes, and a write covers one page.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WriteUltraLight")> _
        Public Shared Function RDINT_WriteUltraLight(ByVal u8COMPort As Byte, ByVal u8Block As Byte, ByVal pu8CmdData() As Byte) As RDINT_RESULT
        End Function
        '
        ' API for SR176 cards
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_STCardSelect")> _
        Public Shared Function RDINT_STCardSelect(ByVal u8COMPort As Byte, ByVal pu8IDNum() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' SR176 blocks are 2 bytes.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176ReadBlock")> _
        Public Shared Function RDINT_SR176ReadBlock(ByVal u8COMPort As Byte, ByVal u8BlkNo As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176WriteBlock")> _
        Public Shared Function RDINT_SR176WriteBlock(ByVal u8COMPort As Byte, ByVal u8BlkNo As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' Locking an SR176 block is permanent on the tag. No function in this class unlocks a
        ''' block.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176LockBlock")> _
        Public Shared Function RDINT_SR176LockBlock(ByVal u8COMPort As Byte, ByVal u8BlkNo As Byte) As RDINT_RESULT
        End Function
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_STCardIntoDeactive")> _
        Public Shared Function RDINT_STCardIntoDeactive(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function
        '
        ' API for SRIX4K cards
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KReadBlock")> _
        Public Shared Function RDINT_SRIX4KReadBlock(ByVal u8COMPort As Byte, ByVal u8BlkNo As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' SRIX4K blocks are 4 bytes.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KWriteBlock")> _
        Public Shared Function RDINT_SRIX4KWriteBlock(ByVal u8COMPort As Byte, ByVal u8BlkNo As Byte, ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KAuth")> _
        Public Shared Function RDINT_SRIX4KAuth(ByVal u8COMPort As Byte, ByVal pu8Auth() As Byte) As RDINT_RESULT
        End Function
        ''' <summary>
        ''' An SRIX4K UID is 8 bytes, so pu8Uid needs at least 8.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KReadUID")> _
        Public Shared Function RDINT_SRIX4KReadUID(ByVal u8COMPort As Byte, ByVal pu8Uid() As Byte) As RDINT_RESULT
        End Function
    End Class
End Class
