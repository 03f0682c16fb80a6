/*
 * Receives a fixed 12-byte UID and offers it both as a DataBlock and as a Base16 string.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class SystemGetDeviceUidResponse : SimpleResponse
    {
        public SystemGetDeviceUidResponse()
        {
            this.Parameters.ByteArrayFixed("Uid", 12);
        }

        /// <summary>
        /// The null-conditional yields a null string when Uid is null instead of throwing.
        /// </summary>
        public string DeviceUid => this.Uid?.Base16;

        public DataBlock Uid => this.ByteArray("Uid").Value;
    }
}
