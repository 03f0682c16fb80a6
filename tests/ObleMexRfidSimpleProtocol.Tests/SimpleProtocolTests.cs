/*
 * Unit tests for the simple protocol commands. Each test builds a command, compares CommandLine()
 * with an expected hex line, and then feeds reply lines to the command's responder through Reply
 * before checking the parsed response. The tests cover error codes, cut-off and missing replies,
 * and lines that are not simple replies. They also check parameters parsed after variable-length
 * ASCII, and an inventory command whose reply spans several lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ObleMex.Rfid.AsciiProtocol;
using ObleMex.Rfid.AsciiProtocol.Commands;
using ObleMex.Rfid.AsciiProtocol.Responses;
using ObleMex.Rfid.SimpleProtocol;
using ObleMex.Rfid.SimpleProtocol.Builders;
using ObleMex.Rfid.SimpleProtocol.Commands;
using ObleMex.Rfid.SimpleProtocol.Parameters;
using Xunit;

namespace ObleMexRfidSimpleProtocol.Tests
{
    public class SimpleProtocolTests
    {
        /// <summary>
        /// Fails the test unless ProcessReceivedLine returns true, so every reply fed through here
        /// must be one that the responder claims as its own.
        /// </summary>
        private static void Reply(IAsciiCommandSynchronousResponder responder, string line)
        {
            Assert.True(responder.ProcessReceivedLine(new AsciiResponseLine(line), false));
        }

        [Fact]
        public void ReadSingleBlockCommandLineAndReply()
        {
            // BlockNumber 0x0105 should appear as 0501 (low byte 05, then 01), between the code
            // 0D02 and the buffer size FF.
            var command = new Iso15693ReadSingleBlockCommand { BlockNumber = 0x0105 };

            // Code MSB first, block number LSB first, buffer size.
            Assert.Equal(">0D020501FF", command.CommandLine());

            // Going by the error test below, 00 is the error code (none) and 01 the result, 04
            // counts the data bytes, and DEADBEEF is those four bytes.
            Reply(command.Responder, "<000104DEADBEEF");
            Assert.True(command.Response.IsSuccessful);
            Assert.Equal("DEADBEEF", command.Response.BlockData.Base16);
        }

        [Fact]
        public void GenericCommandCarriesTheIsoRequest()
        {
            var command = new Iso15693GenericCommand { Flags = 0x42, Command = 0x20, Data = new DataBlock("07") };

            // The flags 42 and command 20 are followed by the data length 01 and the data 07; the
            // final 20 is written as a separate literal.
            Assert.Equal(">0D0042200107" + "20", command.CommandLine());

            // All six bytes after the length byte 06, zeros included, end up in Data.
            Reply(command.Responder, "<0001060000A1B2C3D4");
            Assert.Equal("0000A1B2C3D4", command.Response.Data.Base16);
        }

        [Fact]
        public void CommandsWithFixedArraysAndAsciiReplies()
        {
            var program = new TiLfMpProgramPageCommand { Address = 3, WriteData = new DataBlock("0102030405060708") };
            // The eight bytes follow the address 03 with no length byte in front of them, unlike
            // the counted data of the ISO 15693 commands above.
            Assert.Equal(">150203" + "0102030405060708", program.CommandLine());

            // The reply has no length byte either, so the eight bytes after the error code and
            // result fill ReadData.
            Reply(program.Responder, "<0001" + "1122334455667788");
            Assert.Equal("1122334455667788", program.Response.ReadData.Base16);

            var version = new SystemGetVersionCommand();
            Assert.Equal(">0001FF", version.CommandLine());
            // 05 counts the bytes of ASCII text that follow, and the response turns them into the
            // string asserted below.
            Reply(version.Responder, "<0005312E322E33");
            Assert.True(version.Response.IsSuccessful);
            Assert.Equal("1.2.3", version.Response.Version);
        }

        [Fact]
        public void SearchTagReplyFillsTypeBitsAndIdentifier()
        {
            var search = new RfSearchTagCommand();
            Assert.Equal(">010410", search.CommandLine());

            // 40 is 64, the identifier's bit count, and 08 is its byte count; the eight bytes
            // E004015000A1B2C3 follow.
            Reply(search.Responder, "<0001" + "80" + "40" + "08" + "E004015000A1B2C3");

            Assert.True(search.Response.IsSuccessful);
            Assert.Equal((TransponderType)0x80, search.Response.TagType);
            Assert.Equal(64, search.Response.IdBitCount);
            Assert.Equal("E004015000A1B2C3", search.Response.Id);

            // Only codes 64 to 95 are Lf types.
            Assert.Null(TransponderHfLf.FromIdentifier("60E004", true, DateTime.Now).StyleLf);
            // Read as the leading byte, 60 is 96, just above the range, and 20 is 32, below it, so
            // neither gives an Lf style.
            Assert.Null(TransponderHfLf.FromIdentifier("20E004", true, DateTime.Now).StyleLf);
        }

        [Fact]
        public void ErrorIncompleteAndMissingReplies()
        {
            var command = new Iso15693ReadSingleBlockCommand();

            // A nonzero error code with nothing after it is still taken as a full reply. The same
            // command is reused below, and each reply replaces the previous parse.
            Reply(command.Responder, "<01");
            Assert.Equal(SimpleError.UnknownFunction, command.Response.ErrorCode);
            Assert.False(command.Response.IsSuccessful);

            // Result true but the block data is cut off.
            Reply(command.Responder, "<000104DEAD");
            Assert.Equal(SimpleError.ReceivedIncomplete, command.Response.ErrorCode);
            Assert.False(command.Response.IsSuccessful);

            // Result false: the reader did the command but it failed, the data may be missing.
            Reply(command.Responder, "<0000");
            Assert.Equal(SimpleError.None, command.Response.ErrorCode);
            Assert.False(command.Response.IsSuccessful);

            // A missing reply clears a Result that stands alone after ErrorCode.
            var result = new SimpleResponseResult { FullResponse = "<0001" };
            // Setting FullResponse to null is expected to reset the parsed Result to false.
            Assert.True(result.IsSuccessful);
            result.FullResponse = null;
            Assert.False(result.Result);

            // Building the line again clears the last reply.
            command.CommandLine();
            // Building the line resets the responder, so it is no longer finished and reports
            // NotReceived until a new reply arrives.
            Assert.Equal(SimpleError.NotReceived, command.Response.ErrorCode);
            Assert.False(command.Responder.IsResponseFinished);
        }

        [Fact]
        public void ResponderIgnoresLinesThatAreNotSimpleReplies()
        {
            var command = new SystemGetTicksCommand();

            // A line without the leading < is refused and leaves the responder waiting.
            Assert.False(command.Responder.ProcessReceivedLine(new AsciiResponseLine("OK:"), false));
            Assert.False(command.Responder.IsResponseFinished);
        }

        [Fact]
        public void FieldsAfterAnAsciiStringAreReadFromTheRightPlace()
        {
            var parameters = new List<ISimpleParameter>().Ascii("Name").Byte("After").UInt16("Word", 0, true);
            // The 02 in front counts the ASCII bytes 4142, which gives AB; 7F and 1234 follow.
            var line = "024142" + "7F" + "1234";
            var index = 0;

            // Each parameter starts reading where the previous one stopped, so the index must end
            // at 12, the full line.
            Assert.All(parameters, p => Assert.True(p.TryParseHexFrom(line, ref index)));

            Assert.Equal(line.Length, index);
            Assert.Equal("AB", ((SimpleParameterAscii)parameters[0]).Value);
            Assert.Equal(0x7F, ((SimpleParameterByte)parameters[1]).Value);
            // With these arguments 1234 yields 0x1234, so this word is read most significant byte
            // first.
            Assert.Equal(0x1234, ((SimpleParameterUInt16)parameters[2]).Value);
        }

        [Fact]
        public void InventoryCollectsOneTransponderPerIdLine()
        {
            var inventory = new InventoryTranspondersCommand();
            Assert.Equal(".it", inventory.CommandLine());

            // Each reply line below, from the echoed CS: line to the closing OK:, must be
            // accepted.
            inventory.Responder.ClearLastResponse();
            foreach (var line in new[] { "CS: .it", "ID: E004015000A1B2C3", "ID: E004015000D4E5F6", "OK:" })
            {
                Reply(inventory.Responder, line);
            }

            Assert.True(inventory.Response.IsSuccessful);
            // One transponder is added per ID: line, in the order the lines arrived.
            Assert.Equal(new[] { "E004015000A1B2C3", "E004015000D4E5F6" }, inventory.Transponders.Select(t => t.Identifier));

            // A new run starts with an empty list.
            inventory.Responder.ClearLastResponse();
            Reply(inventory.Responder, "ER: 005");
            Assert.Empty(inventory.Transponders);
            // The ER: line ends the run, and the code after it is kept as the text 005.
            Assert.Equal("005", inventory.Response.ErrorCode);
        }
    }
}
