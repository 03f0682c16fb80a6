/*
 * Holds the currently selected tag types as separate LF and HF 32-bit masks, each preset to
 * uint.MaxValue and looked up by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class RfGetTagTypesResponse : SimpleResponse
    {
        public RfGetTagTypesResponse()
        {
            this.Parameters
                .UInt32("TagTypesLf", uint.MaxValue)
                .UInt32("TagTypesHf", uint.MaxValue);
        }

        public uint TagTypesLf => this.UInt32("TagTypesLf").Value;

        public uint TagTypesHf => this.UInt32("TagTypesHf").Value;
    }
}
