/*
 * Reads a single 32-bit tick count from the reply, fetched by the name Ticks.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using Builders;

    using Parameters;

    public class SystemGetTicksResponse : SimpleResponse
    {
        public SystemGetTicksResponse()
        {
            this.Parameters.UInt32("Ticks");
        }

        public const int IndexOfTicks = 1;

        public uint Ticks => this.UInt32("Ticks").Value;
    }
}
