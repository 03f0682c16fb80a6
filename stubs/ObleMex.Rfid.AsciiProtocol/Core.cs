// Stand-in for the reader maker's ASCII protocol SDK (ObleMex.Rfid.AsciiProtocol), which can't be
// had. Only the members that 001 and 002 call are here, written from those callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace ObleMex.Rfid.AsciiProtocol
{
    /// <summary>A command that can be sent as one line.</summary>
    public interface IAsciiCommand
    {
        string CommandName { get; }

        TimeSpan MaxSynchronousWait { get; set; }

        string CommandLine();
    }

    /// <summary>One line received from the reader, split at its first colon.</summary>
    public interface IAsciiResponseLine
    {
        string FullLine { get; }

        string Header { get; }

        string Value { get; }
    }

    /// <summary>Takes received lines; returns true when the line is consumed.</summary>
    public interface IAsciiCommandResponder
    {
        bool ProcessReceivedLine(IAsciiResponseLine line, bool moreLinesAvailable);
    }

    /// <summary>The responder of a command that is executed and waited for.</summary>
    public interface IAsciiCommandSynchronousResponder : IAsciiCommandResponder
    {
        bool IsResponseFinished { get; }

        event EventHandler CommandCompleted;

        void ClearLastResponse();
    }

    /// <summary>A connected line-based link to a reader.</summary>
    public interface IAsciiSerialTransport : IDisposable
    {
        bool IsConnected { get; }

        void WriteLine(string line);

        /// <summary>Blocks until a line arrives; null when the link is closed.</summary>
        string ReadLine();
    }

    public enum TriState
    {
        NotSpecified,
        Yes,
        No
    }

    /// <summary>Codes the reader sends on an ER: line.</summary>
    public enum ErrorCode
    {
        None = 0,
        UnknownCommand = 1,
        NoTransponderFound = 5
    }

    public static class Constants
    {
        public static IFormatProvider CommandFormatProvider
        {
            get { return CultureInfo.InvariantCulture; }
        }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AsciiCommandAttribute : Attribute
    {
        public AsciiCommandAttribute(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public sealed class AsciiParameterAttribute : Attribute
    {
        public AsciiParameterAttribute(string key)
        {
            Key = key;
        }

        public string Key { get; private set; }
    }

    public class AsciiLineEventArgs : EventArgs
    {
        public AsciiLineEventArgs(IAsciiResponseLine line)
        {
            Line = line;
        }

        public IAsciiResponseLine Line { get; private set; }
    }

    public class BarcodeEventArgs : EventArgs
    {
        public BarcodeEventArgs(string barcode)
        {
            Barcode = barcode;
        }

        public string Barcode { get; private set; }

        public override string ToString()
        {
            return Barcode;
        }
    }

    /// <summary>Bytes with their upper-case hexadecimal text.</summary>
    public class DataBlock
    {
        private readonly byte[] data;

        public DataBlock(byte[] data)
        {
            this.data = (byte[])(data ?? new byte[0]).Clone();
        }

        public DataBlock(string base16)
            : this(Base16Encoding.Parse(base16))
        {
        }

        public string Base16
        {
            get { return Base16Encoding.ToString(data); }
        }

        public int LengthBytes
        {
            get { return data.Length; }
        }

        /// <summary>The length in 16-bit words, a last odd byte counting as a word.</summary>
        public int LengthWords
        {
            get { return (data.Length + 1) / 2; }
        }

        public override string ToString()
        {
            return Base16;
        }

        public static class Base16Encoding
        {
            public static byte[] Parse(string hex)
            {
                hex = hex ?? string.Empty;
                if (hex.Length % 2 != 0)
                {
                    throw new FormatException("Hexadecimal text needs an even number of digits: " + hex);
                }

                var bytes = new byte[hex.Length / 2];
                for (int i = 0; i < bytes.Length; i++)
                {
                    bytes[i] = byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                }

                return bytes;
            }

            public static string ToString(byte[] data)
            {
                var text = new StringBuilder(data.Length * 2);
                foreach (var b in data)
                {
                    text.Append(b.ToString("X2", CultureInfo.InvariantCulture));
                }

                return text.ToString();
            }
        }
    }

    /// <summary>Writes every line it is offered to the console and consumes none.</summary>
    public class LoggerResponder : IAsciiCommandResponder
    {
        public bool ProcessReceivedLine(IAsciiResponseLine line, bool moreLinesAvailable)
        {
            Console.WriteLine("< " + line.FullLine);
            return false;
        }
    }

    /// <summary>Consumes the switch reports (SW: lines) the reader sends while reporting is on.</summary>
    public class SwitchAsynchronousResponder : IAsciiCommandResponder
    {
        public bool ProcessReceivedLine(IAsciiResponseLine line, bool moreLinesAvailable)
        {
            return line.Header == "SW";
        }
    }
}
