/*
 * Parses a found tag as a type byte, an identifier bit count and a variable-length identifier, and
 * exposes the identifier as a Base16 string.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class RfSearchTagResponse : SimpleResponseResult
    {
        public RfSearchTagResponse()
        {
            this.Parameters
                .Byte("TagType")
                .Byte("IdBitCount")
                .ByteArrayVariable("Id");
        }

        /// <summary>
        /// A byte with no matching TransponderType member still casts without error and yields an
        /// unnamed enum value.
        /// </summary>
        public TransponderType TagType => (TransponderType)this.Byte("TagType").Value;

        public byte IdBitCount => this.Byte("IdBitCount").Value;

        public string Id => this.ByteArray("Id").Value.Base16;
    }
}
