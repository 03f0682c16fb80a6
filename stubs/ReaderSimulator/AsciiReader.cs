// Stand-in for the handheld RFID reader: answers the ASCII protocol over TCP (one client at a
// time): ".it" inventories, the switch command, and ">0D00" simple commands carrying ISO 15693
// Read Single Block and Write Single Block; pushes barcode and trigger lines when told to.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ReaderSimulator
{
    public class AsciiReader : IDisposable
    {
        private readonly TagField field;
        private readonly TcpListener listener;
        private readonly object clientLock = new object();
        private TcpClient client;
        private volatile bool stopped;

        public AsciiReader(TagField field, int port)
        {
            this.field = field;
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            new Thread(AcceptLoop) { IsBackground = true, Name = "AsciiReader accept" }.Start();
        }

        public int Port { get; private set; }

        /// <summary>Delay before an inventory reply, so a host that repeats ".it" does not spin.</summary>
        public int InventoryDelayMs { get; set; } = 50;

        public bool SwitchReporting { get; private set; }

        public void ScanBarcode(string barcode)
        {
            Push("BC: " + barcode);
        }

        /// <summary>The trigger: reports the first tag on the reader, as a scan would.</summary>
        public void PullTrigger()
        {
            if (SwitchReporting)
            {
                Push("SW: single");
            }

            var tag = field.First;
            if (tag != null)
            {
                Push("RFID-SCAN: " + tag.Uid);
            }
        }

        /// <summary>The reply lines to one line from the host.</summary>
        public string[] Answer(string line)
        {
            if (line.StartsWith(".it", StringComparison.Ordinal))
            {
                Thread.Sleep(InventoryDelayMs);
                var tags = field.InField;
                if (tags.Count == 0)
                {
                    return new[] { "CS: " + line, "ER: 005" };
                }

                return new[] { "CS: " + line }.Concat(tags.Select(t => "ID: " + t.Uid)).Concat(new[] { "OK:" }).ToArray();
            }

            if (line.StartsWith(".sa", StringComparison.Ordinal))
            {
                if (line.Contains("-ason")) { SwitchReporting = true; }
                if (line.Contains("-asoff")) { SwitchReporting = false; }
                return new[] { "CS: " + line, "OK:" };
            }

            if (line.StartsWith(">", StringComparison.Ordinal))
            {
                return new[] { "<" + AnswerSimple(line.Substring(1)) };
            }

            return new[] { "CS: " + line, "ER: 001" };
        }

        public void Dispose()
        {
            stopped = true;
            listener.Stop();
            lock (clientLock)
            {
                if (client != null)
                {
                    client.Close();
                }
            }
        }

        /// <summary>
        /// Simple function 0D00 passes an ISO 15693 request to the tag: flags, command, data length,
        /// data, reply buffer size. The reply is error code, result, then the tag's reply with its
        /// length; a failure is result 00.
        /// </summary>
        private string AnswerSimple(string hex)
        {
            byte[] bytes;
            try
            {
                bytes = SimulatedTag.ParseHex(hex);
            }
            catch (FormatException)
            {
                return "05";
            }

            if (bytes.Length < 2 || bytes[0] != 0x0D || bytes[1] != 0x00)
            {
                return "01";
            }

            if (bytes.Length < 5 || bytes.Length < 5 + bytes[4])
            {
                return "02";
            }

            // The block number is always taken from the first data byte, and of the ISO 15693
            // request flags only the option flag (0x40) is looked at. Under ISO 15693, an
            // addressed request (flag 0x20) carries the tag's 8-byte UID before the block number,
            // so this simulator would read such a request as naming the block given by the UID's
            // first byte.
            var flags = bytes[2];
            var command = bytes[3];
            var data = bytes.Skip(5).Take(bytes[4]).ToArray();
            var tag = field.First;
            if (tag == null || data.Length < 1 || data[0] >= tag.Blocks)
            {
                return "0000";
            }

            if (command == 0x20)
            {
                // Under ISO 15693, the option flag adds a block security status byte ahead of the
                // block data, and a real tag reports that block's lock state in it. This simulator
                // always sends 00, which reads as not locked.
                var security = (flags & 0x40) != 0 ? "00" : string.Empty;
                var reply = "00" + security + SimulatedTag.Hex(tag.ReadBlock(data[0]));
                return "0001" + (reply.Length / 2).ToString("X2", CultureInfo.InvariantCulture) + reply;
            }

            if (command == 0x21 && data.Length >= 1 + SimulatedTag.BlockSize)
            {
                tag.WriteBlock(data[0], data.Skip(1).Take(SimulatedTag.BlockSize).ToArray());
                return "00010100";
            }

            return "0000";
        }

        private void AcceptLoop()
        {
            while (!stopped)
            {
                TcpClient accepted;
                try
                {
                    accepted = listener.AcceptTcpClient();
                }
                catch (Exception)
                {
                    return;
                }

                lock (clientLock)
                {
                    if (client != null)
                    {
                        client.Close();
                    }

                    client = accepted;
                }

                Log("host connected");
                new Thread(() => Serve(accepted)) { IsBackground = true, Name = "AsciiReader client" }.Start();
            }
        }

        private void Serve(TcpClient connection)
        {
            try
            {
                var reader = new StreamReader(connection.GetStream(), Encoding.ASCII);
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    line = line.Trim();
                    if (line.Length == 0)
                    {
                        continue;
                    }

                    Log("> " + line);
                    foreach (var reply in Answer(line))
                    {
                        Send(connection, reply);
                    }
                }
            }
            catch (Exception)
            {
            }

            Log("host disconnected");
        }

        private void Push(string line)
        {
            TcpClient current;
            lock (clientLock)
            {
                current = client;
            }

            if (current != null)
            {
                Send(current, line);
            }
        }

        private void Send(TcpClient connection, string line)
        {
            Log("< " + line);
            var bytes = Encoding.ASCII.GetBytes(line + "\r\n");
            try
            {
                lock (clientLock)
                {
                    connection.GetStream().Write(bytes, 0, bytes.Length);
                }
            }
            catch (Exception)
            {
            }
        }

        private static void Log(string text)
        {
            Console.WriteLine("[handheld reader] " + text);
        }
    }
}
