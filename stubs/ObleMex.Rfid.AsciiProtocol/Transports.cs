// Stand-in for the reader maker's ASCII protocol SDK: how readers are found and connected.
// Instead of serial ports, each logical port name the program uses (COM6, ...) is mapped to a TCP
// endpoint where a reader (here the simulated reader in stubs/) listens. The mapping is the
// environment variable OBLEMEX_READER_PORTS, for example "COM6=127.0.0.1:47006;COM7=127.0.0.1:47007".
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using ObleMex.Rfid.AsciiProtocol.Extensions;
using ObleMex.Rfid.AsciiProtocol.Transports;

namespace ObleMex.Rfid.AsciiProtocol
{
    public class AsciiTransportsManager
    {
        public IEnumerable<IAsciiTransportEnumerator> Enumerators
        {
            get { return new IAsciiTransportEnumerator[] { new TcpTransportEnumerator() }; }
        }
    }
}

namespace ObleMex.Rfid.AsciiProtocol.Transports
{
    public enum ConnectionState
    {
        Disconnected,
        Connecting,
        Connected,
        Failed
    }

    public interface IAsciiTransport
    {
        string DisplayName { get; }

        ConnectionState State { get; }

        IAsciiSerialTransport Connection { get; }

        Task ConnectAsync();
    }

    public interface IAsciiTransportEnumerator
    {
        void Start();

        Task<IEnumerable<IAsciiTransport>> ListAsciiTransportsAsync();
    }

    /// <summary>Lists one transport for each logical port in OBLEMEX_READER_PORTS.</summary>
    public class TcpTransportEnumerator : IAsciiTransportEnumerator
    {
        public const string PortsVariable = "OBLEMEX_READER_PORTS";

        public void Start()
        {
        }

        public Task<IEnumerable<IAsciiTransport>> ListAsciiTransportsAsync()
        {
            var setting = Environment.GetEnvironmentVariable(PortsVariable) ?? string.Empty;
            var transports = new List<IAsciiTransport>();
            foreach (var entry in setting.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var parts = entry.Split('=');
                var endpoint = parts.Length == 2 ? parts[1].Split(':') : new string[0];
                int port;
                if (endpoint.Length == 2 && int.TryParse(endpoint[1], out port))
                {
                    transports.Add(new TcpAsciiTransport(parts[0].Trim(), endpoint[0].Trim(), port));
                }
            }

            return Task.FromResult<IEnumerable<IAsciiTransport>>(transports);
        }
    }

    public class TcpAsciiTransport : IAsciiTransport, INamedReader
    {
        private readonly string host;
        private readonly int port;

        public TcpAsciiTransport(string portName, string host, int port)
        {
            this.host = host;
            this.port = port;
            DisplayName = "Simulated reader " + portName;
        }

        public string DisplayName { get; private set; }

        public string DisplayInfoLine
        {
            get { return string.Format("{0} at {1}:{2}", DisplayName, host, port); }
        }

        public ConnectionState State { get; private set; }

        public IAsciiSerialTransport Connection { get; private set; }

        public async Task ConnectAsync()
        {
            State = ConnectionState.Connecting;
            var client = new TcpClient();
            try
            {
                await client.ConnectAsync(host, port).ConfigureAwait(false);
                Connection = new TcpSerialTransport(client);
                State = ConnectionState.Connected;
            }
            catch (SocketException)
            {
                client.Close();
                State = ConnectionState.Failed;
            }
        }
    }

    /// <summary>Lines over a TCP connection, each ended by CR LF.</summary>
    public class TcpSerialTransport : IAsciiSerialTransport
    {
        private readonly TcpClient client;
        private readonly StreamReader reader;
        private readonly Stream stream;
        private readonly object writeLock = new object();
        private volatile bool closed;

        public TcpSerialTransport(TcpClient client)
        {
            this.client = client;
            stream = client.GetStream();
            reader = new StreamReader(stream, Encoding.ASCII);
        }

        public bool IsConnected
        {
            get { return !closed && client.Connected; }
        }

        public void WriteLine(string line)
        {
            var bytes = Encoding.ASCII.GetBytes(line + "\r\n");
            lock (writeLock)
            {
                stream.Write(bytes, 0, bytes.Length);
            }
        }

        public string ReadLine()
        {
            return reader.ReadLine();
        }

        public void Dispose()
        {
            closed = true;
            client.Close();
        }
    }
}

namespace ObleMex.Rfid.AsciiProtocol.Extensions
{
    public interface INamedReader
    {
        string DisplayName { get; }

        string DisplayInfoLine { get; }
    }

    /// <summary>Lists the readers and connects one of them.</summary>
    public class ReaderConnectionManager : IDisposable
    {
        private IAsciiTransport connected;

        public IAsciiSerialTransport ConnectionTransport
        {
            get { return connected == null ? null : connected.Connection; }
        }

        public async Task<IEnumerable<INamedReader>> ListAvailableReadersAsync()
        {
            var transports = await new TcpTransportEnumerator().ListAsciiTransportsAsync().ConfigureAwait(false);
            return transports.OfType<INamedReader>().ToList();
        }

        public async Task ConnectAsync(INamedReader reader)
        {
            var transport = (IAsciiTransport)reader;
            await transport.ConnectAsync().ConfigureAwait(false);
            if (transport.State != ConnectionState.Connected)
            {
                throw new IOException("Can't connect to " + reader.DisplayName);
            }

            connected = transport;
        }

        public void Disconnect()
        {
            if (ConnectionTransport != null)
            {
                ConnectionTransport.Dispose();
            }

            connected = null;
        }

        public void Dispose()
        {
            Disconnect();
        }
    }

    public static class StringExtensions
    {
        /// <summary>Reads a parameter value as an enum member, by number or by name; default when neither fits.</summary>
        public static T ParseParameterAs<T>(this string value)
            where T : struct
        {
            int number;
            if (int.TryParse(value, out number))
            {
                return (T)Enum.ToObject(typeof(T), number);
            }

            T named;
            return Enum.TryParse(value, true, out named) ? named : default(T);
        }
    }
}
