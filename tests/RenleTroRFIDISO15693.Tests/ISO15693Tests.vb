Imports RenleTro.RFID.ISO15693
Imports Xunit

Public Class ISO15693Tests

    <Fact>
    Public Sub CommandHoldsItsRequest()
        Dim Data() As Byte = {&H5}
        ' DataRate Or Option must come to 0x42, and ReadSingleBlock is expected as command byte
        ' 0x20, which ToString shows in decimal as 32.
        Dim Cmd As New ISO15693Command(RequestFlags.DataRate Or RequestFlags.Option, CommandId.ReadSingleBlock, Data)
        ' Changing the caller's array after construction must leave Cmd.Data at 05, so the command
        ' may not share that array.
        Data(0) = &H9

        Assert.Equal(CByte(&H42), CByte(Cmd.Flags))
        Assert.Equal(CByte(&H20), Cmd.CmdId)
        Assert.Equal(New Byte() {&H5}, Cmd.Data)
        Assert.Equal("[ISO15693Command] Flags=DataRate, Option, Cmd=32, Data=05", Cmd.ToString())
        Assert.Equal("Read Single Block", CommandIdToString(CType(Cmd.CmdId, CommandId)))
    End Sub

    <Fact>
    Public Sub ResponseWithAndWithoutTheErrorFlag()
        ' Flags byte 0x00 has no error bit, so the four bytes after it become the data.
        Dim Ok = ISO15693Response.Parse(New Byte() {&H0, &HA1, &HB2, &HC3, &HD4})
        Assert.False(Ok.IsError)
        Assert.Equal(New Byte() {&HA1, &HB2, &HC3, &HD4}, Ok.Data)

        ' Only bytes 1 and 2 are read: flags 0x01 set the error bit and 0x10 is the error code,
        ' while the 0xFF before and the 0x00 after fall outside the window.
        Dim Failed = ISO15693Response.TryParse(New Byte() {&HFF, &H1, &H10, &H0}, 1, 2)
        Assert.True(Failed.IsError)
        Assert.Equal(ErrorId.BlockNotAvailable, Failed.ErrId)
        ' The error code is not counted in the response data.
        Assert.Equal(0, Failed.DataLength)
        Assert.Equal("Block Not Available", ErrorIdToString(Failed.ErrId))

        ' An error flag without its code, and an empty frame, give Nothing.
        Assert.Null(ISO15693Response.TryParse(New Byte() {&H1}))
        Assert.Null(ISO15693Response.Parse(New Byte() {}))
    End Sub

    <Fact>
    Public Sub TagInfoWithAllOptionalFields()
        ' Flags, UID least significant byte first, DSFID, AFI, blocks-1, size-1, IC reference.
        Dim Rsp = ISO15693Response.Parse(New Byte() {&H0, &HF, &H78, &H56, &H34, &H12, &H0, &H1, &H4, &HE0, &H11, &H22, &H1B, &H3, &H33})
        ' Info flags 0x0F mark all four optional fields, and the reversed UID bytes give
        ' E004010012345678; 0x1B+1 = 28 blocks of 0x03+1 = 4 bytes, so 112 bytes in all.
        Dim Info = TagInfo.Parse(Rsp)

        Assert.Equal("E004010012345678", Info.ToString())
        Assert.Equal(CByte(&H11), Info.DSFID)
        Assert.Equal(CByte(&H22), Info.AFI)
        Assert.Equal(28, Info.ActualNumBlocks)
        Assert.Equal(4, Info.ActualBlockSize)
        Assert.Equal(112, Info.TotalMemory)
        Assert.Equal(CByte(&H33), Info.ICRef)
    End Sub

    <Fact>
    Public Sub TagInfoWithoutOptionalFieldsAndTooShort()
        ' Info flags 0x08 mark only the IC reference, so DSFID stays 0.
        Dim Info = TagInfo.Parse(ISO15693Response.Parse(New Byte() {&H0, &H8, &H1, &H0, &H0, &H0, &H0, &H0, &H4, &HE0, &H44}))

        Assert.Equal(&HE004000000000001UL, Info.UID)
        Assert.Equal(CByte(0), Info.DSFID)
        Assert.Equal(1, Info.ActualNumBlocks)
        Assert.Equal(CByte(&H44), Info.ICRef)

        ' The memory size is flagged but missing.
        Assert.Null(TagInfo.TryParse(ISO15693Response.Parse(New Byte() {&H0, &H4, &H1, &H0, &H0, &H0, &H0, &H0, &H4, &HE0})))
    End Sub

End Class
