/*
 * Receives the ISO 15693 system information as a fixed 15-byte array, which the SystemInfo
 * property looks up by name rather than by position.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class Iso15693GetSystemInformationResponse : SimpleResponseResult
    {
        public Iso15693GetSystemInformationResponse()
        {
            this.Parameters.ByteArrayFixed("SystemInfo", 15);
        }

        public DataBlock SystemInfo
        {
            get { return this.ByteArray("SystemInfo").Value; }
        }
    }
}
