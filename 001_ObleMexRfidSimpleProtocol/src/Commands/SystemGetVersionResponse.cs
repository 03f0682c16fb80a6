/*
 * Returns the version as an ASCII string parameter read by name.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class SystemGetVersionResponse : SimpleResponse
    {
        public SystemGetVersionResponse()
        {
            this.Parameters.Ascii("Version");
        }

        public string Version => this.Ascii("Version").Value;
    }
}
