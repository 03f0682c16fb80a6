/*
 * Requests the device's unique identifier, with no parameters in the request.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class SystemGetDeviceUidCommand : SimpleCommand<SystemGetDeviceUidResponse>
    {
        public SystemGetDeviceUidCommand()
            : base(SimpleCommandId.SystemGetDeviceUID)
        {
        }
    }
}
