/*
 * Requests the device tick counter; no parameters are sent.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class SystemGetTicksCommand : SimpleCommand<SystemGetTicksResponse>
    {
        public SystemGetTicksCommand()
            : base(SimpleCommandId.SystemGetTicksMs)
        {
        }
    }
}
