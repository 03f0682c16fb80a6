/*
 * Returns the bytes of one ISO 15693 block as a variable-length array, read by position 2 instead
 * of by its BlockData name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class Iso15693ReadSingleBlockResponse : SimpleResponseResult
    {
        public Iso15693ReadSingleBlockResponse()
        {
            this.Parameters.ByteArrayVariable("BlockData");
        }

        public DataBlock BlockData
        {
            get { return this.ByteArray(2).Value; }
        }
    }
}
