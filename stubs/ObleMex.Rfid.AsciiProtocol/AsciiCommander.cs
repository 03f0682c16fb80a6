// Stand-in for the reader maker's ASCII protocol SDK: the commander that sends command lines and
// hands each received line to its responders in the order they were added.
using System;
using System.Collections.Generic;
using System.Threading;
using ObleMex.Rfid.AsciiProtocol.Responses;

namespace ObleMex.Rfid.AsciiProtocol
{
    public class AsciiCommander : IDisposable
    {
        // Stands in the responder chain for the responder of the command being executed.
        private static readonly IAsciiCommandResponder SynchronousSlot = new LoggerResponder();

        private readonly List<IAsciiCommandResponder> responders = new List<IAsciiCommandResponder>();
        private readonly object executeLock = new object();
        private readonly ManualResetEvent abortEvent = new ManualResetEvent(false);
        private volatile IAsciiCommandSynchronousResponder synchronousResponder;
        private IAsciiSerialTransport transport;

        public IAsciiSerialTransport Transport
        {
            get { return transport; }
            set { transport = value; }
        }

        public void AddResponder(IAsciiCommandResponder responder)
        {
            lock (responders)
            {
                responders.Add(responder);
            }
        }

        public void AddSynchronousResponder()
        {
            AddResponder(SynchronousSlot);
        }

        public bool Connect(IAsciiSerialTransport serialTransport)
        {
            transport = serialTransport;
            if (serialTransport == null || !serialTransport.IsConnected)
            {
                return false;
            }

            var receiver = new Thread(() => Receive(serialTransport)) { IsBackground = true, Name = "AsciiCommander receive" };
            receiver.Start();
            return true;
        }

        /// <summary>Closes the transport, so the port can be opened again.</summary>
        public void Disconnect()
        {
            var current = transport;
            if (current != null)
            {
                current.Dispose();
            }
        }

        /// <summary>
        /// Sends the command's line and, with a responder, waits until the reply is finished, the
        /// command's wait time is over or the wait is aborted.
        /// </summary>
        public void ExecuteCommand(IAsciiCommand command, IAsciiCommandSynchronousResponder responder)
        {
            var current = transport;
            if (current == null || !current.IsConnected)
            {
                throw new InvalidOperationException("The commander has no connected transport");
            }

            if (responder == null)
            {
                current.WriteLine(command.CommandLine());
                return;
            }

            lock (executeLock)
            {
                using (var completed = new ManualResetEvent(false))
                {
                    EventHandler onCompleted = (sender, e) => completed.Set();
                    responder.ClearLastResponse();
                    var line = command.CommandLine();
                    responder.CommandCompleted += onCompleted;
                    abortEvent.Reset();
                    synchronousResponder = responder;
                    try
                    {
                        current.WriteLine(line);
                        if (!responder.IsResponseFinished)
                        {
                            WaitHandle.WaitAny(new WaitHandle[] { completed, abortEvent }, command.MaxSynchronousWait);
                        }
                    }
                    finally
                    {
                        synchronousResponder = null;
                        responder.CommandCompleted -= onCompleted;
                    }
                }
            }
        }

        /// <summary>Ends the wait of a command being executed; does nothing when none is.</summary>
        public void AbortSynchronousCommand()
        {
            if (synchronousResponder != null)
            {
                abortEvent.Set();
            }
        }

        public void Dispose()
        {
            Disconnect();
        }

        private void Receive(IAsciiSerialTransport source)
        {
            while (true)
            {
                string text;
                try
                {
                    text = source.ReadLine();
                }
                catch (Exception)
                {
                    return;
                }

                if (text == null)
                {
                    return;
                }

                if (text.Length > 0)
                {
                    Offer(new AsciiResponseLine(text));
                }
            }
        }

        private void Offer(IAsciiResponseLine line)
        {
            IAsciiCommandResponder[] chain;
            lock (responders)
            {
                chain = responders.ToArray();
            }

            foreach (var responder in chain)
            {
                var target = responder == SynchronousSlot ? synchronousResponder : responder;
                if (target == null)
                {
                    continue;
                }

                try
                {
                    if (target.ProcessReceivedLine(line, false))
                    {
                        return;
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine("Responder failed on '{0}': {1}", line.FullLine, ex.Message);
                }
            }
        }
    }
}
