/*
 * Requests one ISO 15693 block: BlockNumber is a 16-bit parameter at index 1 and BufferSize is a
 * byte at index 2.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    using System;

    public class Iso15693ReadSingleBlockCommand : SimpleCommand<Iso15693ReadSingleBlockResponse>
    {
        public Iso15693ReadSingleBlockCommand()
            : base(SimpleCommandId.Iso15693ReadSingleBlock)
        {
            // The call order here fixes the indices the properties use; BufferSize defaults to
            // 0xFF, the largest byte value.
            this.Parameters
                .UInt16("BlockNumber")
                .Byte("BufferSize", 0xFF);
        }

        public UInt16 BlockNumber
        {
            get { return this.UInt16(1).Value; }
            set { this.UInt16(1).Value = value; }
        }

        public byte BufferSize
        {
            get { return this.Byte(2).Value; }
            set { this.Byte(2).Value = value; }
        }
    }
}
