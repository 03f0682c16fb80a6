/*
 * Switches the RF field off; only a plain SimpleResponse comes back.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class RfSetRfOffCommand : SimpleCommand<SimpleResponse>
    {
        public RfSetRfOffCommand()
            : base(SimpleCommandId.RfSetRfOff)
        {
        }
    }
}
