/*
 * Selects which tag types the reader handles by sending one 32-bit LF mask and one 32-bit HF mask;
 * the reply is a plain SimpleResponse.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class RfSetTagTypesCommand : SimpleCommand<SimpleResponse>
    {
        public RfSetTagTypesCommand()
            : base(SimpleCommandId.RfSetTransponders)
        {
            // Both masks start at uint.MaxValue, with all 32 bits set, unless a caller overwrites
            // them.
            this.Parameters
                .UInt32("TagTypesLf", uint.MaxValue)
                .UInt32("TagTypesHf", uint.MaxValue);
        }

        public uint TagTypesLf
        {
            get { return this.UInt32("TagTypesLf").Value; }
            set { this.UInt32("TagTypesLf").Value = value; }
        }

        public uint TagTypesHf
        {
            get { return this.UInt32("TagTypesHf").Value; }
            set { this.UInt32("TagTypesHf").Value = value; }
        }
    }
}
