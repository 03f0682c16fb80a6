''' <summary>
''' Drives one S002Scanner RFID reader: it opens the connection, polls for a tag ID, reads a tag's
''' 256 data bytes into an Artifact, and writes an Artifact back onto its tag. Connect must succeed
''' first, because every scan checks IsConnected and otherwise returns ReaderConnectionError. Both
''' FindAndReadTag and FindAndWriteTag begin with a scan that supplies the tag's hex ID. That ID is
''' turned into the byte key used to address the tag's blocks. Byte value 3 marks the end of the
''' data in both directions: the writer keeps writing threes until it has written seven, and the
''' reader stops fetching blocks once it has counted seven.
''' </summary>
Public Class S002Control
    ''' <summary>
    ''' The single reader instance that every method uses. It is created in New, and Connect creates
    ''' it again if it is Nothing.
    ''' </summary>
    Dim mS002Scanner As S002Scanner
    ''' <summary>
    ''' Passed to OpenReader each time Connect has to open the reader.
    ''' </summary>
    Const cMaxTagLength As Integer = 6
    Dim miTagReadAttempts As Integer = 3

    ''' <summary>
    ''' Results shared by the scan, read and write methods. Read and write return a failed scan's
    ''' code unchanged, so callers of either may also see the scan codes.
    ''' </summary>
    Public Enum ReturnCodes
        WrongTagFound
        NoTagFound
        TagFound
        ArtifactCouldNotBeParsedFromTagData
        WriteTagDataError
        TagWriteError
        TagWriteFailure
        TagWriteSucceeded
        TagReadError
        TagNotRead
        TagReadSucceeded
        ReaderConnectionError
    End Enum

    Sub New()
        Utilities.AddToLog("S002Control:new")
        mS002Scanner = New S002Scanner
    End Sub

    ''' <summary>
    ''' Returns True when the reader is already open, so calling it again does no harm. It returns
    ''' False when OpenReader fails or anything throws; the exception is only logged.
    ''' </summary>
    Function Connect() As Boolean
        Try
            If mS002Scanner Is Nothing Then mS002Scanner = New S002Scanner

            If mS002Scanner.IsConnected = False Then
                If mS002Scanner.OpenReader(cMaxTagLength) = False Then Return False
            End If
        Catch ex As Exception
            Utilities.AddToLog("S002Control:connect error: " & ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Any exception from CloseReader is discarded, so Disconnect never throws.
    ''' </summary>
    Sub Disconnect()
        Try
            If mS002Scanner IsNot Nothing Then
                mS002Scanner.CloseReader()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Polls the reader until a tag answers or the timeout passes. Tag works both ways: its
    ''' IDString on entry is the expected ID (empty means any tag), and on return it holds what the
    ''' reader filled in.
    ''' </summary>
    Private Function ScanForTagInternal(ByRef Tag As S002Scanner.RFIDTag, Optional TOutms As Integer = 300) As ReturnCodes
        Try
            Dim ExpectedNumber As String = String.Empty
            ' VB string equality treats Nothing as "", so a tag whose ID is Nothing is also
            ' matched against any tag.
            If Tag.IDString <> String.Empty Then ExpectedNumber = Tag.IDString
            If mS002Scanner Is Nothing Then Return ReturnCodes.ReaderConnectionError
            If mS002Scanner.IsConnected = False Then Return ReturnCodes.ReaderConnectionError

            ' Do...Loop While runs the body once before testing the deadline, so a timeout of 0 or
            ' less still gets a single read attempt.
            Dim TO_MS As DateTime = Now.AddMilliseconds(TOutms)
            Do
                ' A False result means nothing answered yet, and polling continues until the
                ' deadline.
                If mS002Scanner.ISOReadTagID(Tag) Then
                    If ExpectedNumber = String.Empty Then
                        Utilities.AddToLog("S002RFIDControl:scanForTag, tag: {0} found successfully", Tag.IDString)
                        Return ReturnCodes.TagFound
                    ElseIf ExpectedNumber = Tag.IDString Then
                        Utilities.AddToLog("S002Control:ScanForTag, tag: {0} found successfully", Tag.IDString)
                        Return ReturnCodes.TagFound
                    ElseIf ExpectedNumber <> Tag.IDString Then
                        Utilities.AddToLog("S002Control:ScanForTag, unexpected tag: {0} found while looking for tag {1}", Tag.IDString, ExpectedNumber)
                        Return ReturnCodes.WrongTagFound
                    End If
                End If
                ' Lets the UI process messages during this busy poll, which can last the full
                ' timeout.
                Application.DoEvents()
            Loop While Now.CompareTo(TO_MS) <= 0
        Catch ex As Exception
            ' An exception ends polling and falls through to NoTagFound, so a reader fault looks
            ' the same as an empty field.
            Utilities.AddToLog("S002Control.scanForTag, error: {0}", ex.Message)
        End Try
        Return ReturnCodes.NoTagFound
    End Function

    ''' <summary>
    ''' Looks for one specific tag. A different tag in range gives WrongTagFound instead of
    ''' TagFound.
    ''' </summary>
    Function ScanForTag(TagID As String, Optional TOutms As Integer = 300) As ReturnCodes
        Dim NewTag As New S002Scanner.RFIDTag With {.IDString = TagID}
        Return ScanForTagInternal(NewTag, TOutms)
    End Function

    ''' <summary>
    ''' Accepts whichever tag answers first.
    ''' </summary>
    Function ScanForTag(Optional TOutms As Integer = 300) As ReturnCodes
        Dim NewTag As New S002Scanner.RFIDTag
        Return ScanForTagInternal(NewTag, TOutms)
    End Function

    ''' <summary>
    ''' Finds any tag, reads its 64 four-byte blocks in chunks, and parses them into Art, which also
    ''' receives the tag ID. The whole read shares a 5-second budget. A failed chunk read retries
    ''' the same chunk, but an exception aborts at once.
    ''' </summary>
    Function FindAndReadTag(ByRef Art As Artifact) As ReturnCodes
        Dim ScanResult As ReturnCodes
        Dim iPos As Integer = 0
        Dim iStart As Integer = 0
        Dim iTagsRead As Integer = 0
        Dim iState As Integer = 0

        Dim TagDataBytes As Byte()
        Dim CurrentDataBytes() As Byte = {0}
        ' 256 bytes = 64 blocks × 4 bytes. States 0–8 each copy 28 bytes (7 blocks) to offset 28 ×
        ' state, and state 9 fills the last 4 bytes.
        Dim DataArray(255) As Byte
        Dim T As S002Scanner.RFIDTag
        Dim ArtKey As Byte()
        Dim bSucceeded As Boolean
        Dim ScanTimeOut As DateTime

        ' Uses the default 300 ms timeout. T starts with no ID, so any tag is accepted.
        ScanResult = ScanForTagInternal(T)
        If ScanResult <> ReturnCodes.TagFound Then Return ScanResult

        Utilities.AddToLog("S002Control:FindAndReadTag: read tag ID: {0}", T.IDString)

        ' The hex ID string becomes the key that addresses this tag in every block read below.
        ArtKey = convertRFIDstringToByteArray(T.IDString)

        Dim TagReadAttempts As Integer = 0

        ' The deadline covers all chunk reads together, not each one.
        ScanTimeOut = Now.AddMilliseconds(5000)

        While Now.CompareTo(ScanTimeOut) < 0
            Try
                ' States 0–8 read blocks 7 × state through 7 × state + 6, state 9 reads block 63,
                ' and state 10 parses. A chunk read that returns False leaves the state unchanged,
                ' so the next pass retries it.
                Select Case iState
                    Case 0
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 0, 7, CurrentDataBytes) Then
                            Array.Copy(CurrentDataBytes, 0, DataArray, 0, 28)
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            ' Once seven threes have been seen, the remaining chunks are skipped
                            ' and their part of DataArray stays zero.
                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 1
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 7, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 2
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 14, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 2, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 3
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 21, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 3, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 4
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 28, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 4, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 5
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 35, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 5, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 6
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 42, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 6, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 7
                        bSucceeded = mS002Scanner.ISOReadMultipleBlocks(ArtKey, 49, 7, CurrentDataBytes)
                        iPos = 0
                        iStart = 0
                        'Find the number of terminating 3's
                        If bSucceeded Then
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 7, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 8
                        If mS002Scanner.ISOReadMultipleBlocks(ArtKey, 56, 7, CurrentDataBytes) Then
                            iPos = 0
                            iStart = 0
                            'Find the number of terminating 3's
                            While iPos > -1
                                iPos = Array.IndexOf(CurrentDataBytes, CByte(3), iStart, CurrentDataBytes.Length - iStart)
                                If iPos > -1 Then
                                    iStart = iPos + 1
                                    iTagsRead += 1
                                End If
                            End While

                            Array.Copy(CurrentDataBytes, 0, DataArray, 28 * 8, 28)

                            If iTagsRead >= 7 Then
                                iState = 10
                            Else
                                iState += 1
                            End If
                        End If
                    Case 9
                        ' Block 63 is read alone into bytes 252–255. The state then moves to 10
                        ' after this single attempt.
                        mS002Scanner.ISOReadMultipleBlocks(ArtKey, 63, 1, CurrentDataBytes)
                        Array.Copy(CurrentDataBytes, 0, DataArray, 252, 4)

                        iState += 1
                    Case 10
                        ' The parser receives a fresh copy rather than the working buffer.
                        TagDataBytes = New Byte(255) {}
                        Array.Copy(DataArray, 0, TagDataBytes, 0, 256)

                        TagReadAttempts = miTagReadAttempts

                        ' TryParseTagData returning Nothing is reported as
                        ' ArtifactCouldNotBeParsedFromTagData.
                        Art = Artifact.TryParseTagData(TagDataBytes)
                        If Art Is Nothing Then
                            Utilities.AddToLog("S002Control:FindAndReadTag:ERROR:TagData read but could not be se into the artifact")
                            Return ReturnCodes.ArtifactCouldNotBeParsedFromTagData
                        End If
                        'Store the RFID into the Art
                        Art.RFID = T.IDString
                        Return ReturnCodes.TagReadSucceeded
                End Select
            Catch ex As Exception
                ' Any exception ends the whole read immediately with TagReadError; there is no
                ' retry.
                Utilities.AddToLog("S002Control.FindAndReadTag, error: {0}", ex.Message)
                TagReadAttempts += 1
                Return ReturnCodes.TagReadError
            End Try
            ' Keeps the UI responsive between chunk reads.
            Application.DoEvents()
        End While
        ' Reached only when the 5-second deadline passes before state 10.
        Return ReturnCodes.TagNotRead
    End Function

    ''' <summary>
    ''' Confirms that the tag in range is the one named by ArtFact.RFID, then writes the artifact's
    ''' tag data four bytes per block, starting at block 0. Writing stops once seven threes have
    ''' been written. Any failed block write aborts the rest.
    ''' </summary>
    Function FindAndWriteTag(ArtFact As Artifact) As ReturnCodes
        Try
            'Searching for the correct tag
            Dim ScanResult As ReturnCodes = ScanForTag(ArtFact.RFID)
            ' A missing tag or a different tag ends the call here, before any block is written.
            If ScanResult <> ReturnCodes.TagFound Then Return ScanResult

            If ArtFact Is Nothing Then Return ReturnCodes.ArtifactCouldNotBeParsedFromTagData


            Dim LastWrite As Boolean = False
            Dim iRFID(3) As Byte
            Dim IDKey() As Byte
            Dim i, c As Integer
            Dim iThreesFound As Integer
            Dim TagDataString As String


            ' The key is built from the artifact's stored RFID, which the scan has just confirmed
            ' is the tag in range.
            IDKey = convertRFIDstringToByteArray(ArtFact.RFID)


            TagDataString = ArtFact.CreateTagDataString


            'Pad the end of the tagData with 3s untill the string is a sultiple of four
            If Len(TagDataString) Mod 4 <> 0 Then
                ' For example, a 10-character string gets 4 − 10 Mod 4 = 2 threes and becomes 12
                ' characters long.
                For i = 1 To (4 - Len(TagDataString) Mod 4)
                    TagDataString &= Chr(3)
                Next
            End If

            ' A terminating 3 is always added, even when the length was already a multiple of
            ' four.
            TagDataString &= Chr(3)

            'Write 4 bytes into each block (64 * 4 = 256 bytes = tag capacity)
            'until the last block is reached or seven threes have been written
            c = 0
            ' iThreesFound starts at 0. With the 13-character example, blocks 0–1 hold data, block
            ' 2 adds 2 threes, block 3 adds 4 (a total of 6), and block 4 adds 4 more. That makes
            ' 10 threes, so blocks 0–4 are written.
            While c < 64 And iThreesFound < 7
                i = 0
                While i <= 3
                    ' Mid returns "" past the end of the string, so positions after the data are
                    ' also written as 3.
                    If Mid(TagDataString, i + 1, 1) = Chr(3) OrElse Mid(TagDataString, i + 1, 1) = "" Then
                        'The three desginates the end of the string, and past it only threes are written
                        iThreesFound += 1
                        iRFID(i) = 3
                    Else
                        ' A character whose Asc code exceeds 255 overflows the Byte, and the
                        ' exception ends the write with TagWriteFailure.
                        iRFID(i) = Asc(Mid(TagDataString, i + 1, 1))
                    End If
                    i += 1
                End While
                'Crop the just read byte(s) from the variable
                TagDataString = Mid(TagDataString, i + 1)

                ' Writes block c. On failure the method returns WriteTagDataError, and blocks
                ' already written stay on the tag.
                LastWrite = mS002Scanner.ISOWriteBlock(IDKey, c, iRFID, True)
                If LastWrite = False Then
                    Utilities.AddToLog("S002Control.FindAndWriteTag,error Failed to write tag data")
                    Return ReturnCodes.WriteTagDataError
                End If
                c += 1
            End While

            If LastWrite = False Then
                Utilities.AddToLog("S002Control.FindAndWriteTag, error Failed to write tag data")
                Return ReturnCodes.TagWriteError
            End If
        Catch ex As Exception
            Utilities.AddToLog("S002Control.FindAndWriteTag, error: {0}", ex.Message)
            ' Exceptions from scanning, formatting or writing all map to TagWriteFailure.
            Return ReturnCodes.TagWriteFailure
        End Try
        Return ReturnCodes.TagWriteSucceeded
    End Function

    ''' <summary>
    ''' Turns each pair of hex digits into one byte. For example, "E004A1" becomes {&amp;HE0,
    ''' &amp;H04, &amp;HA1}.
    ''' </summary>
    Private Function convertRFIDstringToByteArray(IDString As String) As Byte()
        Dim Responsestring As Integer
        Dim idx As Integer
        ' The array is sized for Length / 2 bytes, so the ID is expected to have an even number of
        ' hex digits. An empty ID yields an empty array.
        Dim bytearray((IDString.Length / 2) - 1) As Byte

        Responsestring = 0
        idx = 0
        While idx <= IDString.Length - 1
            Dim v As String = IDString.Substring(idx, 2)
            bytearray(Responsestring) = Convert.ToByte(v, 16)
            Responsestring = Responsestring + 1
            idx = idx + 2
        End While
        Return bytearray
    End Function
End Class
