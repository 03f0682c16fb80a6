/*
 * Asks for a MIFARE Ultralight page; the single Page byte is the first parameter declared here and
 * is accessed at index 1.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class MifareUltralightReadPageCommand : SimpleCommand<MifareUltralightReadPageResponse>
    {
        public MifareUltralightReadPageCommand()
            : base(SimpleCommandId.MifareUltralightReadPage)
        {
            this.Parameters.Byte("Page");
        }

        public byte Page
        {
            get { return this.Byte(1).Value; }
            set { this.Byte(1).Value = value; }
        }
    }
}
