/*
 * Returns an 8-byte ReadData array after programming, found by name rather than by position.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class TiLfMpProgramPageResponse : SimpleResponseResult
    {
        public TiLfMpProgramPageResponse()
        {
            this.Parameters.ByteArrayFixed("ReadData", 8);
        }

        public DataBlock ReadData => this.ByteArray("ReadData").Value;
    }
}
