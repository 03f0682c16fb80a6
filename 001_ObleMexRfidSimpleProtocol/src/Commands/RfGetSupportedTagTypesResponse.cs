/*
 * Decodes the supported tag types as two 32-bit masks, one LF and one HF, each preset to
 * uint.MaxValue and read by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class RfGetSupportedTagTypesResponse : SimpleResponse
    {
        public RfGetSupportedTagTypesResponse()
        {
            this.Parameters
                .UInt32("TagTypesLf", uint.MaxValue)
                .UInt32("TagTypesHf", uint.MaxValue);
        }

        public uint TagTypesLf => this.UInt32("TagTypesLf").Value;

        public uint TagTypesHf => this.UInt32("TagTypesHf").Value;
    }
}
