/*
 * Writes a page on a TI LF MP tag by sending an Address byte followed by a fixed 8-byte WriteData
 * array, both accessed by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class TiLfMpProgramPageCommand : SimpleCommand<TiLfMpProgramPageResponse>
    {
        public TiLfMpProgramPageCommand()
            : base(SimpleCommandId.TiLfMpProgramPageCommand)
        {
            // WriteData is declared with a fixed length of 8, the same length as the arrays in
            // both page responses.
            this.Parameters
                .Byte("Address")
                .ByteArrayFixed("WriteData", 8);
        }

        public byte Address
        {
            get { return this.Byte("Address").Value; }
            set { this.Byte("Address").Value = value; }
        }

        public DataBlock WriteData
        {
            get { return this.ByteArray("WriteData").Value; }
            set { this.ByteArray("WriteData").Value = value; }
        }
    }
}
