/*
 * Completes a simple-protocol command on the first received line that starts with "<". It hands
 * that line to the SimpleResponse, whose FullResponse setter parses it, and then raises
 * CommandCompleted.
 */
using System;
using ObleMex.Rfid.AsciiProtocol;

namespace ObleMex.Rfid.SimpleProtocol
{
    public class SimpleResponder : IAsciiCommandSynchronousResponder
    {
        public SimpleResponder(SimpleResponse response)
        {
            if (response == null)
            {
                throw new ArgumentNullException("response");
            }

            Response = response;
        }

        public bool IsResponseFinished { get; private set; }

        public SimpleResponse Response { get; private set; }

        public event EventHandler CommandCompleted;

        public void ClearLastResponse()
        {
            // Setting FullResponse to null makes the response parse null, which sets its ErrorCode
            // to NotReceived until a reply arrives.
            Response.FullResponse = null;
            IsResponseFinished = false;
        }

        public bool ProcessReceivedLine(IAsciiResponseLine line, bool moreLinesAvailable)
        {
            // Returns true only for the reply line. Any other line returns false and leaves
            // IsResponseFinished unchanged.
            if (line.FullLine.StartsWith("<"))
            {
                Response.FullResponse = line.FullLine;
                IsResponseFinished = true;
                OnCommandCompleted();
                return true;
            }

            return false;
        }

        public override string ToString()
        {
            return string.Format("SimpleResponder for {0}", Response);
        }

        protected virtual void OnCommandCompleted()
        {
            // Copying the handler to a local means an unsubscribe between the check and the call
            // cannot leave it null.
            var handler = CommandCompleted;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
