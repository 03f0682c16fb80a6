/*
 * Asks the reader which tag types it supports; the request carries no parameters.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class RfGetSupportedTagTypesCommand : SimpleCommand<RfGetSupportedTagTypesResponse>
    {
        public RfGetSupportedTagTypesCommand()
            : base(SimpleCommandId.RfGetSupportedTransponders)
        {
        }
    }
}
