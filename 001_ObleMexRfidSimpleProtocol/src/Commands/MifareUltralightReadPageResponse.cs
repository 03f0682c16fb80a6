/*
 * Returns MIFARE Ultralight page data as a fixed 16-byte array.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class MifareUltralightReadPageResponse : SimpleResponseResult
    {
        /// <summary>
        /// Position of the Data entry in the parameter list, used in place of its name.
        /// </summary>
        private const int IndexOfData = 2;

        public MifareUltralightReadPageResponse()
        {
            this.Parameters.ByteArrayFixed("Data", 16);
        }

        public DataBlock Data => this.ByteArray(IndexOfData).Value;
    }
}
