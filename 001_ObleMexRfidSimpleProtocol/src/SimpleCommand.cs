using System;
using System.Collections.Generic;
using System.Text;
using ObleMex.Rfid.AsciiProtocol;
using ObleMex.Rfid.SimpleProtocol.Builders;
using ObleMex.Rfid.SimpleProtocol.Parameters;

namespace ObleMex.Rfid.SimpleProtocol
{
    /// <summary>
    /// Generic Simple Command class with typed response of a <see cref="SimpleResponse"/>
    /// </summary>
    /// <typeparam name="TSimpleResponse">Simple Response type based on <see cref="SimpleResponse"/></typeparam> 
    public class SimpleCommand<TSimpleResponse> : IAsciiCommand, ISimpleParameters
        where TSimpleResponse : SimpleResponse, new()
    {
        /// <summary>
        /// The command code is always the first parameter, sent MSB first, so every command line
        /// begins with "&gt;" and four hex digits.
        /// </summary>
        public SimpleCommand(UInt16 command)
        {
            Parameters = new List<ISimpleParameter>();
            MaxSynchronousWait = TimeSpan.FromSeconds(3);
            Parameters.UInt16("SimpleCommand", command, true);

            Response = new TSimpleResponse();
            // The responder and the command share one Response instance, so replies parsed by the
            // responder are read through Response.
            Responder = new SimpleResponder(Response);
        }

        public string CommandName
        {
            get { return GetType().Name; }
        }

        /// <summary>
        /// List of parameters provided during the construction of the command. This provides access to the actual
        /// parameters used for command construction and response parsing based on the relevant Simple Command Specification
        /// </summary>
        public IList<ISimpleParameter> Parameters { get; private set; }

        /// <summary>
        /// Last command line send to the reader
        /// </summary>
        /// <remarks>The last command line send to the reader, or null if this command has not been sent</remarks>
        public string LastCommandLine { get; private set; }

        public IAsciiCommandSynchronousResponder Responder { get; private set; }

        public TSimpleResponse Response { get; private set; }

        /// <summary>
        /// Gets or sets the maximum time to wait for the result of a synchronous command operation
        /// </summary>
        public TimeSpan MaxSynchronousWait { get; set; }

        /// <summary>
        /// Returns the hexadecimal command line for the command, based on the parameters
        /// </summary>
        /// <remarks>
        /// Simple parameters provide the formatted hexadecimal asci values that comprise the command line
        /// </remarks>
        /// <returns>Command line for command</returns>
        public string CommandLine()
        {
            var line = new StringBuilder();
            line.Append(">");
            foreach (var parameter in Parameters)
            {
                parameter.AppendHexTo(line);
            }

            // Building the line clears the previous reply, so a reply is only matched to the line
            // that was built last.
            Responder.ClearLastResponse();
            return LastCommandLine = line.ToString();
        }

        public override string ToString()
        {
            return new StringBuilder().Append(GetType().Name).Append(" ").Describe(Parameters).ToString();
        }
    }
}
