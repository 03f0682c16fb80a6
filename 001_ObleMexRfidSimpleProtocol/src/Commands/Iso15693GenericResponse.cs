/*
 * Reads the generic ISO 15693 reply as one variable-length byte array, fetched by position 2
 * rather than by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class Iso15693GenericResponse : SimpleResponseResult
    {
        public Iso15693GenericResponse()
        {
            this.Parameters.ByteArrayVariable("Data");
        }

        public DataBlock Data
        {
            get { return this.ByteArray(2).Value; }
        }
    }
}
