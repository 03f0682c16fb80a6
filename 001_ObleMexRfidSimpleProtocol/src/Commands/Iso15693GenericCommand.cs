/*
 * Builds an ISO 15693 generic request whose four parameters, Flags, Command, Data and BufferSize,
 * are declared in order in the constructor and then read and written by position.
 */
namespace ObleMex.Rfid.SimpleProtocol.Commands
{
    using System;

    using AsciiProtocol;

    using Builders;

    using Parameters;

    public class Iso15693GenericCommand : SimpleCommand<Iso15693GenericResponse>
    {
        public Iso15693GenericCommand()
            : base(SimpleCommandId.Iso15693GenericCommand)
        {
            // Defaults are Flags 16, Command 32 and BufferSize 32; the order of these calls fixes
            // the indices 1 to 4 that the properties below use.
            this.Parameters.Byte("Flags", 16)
                .Byte("Command", 32)
                .ByteArrayVariable("Data")
                .Byte("BufferSize", 32);
        }

        public byte Flags
        {
            get { return this.Byte(1).Value; }
            set { this.Byte(1).Value = value; }
        }

        public byte Command
        {
            get { return this.Byte(2).Value; }
            set { this.Byte(2).Value = value; }
        }

        public DataBlock Data
        {
            get { return this.ByteArray(3).Value; }
            set { this.ByteArray(3).Value = value; }
        }

        public byte BufferSize
        {
            get { return this.Byte(4).Value; }
            set { this.Byte(4).Value = value; }
        }
    }
}
