''' <summary>
''' Native entry points of RDINT.dll, plus the codes and constants that are passed to them or
''' returned by them. Nothing here holds reader state.
''' </summary>
Public Class UnitechRFIDReader

    ''' <summary>
    ''' Every call names the reader by its COM port byte and returns an RDINT_RESULT. Only LRSUCCESS
    ''' (0) means the call succeeded, so check the result before using any output buffer.
    ''' </summary>
    Public Class RDINTDll
        ''' <summary>
        ''' The managed name differs from the export, which carries a W suffix. pu32Baudrate is
        ''' ByRef so that the library can write a baud rate back to the caller.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINTsys_OpenReaderW", CharSet:=Runtime.InteropServices.CharSet.Unicode)> _
        Public Shared Function RDINTsys_OpenReader(ByVal u8COMPort As Byte, ByVal u32Baudrate As Integer, _
                                              ByVal strAccessCode As String, ByVal u1SecurityMode As Byte, _
                                              ByVal u32OpenDelayMs As Integer, _
                                              ByRef pu32Baudrate As Integer) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Takes the same port byte that was opened with RDINTsys_OpenReader.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINTsys_CloseReader")> _
        Public Shared Function RDINTsys_CloseReader(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Both arrays are filled in place. The caller must allocate them before the call, with
        ''' room for everything the library writes, because native code does not see the managed
        ''' length.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReaderInfo")> _
        Public Shared Function RDINT_ReaderInfo(ByVal u8COMPort As Byte, _
                                               ByVal pu8SerialNum As Byte(), _
                                               ByVal pu8FirmwareVer As Byte()) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Switches the reader between the protocol families in WORKING_TYPE. LRWORKTYPEERROR and
        ''' LRCHANGEWROKTYPE report a wrong or unfinished switch. The latter means the reader must
        ''' finish processing before the next command.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WorkingType")> _
        Public Shared Function RDINT_WorkingType(ByVal u8COMPort As Byte, ByVal u8Type As WORKING_TYPE) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' pu8Dsfid comes back through ByRef and pu8Uid is filled in place. pu8Mask carries
        ''' u8MaskLen worth of mask, which is used with u8Afi to narrow which tags answer.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Inventory")> _
        Public Shared Function RDINT_ISO15693Inventory(ByVal u8COMPort As Byte, _
                                                     ByVal u8Flag As Byte, _
                                                     ByVal u8Afi As Byte, _
                                                     ByVal u8MaskLen As Byte, _
                                                     ByVal pu8Mask As Byte(), _
                                                     ByRef pu8Dsfid As Byte, _
                                                     ByVal pu8Uid As Byte()) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' pu8Uid addresses one tag. u8Block is a byte, so block numbers run from 0 to 255.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Write")> _
        Public Shared Function RDINT_ISO15693Write(ByVal u8COMPort As Byte, _
                                                 ByVal u8Flag As Byte, _
                                                 ByVal pu8Uid As Byte(), _
                                                 ByVal u8Block As Byte, _
                                                 ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' pu8Data must have room for u8BlockCount blocks starting at u8BlockStart.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ISO15693Read")> _
        Public Shared Function RDINT_ISO15693Read(ByVal u8COMPort As Byte, _
                                                ByVal u8Flag As Byte, _
                                                ByVal pu8Uid As Byte(), _
                                                ByVal u8BlockStart As Byte, _
                                                ByVal u8BlockCount As Byte, _
                                                ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        '德州仪器 ISO 15693
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Inventory")> _
        Public Shared Function TI_ISO15693Inventory(ByVal u8COMPort As Byte, _
                                                 ByVal u8Afi As Byte, _
                                                 ByVal u8MaskLen As Byte, _
                                                 ByVal pu8Mask As Byte(), _
                                                 ByRef pu8Dsfid As Byte, _
                                                 ByVal pu8Uid() As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Unlike RDINT_ISO15693Read, this takes no UID or flag argument, so the call cannot name
        ''' which tag it reads.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Read")> _
        Public Shared Function TI_ISO15693Read(ByVal u8COMPort As Byte, _
                                             ByVal u8BlockStart As Byte, _
                                             ByVal u8BlockCount As Byte, _
                                             ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Also takes no UID, and writes one block per call.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="TI_ISO15693Write")> _
        Public Shared Function TI_ISO15693Write(ByVal u8COMPort As Byte, _
                                              ByVal u8Block As Byte, _
                                              ByVal pu8Data() As Byte) As RDINT_RESULT
        End Function

        '-----------------------------------------------------------------------------------------------------------------------------
        'ISO14443TypeA函数
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_OpenCard")> _
        Public Shared Function RDINT_OpenCard(ByVal u8COMPort As Byte, _
                                            ByVal u1AutoFind As Byte, _
                                            ByVal pu8Uid() As Byte, _
                                            ByVal pu8Atqa() As Byte, _
                                            ByRef pu8Sak As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Ends the session with the card opened by RDINT_OpenCard on the same port.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_CloseCard")> _
        Public Shared Function RDINT_CloseCard(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' u1KeyType takes the byte value of CARD_KEY_A (0) or CARD_KEY_B (1). pu8Data receives a
        ''' single block per call.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReadMifareOneBlock")> _
        Public Shared Function RDINT_ReadMifareOneBlock(ByVal u8COMPort As Byte, _
                                                     ByVal u1KeyType As Byte, _
                                                     ByVal u1DefaultKey As Byte, _
                                                     ByVal u8DefaultKeyIndx As Byte, _
                                                     ByVal u8Block As Byte, _
                                                     ByVal pu8Key As Byte(), _
                                                     ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' Uses the same key arguments as the read. pu8Data holds the single block written to
        ''' u8Block.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WriteMifareOneBlock")> _
        Public Shared Function RDINT_WriteMifareOneBlock(ByVal u8COMPort As Byte, _
                                                      ByVal u1KeyType As Byte, _
                                                      ByVal u1DefaultKey As Byte, _
                                                      ByVal u8DefaultKeyIndx As Byte, _
                                                      ByVal u8Block As Byte, _
                                                      ByVal pu8Key As Byte(), _
                                                      ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        ''' <summary>
        ''' The UltraLight calls take no key arguments, unlike the Mifare block calls.
        ''' </summary>
        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_ReadUltraLight")> _
        Public Shared Function RDINT_ReadUltraLight(ByVal u8COMPort As Byte, ByVal u8Block As Byte, ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_WriteUltraLight")> _
        Public Shared Function RDINT_WriteUltraLight(ByVal u8COMPort As Byte, ByVal u8Block As Byte, _
                                                ByVal pu8CmdData As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_STCardSelect")> _
        Public Shared Function RDINT_STCardSelect(ByVal u8COMPort As Byte, _
                                            ByVal pu8IDNum As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176ReadBlock")> _
        Public Shared Function RDINT_SR176ReadBlock(ByVal u8COMPort As Byte, _
                                                ByVal u8BlkNo As Byte, ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176WriteBlock")> _
        Public Shared Function RDINT_SR176WriteBlock(ByVal u8COMPort As Byte, _
                                                ByVal u8BlkNo As Byte, ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SR176LockBlock")> _
        Public Shared Function RDINT_SR176LockBlock(ByVal u8COMPort As Byte, _
                                                ByVal u8BlkNo As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_STCardIntoDeactive")> _
        Public Shared Function RDINT_STCardIntoDeactive(ByVal u8COMPort As Byte) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KReadBlock")> _
        Public Shared Function RDINT_SRIX4KReadBlock(ByVal u8COMPort As Byte, _
                                                   ByVal u8BlkNo As Byte, ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KWriteBlock")> _
        Public Shared Function RDINT_SRIX4KWriteBlock(ByVal u8COMPort As Byte, _
                                                   ByVal u8BlkNo As Byte, ByVal pu8Data As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KAuth")> _
        Public Shared Function RDINT_SRIX4KAuth(ByVal u8COMPort As Byte, _
                                             ByVal pu8Auth As Byte()) As RDINT_RESULT
        End Function

        <Runtime.InteropServices.DllImport("RDINT.dll", EntryPoint:="RDINT_SRIX4KReadUID")> _
        Public Shared Function RDINT_SRIX4KReadUID(ByVal u8COMPort As Byte, _
                                                   ByVal pu8Uid As Byte()) As RDINT_RESULT
        End Function


    End Class

    Public Enum COMMON_KEY As Integer
        COMMON_KEY_FF = 0
        COMMON_KEY_AB = 1
    End Enum

    ''' <summary>
    ''' The value 2 is not defined. Value 3 stands for either no key or a failed authentication, so
    ''' it is not a third key.
    ''' </summary>
    Public Enum CARD_KEY_TYPE As Integer
        CARD_KEY_A = 0
        CARD_KEY_B = 1
        CARD_KEY_NONE_OR_FAIL = 3
    End Enum

    Public Enum TURN_ON_OFF As Integer
        TURN_OFF = &H0
        TURN_ON = &H1
    End Enum

    ''' <summary>
    ''' These values must match the codes RDINT.dll returns, so none may be renumbered. They are not
    ''' contiguous: 31 is absent and 237 sits out of numeric order. Entries marked NOT USE are kept
    ''' so that any returned code still maps to a name.
    ''' </summary>
    Public Enum RDINT_RESULT As Integer
        LRSUCCESS = 0          ' Success normal return 正确返回
        LRSYSTEM = 1           ' System special error 特殊错误
        LRLASTCARD = 2         ' Last card error 最后卡片操作错误
        LRNOCARD = 3           ' No card error 缺少卡片
        LRCTYPE = 4            ' Card type error 卡片类型错误
        LRPARAM = 5            ' Parameter error 参数错误
        LRACCESS = 6           ' Access error
        LRREAD = 7             ' Read error 读卡错误
        LRWRITE = 8            ' Write error 写卡错误
        LRINCR = 9             ' Increment error 加数错误
        LRDECR = 10            ' Decrement error 减少错误
        LRTRANSFER = 11        ' Transfer error 转换错误
        LRRESTORE = 12         ' Restore error 恢复错误
        LRPURSE = 13           ' Not purse card error 卡片不是钱包
        LRMADERR = 14          ' MAD card error (NOT USE) MAD卡错误
        LRFIXERR = 15          ' Fix license error Fixed许可证错误
        LRFIXED = 16           ' Cannot format and MAD (already fixed) 已经设置许可证
        LRNOTOPEN = 17         ' File not open error (NOT USE) 文件打开错误
        LRNOFILE = 18          ' No file error (NOT USE) 没有文件
        LRBADSIZE = 19         ' Bad item size error (NOT USE)
        LRABORTED = 20         ' Operation aborted by user 用户停止操作
        LRMANYCARD = 21        ' lots of card in field 区域里存在多张卡
        LRFORMAT = 22          ' Format Fail Format失败
        LRCREATE = 23          ' Directory create error 目录新建失败
        LRDELETE = 24          ' Directory delete error 目录删除失败
        LRALREADOPEN = 25      ' Reader already open 读卡机已经打开中
        LRALREADCLOSED = 26    ' Reader already closed 读卡机已经关闭
        LRMSTRKEYLOAD = 27     ' Cannot write enter master key 不能装载主密匙
        LRAPPKEYLOAD = 28      ' Cannot write enter application key 不能装载应用密匙
        LRKEYCARD = 29         ' Key card authentication error (NOT USE) 密匙卡认证失败
        LRUNFORMAT = 30        ' Format error 格式化错误
        LRNOKBDCHAR = 32       ' Keyboard read 键盘读取错误
        LRAPIWRITE = 33        ' Write to file error (NOT USE) 写到文件错误
        LRAPIREAD = 34         ' Read from file error (NOT USE) 从文件中读取错误
        LRBLOCKERROR = 35      ' Read raw block error
        LRWORKTYPEERROR = 36   ' Reader work type is error 写卡器工作环境设置错误
        LRNOTIMPL = 127        ' Command not implemented or invalid 无效命令
        LRUNKNOWN = 128        ' Unknown error 未知错误
        LRCCRBUSY = 187        ' CMD is timeout or no return 超时或没有返回值
        LRCHANGEWROKTYPE = 238 ' change working environment failed and must wait reader process 改变工作环境错误
        LRRDUNKNOWN = 239      ' Comm protocol abort 通讯协议中断
        LRRDNORESP = 240       ' Comm port no response 没有响应
        LRSAMUNKNOWN = 237     ' Unknown error in file 文件中存在未知错误
        LRERRSELREADER = 241   ' Error on reader select 选择一台读卡器错误
        LRSECURE = 242         ' Secure error 安全错误
        LRBOXNOKEYS = 243      ' Smart Card box no keys
        LRBOXWRITE = 244       ' Smart card box write failure
        LRBOXREAD = 245        ' Smart card box read failure
        LRNOMAIDFILE = 246     ' No MAID file error
        LRBADRDACCESS = 247    ' Bad read access error 读取访问失败
        LRBADAPPACCESS = 248   ' Bad application access error 应用访问失败
        LRNOCRYPTBOX = 249     ' no crypto box is set (from init command)
        LRCRDNOTOPEN = 250     ' card is not open
        LRINUSE = 251          ' Reader already in use 读卡器已经在使用
        LRAPPLICERR = 252      ' Device applicator error
        LRRDLINKLOST = 253     ' Reader's communication link is lost 读卡器通讯中断
        LRBADCOMPORT = 254     ' Invalid serial port is selected 不合理的串口设置
        LRRDNOINIT = 255       ' Reader failure to initialize (Reader firmware is functioning)
    End Enum

    ''' <summary>
    ''' Compared against the SAK byte that RDINT_OpenCard returns through pu8Sak. Per ISO 14443,
    ''' &amp;H08 and &amp;H18 identify MIFARE Classic 1K and 4K, which these names call S50 and S70.
    ''' </summary>
    Public Enum SAK As Integer
        MIFARE_ULTRA_LIGHT = &H0 'SAK(Select Acknowledge) 选择确认
        MIFARE_S50 = &H8
        MIFARE_S70 = &H18
        MIFARE_DESFIRE = &H20
    End Enum

    ''' <summary>
    ''' Each value is the two ATQA bytes read as one number, high byte first. For example, the bytes
    ''' 04 00 give &amp;H400 for S50.
    ''' </summary>
    Public Enum ATQA As Integer
        ATQA_MIFAER_S50 = &H400 'ATQA(Answer To Request A) 请求事务答复
        ATQA_MIFAER_S70 = &H200
        ATQA_ULTRA_LIGHT = &H4400
    End Enum

    ''' <summary>
    ''' UID_LEN and ATQA_LEN size the pu8Uid and pu8Atqa arrays passed to RDINT_OpenCard. The
    ''' library writes into those arrays, so smaller ones leave it no room.
    ''' </summary>
    Public Enum OPENCARD_DEF As Integer
        UID_LEN = 11   'Unique identifiers
        ATQA_LEN = 2
        UID_END = &H4D
    End Enum

    ''' <summary>
    ''' Passed to RDINT_WorkingType to select which card family the inventory, read and write calls
    ''' talk to.
    ''' </summary>
    Public Enum WORKING_TYPE As Integer
        WT_ISO15693 = &H31
        WT_ISO14443_TYPEA = &H41
        WT_ISO14443_TYPEB = &H73
    End Enum

End Class
