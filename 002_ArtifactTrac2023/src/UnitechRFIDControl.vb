' Wraps an ISO 15693 RFID reader module that is driven through the UnitechRFIDReader native calls,
' and turns tag inventory, block reads and block writes into ReturnCodes results for Artifact
' records. Scanning polls the inventory call until a tag answers or a millisecond deadline passes.
' The read and write paths start from a scan, or from a supplied tag ID, before they touch tag
' memory. Tag data is a character string ended by byte 3 markers: the writer pads with 3s until at
' least seven have gone out, and the reader pulls blocks until it has counted seven 3s, then hands
' the bytes to Artifact.TryParseTagData. ModuleNumber selects the reader for the inventory, read,
' write and close calls, and the connection flag changes only through SetConnectionStatus.
Imports Microsoft.Win32
Public Class UnitechRFIDControl
    Private ReaderSysIO As Unitech_Library.SysIOAPI
    ''' <summary>
    ''' Reader module address used by the inventory, read, write and close calls; it stays 8 unless
    ''' Connect opens a reader and records another.
    ''' </summary>
    Private ModuleNumber As Byte = 8
    Private ConnectionStatus As Boolean = False
    ''' <summary>
    ''' Tag protocol that is reapplied at the start of each ScanForTag; SetTagType updates it only
    ''' after the reader accepts the new type.
    ''' </summary>
    Private WorkingType As UnitechRFIDReader.WORKING_TYPE = UnitechRFIDReader.WORKING_TYPE.WT_ISO15693
    ''' <summary>
    ''' Raised by SetConnectionStatus only when the flag actually changes, and carries the new
    ''' value.
    ''' </summary>
    Public Event ConnectionStatusChanged(ByVal Connected As Boolean)

    Public ReadOnly Property isConnected() As Boolean
        Get
            Return ConnectionStatus
        End Get
    End Property


    ''' <summary>
    ''' Returns True only on LRSUCCESS. An exception from the native call is swallowed and reported
    ''' as False, which leaves WorkingType unchanged.
    ''' </summary>
    Public Function SetTagType(ByVal Type As UnitechRFIDReader.WORKING_TYPE) As Boolean
        SetTagType = False
        Try
            If UnitechRFIDReader.RDINTDll.RDINT_WorkingType(ModuleNumber, Type) = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                SetTagType = True
                WorkingType = Type
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Sub SetConnectionStatus(ByVal status As Boolean)
        ' Comparing first means a repeated call with the same value raises no duplicate event.
        If Not ConnectionStatus = status Then
            ConnectionStatus = status
            RaiseEvent ConnectionStatusChanged(status)
        End If
    End Sub

    Public Sub Connect()
        If 1 = 1 Then
            Return
        End If


        ' Opens the reader at 19200 baud on COM7, first with the module number from the registry
        ' and, if that fails, by trying module numbers 1 through 10.
        Try
            'Make sure the module number and baud rate are set properly. If using the USB cord
            'then set baud rate 19200 and module number is 8
            Dim ModuleNumber As Byte = 8
            Dim USBComNumber As Integer = 0
            Dim ComPort = "COM7:"
            ' Overwritten by each OpenReader call before it is tested.
            Dim DevicePowerBool As UnitechRFIDReader.RDINT_RESULT = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS

            If ConnectionStatus = False Then

                    ' GetCECOMName fills the local ModuleNumber by reference; when no registry
                    ' value is found, or in DEBUG builds, no open is attempted.
                    If GetCECOMName(ModuleNumber) = True Then
                        DevicePowerBool = UnitechRFIDReader.RDINTDll.RDINTsys_OpenReader(ModuleNumber, 19200, ComPort, 1, &H2BC, USBComNumber)
                        Utilities.AlertBox("open reader Module {0}:{1}:{2}", New Object() {ModuleNumber.ToString, ComPort, USBComNumber.ToString})
                        If DevicePowerBool = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                            Utilities.AlertBox("Open reader Success !")
                            ' Me. is needed because the local ModuleNumber shadows the field, and
                            ' the field is what later calls use.
                            Me.ModuleNumber = ModuleNumber
                            SetConnectionStatus(True)
                        Else
                            'handle building with usb cable has different module number
                            Dim i As Byte
                            For i = 1 To 10
                                Utilities.AlertBox("open reader Success !")
                                DevicePowerBool = UnitechRFIDReader.RDINTDll.RDINTsys_OpenReader(i, 19200, ComPort, 0, &H2BC, USBComNumber)
                                If DevicePowerBool = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                                    Me.ModuleNumber = i
                                    SetConnectionStatus(True)
                                End If
                            Next
                        End If

                    End If

                End If

                Utilities.AlertBox("ConnectionStatus{0}", New Object() {ConnectionStatus.ToString})

        Catch ex As Exception
            ' Logs the full exception text and also shows the user a modal box.
            Utilities.AlertBox("Unitech RFID Connection Error:{0}", New Object() {ex.Message + vbNewLine + ex.ToString})
            MsgBox("Failed to establish a connection to the RFID reader :" + ex.Message, MsgBoxStyle.OkOnly, "RFID Reader")
        End Try
    End Sub

    Public Sub Disconnect()
        Try
            ' Closes whichever module number was recorded; the flag is cleared only when the close
            ' call succeeds.
            If UnitechRFIDReader.RDINTDll.RDINTsys_CloseReader(ModuleNumber) = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                SetConnectionStatus(False)
            Else
                ' Sends a failed close into the catch below, so callers see no exception and
                ' isConnected stays True.
                Throw New Exception("Connection to reader failed.")
            End If
        Catch ex As Exception
            Utilities.AlertBox("Unitech RFID Disconnection Error:{0}", New Object() {ex.Message + vbNewLine + ex.ToString})
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a value named MODULENUMBER, in any letter case, under the reader's settings key in
    ''' HKLM. On a hit it stores the value as a Byte and returns True; otherwise it sets
    ''' ModuleNumber to 0 and returns False.
    ''' </summary>
    Private Function GetCECOMName(ByRef ModuleNumber As Byte) As Boolean
#If DEBUG Then
        ' DEBUG builds stop here and leave the caller's ModuleNumber unchanged.
        Return False
#End If

        Dim regPark As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Unitech\RFID\Setting\", True)
        If (regPark Is Nothing = False) Then
            Dim ValueNames() As String = regPark.GetValueNames
            Dim i As Integer = 0
            Do While i < ValueNames.Length

                If ValueNames(i).ToUpper.Equals("MODULENUMBER") Then
                    ' Convert.ToByte throws for values above 255 or non-numeric text; nothing here
                    ' catches that, so it reaches Connect's handler.
                    ModuleNumber = Convert.ToByte(regPark.GetValue(ValueNames(i)))
                    regPark.Close()
                    Return True
                End If
                i = i + 1
            Loop
            ModuleNumber = 0
            regPark.Close()
            Return False
        Else
            ModuleNumber = 0
            Return False
        End If
    End Function
    ''' <summary>
    ''' Holds one tag's UID both as raw bytes and as the uppercase hex string that ScanForTag
    ''' builds.
    ''' </summary>
    Public Structure RFIDTag
        Public IDString As String
        Public IDByte() As Byte
        Public Sub New(ByVal Len As Integer)
            ' VB array bounds are inclusive, so New RFIDTag(7) yields 8 bytes.
            IDByte = New Byte(Len) {}
        End Sub

    End Structure

    Public Enum ReturnCodes
        WrongTagFound = 0
        NoTagFound = 1
        TagFound = 2
        ArtifactCouldNotBeParsedFromTagData = 3
        WriteTagDataError = 4
        TagWriteError = 5
        TagWriteFailure = 6
        TagWriteSucceeded = 7
        TagReadError = 8
        TagNotRead = 9
        TagReadSucceeded = 10
        ReaderConnectionError = 11
        ''' <summary>
        ''' Takes the next value after 11, so TimeOutError is 12.
        ''' </summary>
        TimeOutError
    End Enum

    Private RetryCount As Integer = 3
    ''' <summary>
    ''' Polls the inventory command until a tag answers or TOutms elapses. With an empty IDString
    ''' any tag counts as found; otherwise the found ID is compared with it. In both cases RFIDTag1
    ''' is overwritten with the tag actually seen. An exception ends the scan as TagReadError, and
    ''' reaching the deadline gives TimeOutError.
    ''' </summary>
    Public Function ScanForTag(ByRef RFIDTag1 As RFIDTag, Optional ByVal TOutms As Integer = 300) As ReturnCodes
        Dim ReturnStatus As ReturnCodes = UnitechRFIDControl.ReturnCodes.TagReadError
        Dim TestTagID As String = String.Empty
        Dim RFIDTag2 As New RFIDTag
        ' The expected ID must be uppercase hex, because found IDs are formatted with X2 and
        ' compared case-sensitively.
        If Not RFIDTag1.IDString = String.Empty Then
            TestTagID = RFIDTag1.IDString
        End If
        Dim StartTime As DateTime
        Dim TimeOutTime As DateTime
        StartTime = Now
        ' A start time T with TOutms 300 gives a deadline of T plus 300 ms. Polling continues
        ' while the clock is at or before the deadline, so even TOutms 0 makes one attempt.
        TimeOutTime = StartTime.AddMilliseconds(TOutms)
        Try
            ' Reapplies the cached protocol on every scan; the result is ignored.
            Call SetTagType(WorkingType)
            Dim TagID(9) As Byte
            Dim nTagCount As Byte = 0
            Dim Tag(7) As Byte
            Dim i As Integer
            For i = 0 To 8
                TagID(i) = &HFF
            Next
            Do
                ' Cleared on every poll, so it stays empty unless this poll finds a tag.
                Utilities.LastRFIDTagID = "" ' 增加 RFID 讀卡時，最後讀到的RFID 標誌符

                If UnitechRFIDReader.RDINTDll.TI_ISO15693Inventory(ModuleNumber, 0, 0, TagID, nTagCount, Tag) = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then

                    RFIDTag2 = New RFIDTag(7)
                    ' Flips the eight returned bytes before formatting, e.g. 01 02 03 04 05 06 07
                    ' E0 becomes the string E007060504030201.
                    System.Array.Reverse(Tag)
                    System.Array.Copy(Tag, 0, RFIDTag2.IDByte, 0, 8)
                    ' IDString starts as Nothing in the new structure; VB concatenation treats
                    ' Nothing as empty, so 8 bytes give 16 hex characters.
                    For Each tagbyte In RFIDTag2.IDByte
                        RFIDTag2.IDString += tagbyte.ToString("X2")
                    Next
                    RFIDTag1 = RFIDTag2

                    Utilities.LastRFIDTagID = RFIDTag2.IDString ' 增加 RFID 讀卡時，最後讀到的RFID 標誌符
                    If TestTagID = String.Empty Then
                        Utilities.AlertBox("Tag found. ID: {0}", New Object() {RFIDTag1.IDString})
                        Return ReturnCodes.TagFound
                    ElseIf TestTagID = RFIDTag1.IDString Then
                        Utilities.AlertBox("Correct tag found. ID: {0}", New Object() {RFIDTag1.IDString})
                        Return ReturnCodes.TagFound
                    ElseIf TestTagID <> RFIDTag1.IDString Then
                        Utilities.AlertBox("Wrong tag found. ID: {0}, Expected tag ID: {1}", New Object() {RFIDTag1.IDString, TestTagID})
                        Return ReturnCodes.WrongTagFound
                    End If
                End If
                ' Lets the UI process messages between polls, since this loop blocks the caller
                ' for up to TOutms.
                Application.DoEvents()

                StartTime = Now
            Loop While StartTime.CompareTo(TimeOutTime) <= 0
            ReturnStatus = ReturnCodes.TimeOutError
        Catch ex As Exception
            Utilities.AlertBox("RFID Scan Error:{0}", New Object() {ex.ToString})
            MsgBox("RFID Scan Error.")
        End Try
        Return ReturnStatus
    End Function
    ''' <summary>
    ''' Wraps an expected ID so that any other tag gives WrongTagFound; the found tag itself is
    ''' discarded.
    ''' </summary>
    Public Function ScanForTag(ByVal TagID As String, Optional ByVal TOutms As Integer = 300) As ReturnCodes
        Dim RFIDTag1 As New RFIDTag
        RFIDTag1.IDString = TagID
        Return ScanForTag(RFIDTag1, TOutms)
    End Function
    ''' <summary>
    ''' Accepts any tag; only the return code reaches the caller.
    ''' </summary>
    Public Function ScanForTag(Optional ByVal TOutms As Integer = 300) As ReturnCodes
        Dim RFIDTag1 As New RFIDTag
        Return ScanForTag(RFIDTag1, TOutms)
    End Function
    ''' <summary>
    ''' Reads the tag's data blocks in order until seven byte-3 markers have been seen, then parses
    ''' the collected bytes into an Artifact and stamps it with pTagID. BlockCount is the state:
    ''' GetTagDataBlock advances it from 0 to 4 on each successful read, or jumps it to 10 once
    ''' enough markers are counted. A failed read leaves it unchanged, so the same block is retried
    ''' on the next pass. At 4 no case matches and the loop idles until the 5-second limit returns
    ''' TagNotRead.
    ''' </summary>
    Public Function ReadTag(ByVal pTagID As String, ByRef Art As Artifact) As ReturnCodes
        Dim RetrieveByteDataResult1 As Integer = 0
        Dim RetrieveByteDataResult2 As Integer = 0
        Dim BlockCount As Integer = 0
        Dim BlockBytes As Byte() = New Byte(255) {}
        Dim TagBytes As Byte() = New Byte(255) {}
        Dim TagReadBytes As Byte() = New Byte(255) {}
        ' pTagID needs an even number of hex digits; 16 digits give the 8 bytes copied below.
        Dim pTagBytes() As Byte = HexStringToByteArray(pTagID)
        Dim TagFieldNumber As Integer = 0
        Dim NumBytesToCopy As Integer = 0
        Dim TotalBytesCopied As Integer = 0
        Dim Len As Integer = 0
        Dim TagIDBytes(8) As Byte
        ' Places the 8 ID bytes at indices 1 to 8 and then reverses all 9, so the ID is reversed
        ' and the zero byte ends up last.
        Array.Copy(pTagBytes, 0, TagIDBytes, 1, 8)
        Array.Reverse(TagIDBytes, 0, 9)
        Dim time As Date
        Dim Shift As Integer = 0
        time = Now.AddMilliseconds(5000)
        Do While Now.CompareTo(time) < 0
            Try
                ' Each step reads the area starting at 0, 16, 32 and then 48 and appends it at
                ' TotalBytesCopied; RetrieveByteDataResult1 carries the running marker count
                ' between steps.
                Select Case BlockCount
                    Case 0
                        GetTagDataBlock(pTagBytes, 0, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 1
                        GetTagDataBlock(pTagBytes, 16, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 2
                        GetTagDataBlock(pTagBytes, 32, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 3
                        GetTagDataBlock(pTagBytes, 48, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 10
                        Shift = RetryCount
                        ' TagReadBytes keeps its 256-byte size, with zeros after the collected
                        ' data.
                        Art = Artifact.TryParseTagData(TagReadBytes)
                        If Art Is Nothing Then
                            Utilities.AlertBox("Artifact could not be parsed from tag data.")
                            Return ReturnCodes.ArtifactCouldNotBeParsedFromTagData
                        Else
                            Art.RFID = pTagID
                            Return ReturnCodes.TagReadSucceeded
                        End If
                End Select
            Catch ex As Exception
                Utilities.AlertBox("RFID Read Error:{0}", New Object() {ex.Message})
                Shift = Shift + 1
                ' An exception ends the read at once as TagReadError instead of retrying.
                Return ReturnCodes.TagReadError
            End Try
            Application.DoEvents()
        Loop
        Return ReturnCodes.TagNotRead
    End Function
    ''' <summary>
    ''' Uses the same block-reading sequence as ReadTag, but the ID comes from a fresh 300 ms scan
    ''' that accepts any tag. Any scan result other than TagFound is returned unchanged, e.g.
    ''' TimeOutError when nothing answers.
    ''' </summary>
    Public Function FindAndReadTag(ByRef Art As Artifact) As ReturnCodes
        Dim RetrieveByteDataResult1 As Integer = 0
        Dim RetrieveByteDataResult2 As Integer = 0
        Dim BlockCount As Integer = 0
        Dim BlockBytes As Byte() = New Byte(255) {}
        Dim TagBytes As Byte() = New Byte(255) {}
        Dim TagReadBytes As Byte() = New Byte(255) {}
        Dim RFIDTag As New RFIDTag
        Dim RetVal As ReturnCodes
        RetVal = ScanForTag(RFIDTag, 300)
        If RetVal <> ReturnCodes.TagFound Then
            Return RetVal
        End If
        Utilities.AlertBox("Reading tag {0}", New Object() {RFIDTag.IDString})

        ' A found tag's IDString is always 16 uppercase hex digits, so this yields 8 bytes.
        Dim RFIDTagBytes() As Byte = HexStringToByteArray(RFIDTag.IDString)

        Dim TagFieldNumber As Integer = 0
        Dim NumBytesToCopy As Integer = 0
        Dim TotalBytesCopied As Integer = 0
        Dim Len As Integer = 0
        Dim TagIDBytes(8) As Byte
        Array.Copy(RFIDTagBytes, 0, TagIDBytes, 1, 8)
        Array.Reverse(TagIDBytes, 0, 9)

        Dim time As Date
        Dim Shift As Integer = 0
        time = Now.AddMilliseconds(5000)
        Do While Now.CompareTo(time) < 0
            Try

                Select Case BlockCount
                    Case 0
                        GetTagDataBlock(RFIDTagBytes, 0, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 1
                        GetTagDataBlock(RFIDTagBytes, 16, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 2
                        GetTagDataBlock(RFIDTagBytes, 32, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 3
                        GetTagDataBlock(RFIDTagBytes, 48, TagReadBytes, BlockCount, RetrieveByteDataResult1, TotalBytesCopied)
                    Case 10
                        Shift = RetryCount
                        Art = Artifact.TryParseTagData(TagReadBytes)
                        If Art Is Nothing Then
                            Utilities.AlertBox("Artifact could not be parsed from tag data.")
                            Return ReturnCodes.ArtifactCouldNotBeParsedFromTagData
                        Else
                            Art.RFID = RFIDTag.IDString
                            Return ReturnCodes.TagReadSucceeded
                        End If
                End Select
            Catch ex As Exception
                Utilities.AlertBox("RFID Read Error:{0}", New Object() {ex.Message})
                Shift = Shift + 1
                Return ReturnCodes.TagReadError
            End Try
            Application.DoEvents()
        Loop
        Return ReturnCodes.TagNotRead
    End Function

    ''' <summary>
    ''' Reads one area at AreaStartByte and takes its non-zero byte count as the data length. It
    ''' adds the byte-3 markers to ZeroByteCounter and appends the data to AllFields at
    ''' TotalBytesCopied. A failed or throwing read changes nothing, which is how callers retry the
    ''' same block.
    ''' </summary>
    Private Sub GetTagDataBlock(ByRef TagId As Byte(), ByVal AreaStartByte As Byte, ByRef AllFields As Byte(), ByRef BlockCount As Integer, ByRef ZeroByteCounter As Integer, ByRef TotalBytesCopied As Integer)
        'Make sure the BlockReadResult below is set to zero if you want to admit a failure if blocks are missing bytes.
        Dim BlockReadResult As UnitechRFIDReader.RDINT_RESULT

        Dim LastLocation As Integer = 0
        Dim TagLocation As Integer = 0
        Dim CountLengthBytes As Integer = 0
        Dim TagDataBlockString As Byte() = New Byte(255) {}
        Dim BlockBytes As Byte() = New Byte(63) {}
        Try
            BlockReadResult = UnitechRFIDReader.RDINTDll.TI_ISO15693Read(ModuleNumber, AreaStartByte, 16, BlockBytes)
            If BlockReadResult = UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                CountLengthBytes = 0
                ' Counts non-zero bytes anywhere in the 64-byte buffer, while the copy below takes
                ' that many bytes from the front, so the data is assumed to come before all zero
                ' padding. Example: 41 42 03 43 followed by zeros gives 4.
                For Each bb In BlockBytes
                    If Not bb = 0 Then
                        CountLengthBytes = CountLengthBytes + 1      'calculates the length of the returned string
                    End If
                Next
                'This string strips out the null chars.
                ReDim TagDataBlockString(CountLengthBytes - 1)
                'This part is pulling out a byte array the size of the returned data after removing the null terminators
                Array.Copy(BlockBytes, 0, TagDataBlockString, 0, CountLengthBytes)

                ' Searches again from just past each hit. Data 41 03 42 03 44 finds indices 1 and
                ' 3, which adds 2 to the count, and the search from index 4 returns -1.
                Do While TagLocation > -1
                    TagLocation = Array.IndexOf(TagDataBlockString, CByte(3), LastLocation, TagDataBlockString.Length - LastLocation)
                    LastLocation = TagLocation + 1
                    If TagLocation > -1 Then
                        ZeroByteCounter = ZeroByteCounter + 1
                    End If
                Loop
                ' The count spans every block read so far, because the caller passes the same
                ' counter each time; FindAndWriteTag stops writing once at least seven 3 bytes
                ' have gone out.
                If ZeroByteCounter >= 7 Then
                    BlockCount = 10
                Else
                    BlockCount = BlockCount + 1
                End If
                ' AllFields is 256 bytes in both callers, and four reads of at most 64 bytes fit
                ' in it.
                Array.Copy(TagDataBlockString, 0, AllFields, TotalBytesCopied, TagDataBlockString.Length)
                TotalBytesCopied = TotalBytesCopied + CountLengthBytes
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Confirms the artifact's own tag is in range, builds its tag data string and writes it 4
    ''' bytes per block from block 0 upward. The string is padded with 3s to a multiple of 4 plus
    ''' one extra 3, and past its end each block is filled with 3s. Writing stops after block 63, or
    ''' when a block brings the count of 3s to seven or more. Example: ABCDEFGHIJ becomes 13
    ''' characters and is written as ABCD, EFGH, IJ33, 3333, 3333, which counts 10 markers.
    ''' </summary>
    Public Function FindAndWriteTag(ByVal ArtFact As Artifact) As ReturnCodes
        Try
            Dim RetVal As ReturnCodes
            ' A different tag in range gives WrongTagFound, so no write is attempted.
            RetVal = ScanForTag(ArtFact.RFID, 300)
            If RetVal <> ReturnCodes.TagFound Then
                Return RetVal
            End If
            If ArtFact Is Nothing Then
                Return ReturnCodes.ArtifactCouldNotBeParsedFromTagData
            End If

            Dim Bytelen As Integer
            Dim TagFieldNumber As Integer = 0
            Dim NumBytesToCopy As Integer = 0
            Dim TotalBytesCopied As Integer = 0
            Dim passcheck As Boolean = False
            Dim i As Integer
            Dim i2 As Integer
            Dim nullcnt As Integer
            Dim bytone As Integer
            Dim SystemByte As Byte
            Dim databyt(3) As Byte
            'Determine length of tag ID string from inventory
            Dim RFIDTagBytes() As Byte = HexStringToByteArray(ArtFact.RFID)
            Dim FullTagDataString = ArtFact.CreateTagDataString
            Dim FullTagLength As Integer

            'make sure length is multiple of 4 or adjust the string to be multiple by 4
            'to prevent errors
            FullTagLength = Len(FullTagDataString) Mod 4
            If FullTagLength <> 0 Then
                Dim appendstring As Integer = 4 - FullTagLength
                For i2 = 1 To appendstring
                    FullTagDataString = FullTagDataString + ChrW(3)
                Next
            End If
            ' The extra 3 ensures at least one marker even when the length was already a multiple
            ' of 4.
            FullTagDataString = FullTagDataString + ChrW(3)
            nullcnt = 0
            'Up the number of bytes to write to, index on the variable to keep up with the count.

            Do While bytone < 64 And nullcnt < 7
                ' Builds the next 4-byte block from the front of the remaining string.
                i2 = 0
                Do While i2 <= 3
                    ' Every 3 character counts toward the seven markers, and past the end of the
                    ' string only 3s are written.
                    If Mid(FullTagDataString, i2 + 1, 1) = ChrW(3) OrElse Mid(FullTagDataString, i2 + 1, 1) = "" Then
                        nullcnt = nullcnt + 1
                        databyt(i2) = 3
                    Else
                        databyt(i2) = Asc(Mid(FullTagDataString, i2 + 1, 1))
                    End If
                    i2 = i2 + 1
                Loop
                ' Drops the 4 consumed characters; Mid past the end yields an empty string, which
                ' the loop above turns into 3s.
                FullTagDataString = Mid(FullTagDataString, i2 + 1)

                ' bytone is the block number. A failed block write stops at once with
                ' WriteTagDataError, and the earlier blocks stay written.
                If UnitechRFIDReader.RDINTDll.TI_ISO15693Write(ModuleNumber, CByte(bytone), databyt) <> UnitechRFIDReader.RDINT_RESULT.LRSUCCESS Then
                    passcheck = False
                    Utilities.AlertBox("Error Writing Tag Data.")
                    Return ReturnCodes.WriteTagDataError
                End If

                passcheck = True
                bytone = bytone + 1
            Loop

            If passcheck = False Then
                Utilities.AlertBox("Error Writing Tag Data.")
                Return ReturnCodes.TagWriteError
            End If

        Catch ex As Exception
            Utilities.AlertBox("Error Writing Tag Data:{0}", New Object() {ex.Message})
            ' Exceptions, including a malformed RFID hex string, end as TagWriteFailure.
            Return ReturnCodes.TagWriteFailure
        End Try
        Return ReturnCodes.TagWriteSucceeded
    End Function
    ''' <summary>
    ''' Converts pairs of hex digits in either case to bytes, e.g. E0ff gives &amp;HE0, &amp;HFF. An
    ''' odd-length string throws when the last pair runs off the end.
    ''' </summary>
    Private Function HexStringToByteArray(ByVal Str As String) As Byte()
        'Tag ID looks like 0006100000700FE0, it's 16 characters and we need an 8-length byte array
        Dim Bytes As Byte() = New Byte(CInt(Str.Length / 2) - 1) {}
        Dim B As Integer
        For i As Integer = 0 To Str.Length - 1 Step 2
            Dim ts As String = Str.Substring(i, 2)
            Bytes(B) = Convert.ToByte(ts, 16)
            B = B + 1
        Next
        Return Bytes
    End Function
End Class
