/*
 * Requests one page from a TI LF MP tag; the Address byte is the command's first parameter and is
 * accessed at index 1.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class TiLfMpGeneralReadPageCommand : SimpleCommand<TiLfMpGeneralReadPageResponse>
    {
        public TiLfMpGeneralReadPageCommand()
            : base(SimpleCommandId.TiLfMpGeneralReadPage)
        {
            this.Parameters.Byte("Address");
        }

        public byte Address
        {
            get { return this.Byte(1).Value; }
            set { this.Byte(1).Value = value; }
        }
    }
}
