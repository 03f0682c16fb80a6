/*
 * Requests the currently selected tag types; it sends no parameters.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class RfGetTagTypesCommand : SimpleCommand<RfGetTagTypesResponse>
    {
        public RfGetTagTypesCommand()
            : base(SimpleCommandId.RfGetTransponders)
        {
        }
    }
}
