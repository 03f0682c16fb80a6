// Stand-in for the reader maker's ASCII protocol SDK: received lines and the reply of an ASCII
// command (CS: echo, value lines, then OK: or ER: code).
using System;
using System.Collections.Generic;
using System.Linq;

namespace ObleMex.Rfid.AsciiProtocol.Responses
{
    public class AsciiResponseLine : IAsciiResponseLine
    {
        public AsciiResponseLine(string fullLine)
        {
            FullLine = fullLine;
            var colon = fullLine.IndexOf(':');
            Header = colon < 0 ? string.Empty : fullLine.Substring(0, colon).Trim();
            Value = colon < 0 ? fullLine.Trim() : fullLine.Substring(colon + 1).Trim();
        }

        public string FullLine { get; private set; }

        public string Header { get; private set; }

        public string Value { get; private set; }

        public override string ToString()
        {
            return FullLine;
        }
    }

    /// <summary>
    /// The reply of an ASCII command. While its command is executed it collects the lines with its
    /// headers until OK: or ER:; offered lines at other times it passes to ReceivedLine and
    /// consumes those with its headers.
    /// </summary>
    public class AsciiCommandResponse : IAsciiCommandSynchronousResponder
    {
        private readonly HashSet<string> headers = new HashSet<string> { "CS", "OK", "ER", "ME" };
        private readonly List<IAsciiResponseLine> lines = new List<IAsciiResponseLine>();
        private bool executing;

        public event EventHandler<AsciiLineEventArgs> ReceivedLine;

        public event EventHandler CommandStarted;

        public event EventHandler CommandCompleted;

        public bool IsSuccessful { get; private set; }

        public string ErrorCode { get; private set; }

        public bool IsResponseFinished { get; private set; }

        public IList<IAsciiResponseLine> Lines
        {
            get { return lines; }
        }

        /// <summary>Adds the headers of the command's own lines, given as "CS: ID: OK:".</summary>
        public void AddHeaders(string headerList)
        {
            foreach (var header in headerList.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                headers.Add(header.TrimEnd(':'));
            }
        }

        public void ClearLastResponse()
        {
            lines.Clear();
            IsSuccessful = false;
            ErrorCode = null;
            IsResponseFinished = false;
            executing = true;
            var handler = CommandStarted;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        public bool ProcessReceivedLine(IAsciiResponseLine line, bool moreLinesAvailable)
        {
            var own = headers.Contains(line.Header);
            if (executing && own)
            {
                lines.Add(line);
            }

            OnReceivedLine(line);
            if (executing && own && (line.Header == "OK" || line.Header == "ER"))
            {
                IsSuccessful = line.Header == "OK";
                ErrorCode = line.Header == "ER" ? line.Value : null;
                executing = false;
                IsResponseFinished = true;
                var handler = CommandCompleted;
                if (handler != null)
                {
                    handler(this, EventArgs.Empty);
                }
            }

            return own;
        }

        public override string ToString()
        {
            return string.Join(Environment.NewLine, lines.Select(l => l.FullLine));
        }

        private void OnReceivedLine(IAsciiResponseLine line)
        {
            var handler = ReceivedLine;
            if (handler != null)
            {
                handler(this, new AsciiLineEventArgs(line));
            }
        }
    }
}
