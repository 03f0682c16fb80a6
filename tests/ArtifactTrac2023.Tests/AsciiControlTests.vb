Imports System.Threading
Imports ReaderSimulator

''' <summary>
''' The rules the handheld jobs rest on: the tag data format, and AsciiControl's block reads and
''' writes against the simulated reader.
''' </summary>
Public Class AsciiControlTests
    ''' <summary>
    ''' The UID put on the simulated reader, which the read test expects to find afterwards in
    ''' Control.tagInfo.
    ''' </summary>
    Private Const Uid As String = "E004015000A1B2C3"

    ''' <summary>
    ''' Reader is read and then discarded, so its getter runs before the control opens COM6.
    ''' SetupReader's task is waited on, so the control is running before it is returned. Every
    ''' caller stops it in a Finally.
    ''' </summary>
    Private Shared Function Started() As AsciiControl
        Dim Unused = Reader
        Dim Control As New AsciiControl("COM6")
        Control.SetupReader().Wait()
        Assert.True(Control.IsRunning)
        Return Control
    End Function

    ''' <summary>
    ''' Subscribes, starts one read, and waits up to 20 seconds for RFIDTagDataRead, which may be
    ''' raised on another thread. Removing the handler afterwards keeps a later read on the same
    ''' control from overwriting this Result.
    ''' </summary>
    Private Shared Function ReadAll(ByVal Control As AsciiControl) As Byte()
        Dim Result As Byte() = Nothing
        Dim Finished As New ManualResetEvent(False)
        Dim Handler As AsciiControl.RFIDTagDataReadDelegate = Sub(s, b)
                                                                  Result = b
                                                                  Finished.Set()
                                                              End Sub
        AddHandler Control.RFIDTagDataRead, Handler
        Control.ReadTagData()
        Assert.True(Finished.WaitOne(20000), "no data was read")
        RemoveHandler Control.RFIDTagDataRead, Handler
        Return Result
    End Function

    <Fact>
    Public Sub TagDataRoundTripAndTheSevenFieldRule()
        Dim Written As New Artifact("1990.12") With {.Location = "VAULT 3", .LocationDate = New Date(2024, 1, 15), .LocationArea = "Gallery",
                                                     .Title = "Sunset", .Artist = "J. Doe", .Identity = "12345"}
        ' A 100-byte buffer stands in for a tag's memory: the tag data fills the front and the
        ' rest stays zero. If the tag data is longer than 100 bytes, CopyTo throws.
        Dim Data(99) As Byte
        Written.CreateTagData().CopyTo(Data, 0)
        Dim Read As Artifact = Artifact.TryParseTagData(Data)
        Assert.True(Artifact.CompareArtifacts(Written, Read))
        Assert.Equal("Sunset", Read.Title)

        ' Seven fields (no closing tab) are accepted only when the identity has five characters.
        Dim Seven As String = "1990.12" & vbTab & "VAULT 3" & vbTab & "01/15/2024" & vbTab & "Gallery" & vbTab & "Sunset" & vbTab & "J. Doe" & vbTab
        ' Six fields each end in a tab, and the identity comes seventh with no closing tab.
        ' "12345", with five characters, parses; "123" does not.
        Assert.NotNull(Artifact.TryParseTagData(Text.Encoding.ASCII.GetBytes(Seven & "12345")))
        Assert.Null(Artifact.TryParseTagData(Text.Encoding.ASCII.GetBytes(Seven & "123")))
        Assert.Null(Artifact.TryParseTagData(Text.Encoding.ASCII.GetBytes("not an artifact tag")))
    End Sub

    <Fact>
    Public Sub ReadStopsAtTheFirstEndMarkerBlock()
        Dim Tag As SimulatedTag = PutTag(Uid, "")
        ' Four 4-byte blocks: ABCD, EFGH, the FFFFFFFF end marker, then IJKL. The read stops at
        ' block 2, so IJKL never arrives and every byte after the eighth is zero.
        Tag.Load(SimulatedTag.ParseHex("41424344" & "45464748" & "FFFFFFFF" & "494A4B4C"))
        Dim Control As AsciiControl = Started()
        Try
            Dim Data As Byte() = ReadAll(Control)
            Assert.Equal("ABCDEFGH", Text.Encoding.ASCII.GetString(Data, 0, 8))
            Assert.True(Data.Skip(8).All(Function(b) b = 0))
            Assert.Equal(Uid, Control.tagInfo)
        Finally
            Control.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub WriteStoresTheDataThenEndMarkersUpToMaxBlockSize()
        ' The tag starts with 40 "x" bytes, which is ten blocks.
        Dim Tag As SimulatedTag = PutTag(Uid, New String("x"c, 40))
        Dim Control As AsciiControl = Started()
        Try
            Dim Result As Boolean? = Nothing
            Dim Finished As New ManualResetEvent(False)
            AddHandler Control.RFIDTagDataWrite, Sub(s, ok)
                                                     Result = ok
                                                     Finished.Set()
                                                 End Sub
            ' "NEW DATA!" is 9 bytes, which needs three blocks (8 bytes plus 1 padded with three
            ' zeros). With maxBlockSize 9, blocks 3 to 8 get the marker, making 9 blocks or 36
            ' bytes in all.
            Control.maxBlockSize = 9
            Control.WriteTagData(Text.Encoding.ASCII.GetBytes("NEW DATA!"), Text.Encoding.ASCII.GetBytes(New String("x"c, 40)))
            Assert.True(Finished.WaitOne(20000), "the write did not finish")
            Assert.True(Result)

            ' Blocks 0-2 hold the data (the last one padded with zeros), the blocks after it the end
            ' marker, up to the old data's end.
            Assert.Equal("4E45572044415441" & "21000000" & String.Concat(Enumerable.Repeat("FF", 6 * 4)), SimulatedTag.Hex(Tag.Memory.Take(36)))
            ' Reading back stops at the marker in block 3, so trimming the zero padding leaves
            ' exactly the text.
            Assert.Equal("NEW DATA!", Text.Encoding.ASCII.GetString(ReadAll(Control)).TrimEnd(ChrW(0)))
        Finally
            Control.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AFailedBlockReadIsRetriedUntilTheTagIsBack()
        ' 33 characters take nine 4-byte blocks.
        PutTag(Uid, "The quick brown fox jumps over it")
        Dim Control As AsciiControl = Started()
        Try
            Dim Once As Integer = 0
            ' The first time block 2 is reported, the tag leaves the field and comes back 300 ms
            ' later. Interlocked.Increment keeps a second report of block 2 during the retry from
            ' removing it again. The full text must still be read.
            AddHandler Control.WriteProgress, Sub(s, Block)
                                                  If Block = 2 AndAlso Interlocked.Increment(Once) = 1 Then
                                                      Field.Take(Uid)
                                                      ThreadPool.QueueUserWorkItem(Sub()
                                                                                       Thread.Sleep(300)
                                                                                       Field.Put(Uid)
                                                                                   End Sub)
                                                  End If
                                              End Sub
            Assert.Equal("The quick brown fox jumps over it", Text.Encoding.ASCII.GetString(ReadAll(Control)).TrimEnd(ChrW(0)))
        Finally
            Control.Stop()
        End Try
    End Sub
End Class
