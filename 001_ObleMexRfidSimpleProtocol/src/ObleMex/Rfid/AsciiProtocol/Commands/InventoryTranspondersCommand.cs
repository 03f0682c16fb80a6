/*
 * Runs the .it inventory command and turns its response lines into a list of TransponderHfLf
 * entries. The constructor declares the pv, sm and tt parameters and subscribes to two response
 * events. CommandStarted resets the shared fields before any line is handled. ReceivedLine then
 * records the time, the type flag and the identifiers, and adds each identifier once the next ID,
 * ER or OK line arrives.
 */
using System;
using System.Collections.Generic;
using ObleMex.Rfid.AsciiProtocol;
using ObleMex.Rfid.AsciiProtocol.Parameters;
using ObleMex.Rfid.SimpleProtocol;

namespace ObleMex.Rfid.AsciiProtocol.Commands
{
    [AsciiCommand(".it")]
    public class InventoryTranspondersCommand : AlertDateTimeCommandBase
    {
        public InventoryTranspondersCommand()
            : base(".it")
        {
            Parameters.Add(new ParameterBool("pv"));
            Parameters.Add(new ParameterEnum<TriState>("sm"));
            Parameters.Add(new ParameterEnum<TriState>("tt"));

            Parameters.Reset();

            // Only lines with these headers are passed on, so a header handled in the switch must
            // also be listed here.
            AsciiResponse.AddHeaders("CS: DT: ER: HF: LF: ID: ME: OK: PR: TT:");
            AsciiResponse.CommandStarted += AsciiResponse_CommandStarted;
            AsciiResponse.ReceivedLine += AsciiResponse_ReceivedLine;
        }

        [AsciiParameter("tt")]
        public TriState? IncludeTagTypes
        {
            get { return Parameters.Enum<TriState>("tt").Value; }
            set { Parameters.Enum<TriState>("tt").Value = value; }
        }

        [AsciiParameter("pv")]
        public bool ReadParametersVerbose
        {
            get { return Parameters.Bool("pv").Value; }
            set { Parameters.Bool("pv").Value = value; }
        }

        [AsciiParameter("sm")]
        public TriState? SearchMultipleIso14443A
        {
            get { return Parameters.Enum<TriState>("sm").Value; }
            set { Parameters.Enum<TriState>("sm").Value = value; }
        }

        private DateTime inventoryTime;
        private string lastIdentifier;
        private bool includesTagType;
        private readonly List<TransponderHfLf> transponders = new List<TransponderHfLf>();

        public IEnumerable<TransponderHfLf> Transponders { get { return transponders; } }

        /// <summary>
        /// For the lines ID:A, ID:B, OK:, the first ID stores A, the second adds A and stores B,
        /// and OK adds B, giving two transponders.
        /// </summary>
        private void AsciiResponse_ReceivedLine(object sender, AsciiLineEventArgs e)
        {
            switch (e.Line.Header)
            {
                case "TT": // transponder type
                    // The flag is read when an identifier is added, not when it arrives, so it
                    // applies to any identifier still pending.
                    includesTagType = true;
                    break;

                case "DT": // date time
                    try
                    {
                        // A value that fails the sortable "s" pattern is ignored, so the time set
                        // at command start or by an earlier DT line is kept.
                        inventoryTime = DateTime.ParseExact(e.Line.Value, "s", Constants.CommandFormatProvider);
                    }
                    catch (FormatException)
                    { }
                    break;

                case "ID":
                    // Adds the pending identifier before storing this one, so no identifier is
                    // lost when several ID lines come in a row.
                    AddTransponder();
                    lastIdentifier = e.Line.Value;
                    break;

                case "ER": // error
                case "OK":
                    // The last ID line has no ID line after it, so ER or OK adds it.
                    AddTransponder();
                    break;
            }
        }

        private void AddTransponder()
        {
            // Clearing lastIdentifier after adding keeps a later ER or OK from adding the same
            // identifier twice.
            if (lastIdentifier != null)
            {
                transponders.Add(TransponderHfLf.FromIdentifier(lastIdentifier, includesTagType, inventoryTime));
                lastIdentifier = null;
            }
        }

        private void AsciiResponse_CommandStarted(object sender, EventArgs e)
        {
            // Gives each transponder a time even when no DT line arrives.
            inventoryTime = DateTime.Now;
            includesTagType = false;
            lastIdentifier = null;
            transponders.Clear();
        }
    }
}
