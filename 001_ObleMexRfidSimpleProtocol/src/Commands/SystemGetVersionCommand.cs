/*
 * Requests the version text; MaxLen defaults to 255 and has no property, so only the Parameters
 * list can change it.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class SystemGetVersionCommand : SimpleCommand<SystemGetVersionResponse>
    {
        public SystemGetVersionCommand()
            : base(SimpleCommandId.SystemGetVersion)
        {
            this.Parameters.Byte("MaxLen", 255);
        }
    }
}
