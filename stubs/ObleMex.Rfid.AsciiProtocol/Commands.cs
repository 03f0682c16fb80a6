// Stand-in for the reader maker's ASCII protocol SDK: the ASCII commands ('.' + name + options)
// that the program builds.
using System;
using System.Text;
using ObleMex.Rfid.AsciiProtocol.Parameters;
using ObleMex.Rfid.AsciiProtocol.Responses;

namespace ObleMex.Rfid.AsciiProtocol.Commands
{
    public abstract class AsciiCommandBase : IAsciiCommand
    {
        protected AsciiCommandBase(string commandName)
        {
            CommandName = commandName;
            MaxSynchronousWait = TimeSpan.FromSeconds(5);
            Parameters = new ParameterCollection();
            AsciiResponse = new AsciiCommandResponse();
        }

        public string CommandName { get; private set; }

        public TimeSpan MaxSynchronousWait { get; set; }

        public ParameterCollection Parameters { get; private set; }

        public AsciiCommandResponse AsciiResponse { get; private set; }

        public AsciiCommandResponse Response
        {
            get { return AsciiResponse; }
        }

        public IAsciiCommandSynchronousResponder Responder
        {
            get { return AsciiResponse; }
        }

        /// <summary>The name followed by " -" key value for each parameter that has a value.</summary>
        public virtual string CommandLine()
        {
            var line = new StringBuilder(CommandName);
            foreach (var parameter in Parameters)
            {
                if (parameter.IsSpecified)
                {
                    line.Append(" -").Append(parameter.Key).Append(parameter.ValueText);
                }
            }

            return line.ToString();
        }

        public override string ToString()
        {
            return CommandLine();
        }
    }

    public abstract class AlertDateTimeCommandBase : AsciiCommandBase
    {
        protected AlertDateTimeCommandBase(string commandName)
            : base(commandName)
        {
        }
    }

    /// <summary>Its responder takes the barcode lines (BC:) the reader sends when a barcode is scanned.</summary>
    public class BarcodeCommand : AsciiCommandBase
    {
        public BarcodeCommand()
            : base(".bc")
        {
            AsciiResponse.AddHeaders("BC:");
            AsciiResponse.ReceivedLine += AsciiResponse_ReceivedLine;
        }

        public event EventHandler<BarcodeEventArgs> BarcodeReceived;

        private void AsciiResponse_ReceivedLine(object sender, AsciiLineEventArgs e)
        {
            var handler = BarcodeReceived;
            if (e.Line.Header == "BC" && handler != null)
            {
                handler(this, new BarcodeEventArgs(e.Line.Value));
            }
        }
    }

    /// <summary>Switches the reader's asynchronous switch reports on or off.</summary>
    public class SwitchActionCommand : AsciiCommandBase
    {
        public SwitchActionCommand()
            : base(".sa")
        {
            Parameters.Add(new ParameterEnum<TriState>("as"));
        }

        public TriState? AsynchronousReportingEnabled
        {
            get { return Parameters.Enum<TriState>("as").Value; }
            set { Parameters.Enum<TriState>("as").Value = value; }
        }
    }
}
