/*
 * Sends the ISO 15693 get-system-information request, which carries no parameters of its own.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    public class Iso15693GetSystemInformationCommand : SimpleCommand<Iso15693GetSystemInformationResponse>
    {
        public Iso15693GetSystemInformationCommand()
            : base(SimpleCommandId.Iso15693GetSystemInformation)
        {
        }
    }
}
