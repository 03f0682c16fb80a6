/*
 * Delivers the read page as a fixed 8-byte array fetched by position 2 rather than by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class TiLfMpGeneralReadPageResponse : SimpleResponseResult
    {
        public TiLfMpGeneralReadPageResponse()
        {
            this.Parameters.ByteArrayFixed("ReadData", 8);
        }

        public DataBlock ReadData => this.ByteArray(2).Value;
    }
}
