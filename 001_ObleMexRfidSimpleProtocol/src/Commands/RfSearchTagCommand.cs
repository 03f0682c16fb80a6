/*
 * Starts a tag search, limiting the returned identifier to MaxIdentifierBytes, a byte defaulting
 * to 16 that the property reads and writes by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class RfSearchTagCommand : SimpleCommand<RfSearchTagResponse>
    {
        public RfSearchTagCommand()
            : base(SimpleCommandId.RfSearchTag)
        {
            this.Parameters
                .Byte("MaxIdentifierBytes", 16);
        }

        public byte MaxIdentifierBytes
        {
            get { return this.Byte("MaxIdentifierBytes").Value; }
            set { this.Byte("MaxIdentifierBytes").Value = value; }
        }
    }
}
