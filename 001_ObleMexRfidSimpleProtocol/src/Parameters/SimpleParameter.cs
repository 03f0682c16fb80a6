using System;
using System.Globalization;
using System.Text;
using ObleMex.Rfid.AsciiProtocol;

namespace ObleMex.Rfid.SimpleProtocol.Parameters
{
    /// <summary>
    /// Base implementation for simple parameter
    /// </summary>
    public abstract class SimpleParameter : ISimpleParameter
    {
        /// <summary>
        /// Construct base with <see cref="SimpleDataType"/> and name
        /// </summary>
        /// <param name="dataType"></param>
        /// <param name="name"></param>
        protected SimpleParameter(SimpleDataType dataType, string name)
        {
            // Names are needed because parameters are looked up by name.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }
            DataType = dataType;
            Name = name;
        }

        /// <summary>
        /// Gets the name of the simple parameter
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the SimpleDataType of the simple parameter
        /// </summary>
        /// <remarks>The simple parameter may or may not have a value.</remarks>
        public SimpleDataType DataType { get; private set; }

        /// <summary>
        /// Append the hexadecimal formatted parameter to the existing command string
        /// </summary>
        /// <param name="commandLine">the command line string being constructed</param>
        public abstract void AppendHexTo(StringBuilder commandLine);

        /// <summary>
        /// Try to parse the hexadecimal command string, returned from the reader, to create the simple parameter
        /// </summary>
        /// <param name="line">the command line string being parsed</param>
        /// <param name="index">starting index of the parameter on entry, and the index after the parameter on return</param>
        /// <returns>true if successfully parsed, false if insufficient data in line</returns>
        public abstract bool TryParseHexFrom(string line, ref int index);

        public override string ToString()
        {
            return string.Format("{0}[{1}]", Name, DataType);
        }
    }

    /// <summary>
    /// Simple ASCII string that is prefixed by a length byte in hex ASCII and is maximum 255 bytes
    /// </summary>
    public class SimpleParameterAscii : SimpleParameter
    {
        /// <summary>
        /// Construct <see cref="SimpleParameterAscii"/> with name
        /// </summary>
        /// <param name="name"></param>
        /// <remarks>Parameter value is assigned with the Value property</remarks>
        public SimpleParameterAscii(string name)
            : base(SimpleDataType.Bool, name)
        { }

        private string value;
        /// <summary>
        /// Gets or sets the parameter value
        /// </summary>
        public string Value
        {
            get { return value; }
            set
            {
                // The limit is on characters, while the length byte counts UTF-8 bytes.
                if (value != null && value.Length > 255) { throw new ArgumentOutOfRangeException("maximum string length is 255"); }
                this.value = value;
            }
        }

        public override void AppendHexTo(StringBuilder commandLine)
        {
            // Writes the length as two hex digits, so "AB" gives "024142" and null or empty gives
            // "00".
            commandLine.AppendFormat("{0:X2}", Encoding.UTF8.GetByteCount(Value ?? string.Empty));
            if (!string.IsNullOrEmpty(value))
            {
                var bytes = Encoding.UTF8.GetBytes(Value);
                for (int i = 0; i < bytes.Length; i++)
                {
                    commandLine.AppendFormat("{0:X2}", bytes[i]);
                }
            }
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            // Needs the two length digits before the length can be read.
            if (index + 2 > (line?.Length ?? 0)) { return false; }
            var length = byte.Parse(line.Substring(index, 2), NumberStyles.HexNumber);
            // Checks the whole string is there: length 3 at index 0 needs 8 characters.
            if (length * 2 + 2 + index > line.Length) { return false; }

            if (length > 0)
            {
                var bytes = new byte[length];
                for (int i = 0; i < bytes.Length; i++)
                {
                    // Byte i follows the two length digits; index stays at the start of the field
                    // until the step after the loop.
                    bytes[i] = byte.Parse(line.Substring(index + 2 + i * 2, 2), NumberStyles.HexNumber);
                }
                Value = Encoding.UTF8.GetString(bytes);
            }
            else
            {
                Value = string.Empty;
            }
            // Moves index past the length digits and the string.
            index += (2 + length * 2);

            return true;
        }

        public override string ToString()
        {
            return "[ASCII string: " + Name + "] " + Value;
        }
    }

    public class SimpleParameterBool : SimpleParameter
    {
        public SimpleParameterBool(string name)
            : base(SimpleDataType.Bool, name)
        { }

        public bool Value { get; set; }

        public override void AppendHexTo(StringBuilder commandLine)
        {
            // Sent as "01" or "00"; when parsed, any nonzero byte is taken as true.
            commandLine.AppendFormat("{0:X2}", Value ? 1 : 0);
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            if (index + 2 <= (line?.Length ?? 0))
            {
                Value = byte.Parse(line.Substring(index, 2), NumberStyles.HexNumber) > 0;
                index += 2;
                return true;
            }
            return false;
        }

        public override string ToString()
        {
            return string.Format("[Bool: {0}] {1}", Name, Value);
        }
    }

    public class SimpleParameterByte : SimpleParameter
    {
        public SimpleParameterByte(string name)
            : base(SimpleDataType.Byte, name)
        { }

        public byte Value { get; set; }

        public override void AppendHexTo(StringBuilder commandLine)
        {
            commandLine.AppendFormat("{0:X2}", Value);
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            if (index + 2 <= (line?.Length ?? 0))
            {
                Value = byte.Parse(line.Substring(index, 2), NumberStyles.HexNumber);
                index += 2;
                return true;
            }
            return false;
        }

        public override string ToString()
        {
            return string.Format("[Byte: {0}] {1:X2}", Name, Value);
        }
    }

    /// <summary>
    /// Implementation of general fixed size string
    /// </summary>
    public class SimpleParameterByteArray : SimpleParameter
    {
        /// <summary>
        /// Creates a new instance of <see cref="SimpleParameterByteArray"/>
        /// </summary>
        /// <param name="size">Size of the Byte Array</param>
        public SimpleParameterByteArray(string name, int size)
            : base(ToDataType(size), name)
        {
            if (size == 0) { throw new ArgumentException("Byte Array fixed must be one or more bytes", "size"); }
            if (size > 255) { throw new ArgumentException("Byte Array fixed has a maximum of 255 bytes", "size"); }
            if (size < -2) { throw new ArgumentException("Byte Array (VAR) only supports length bytes of one or two bytes", "size"); }

            Size = size;
        }

        /// <summary>
        /// Gets the size of the byte array
        /// </summary>
        public int Size { get; private set; }

        /// <summary>
        /// The string value, represented as a <see cref="DataBlock"/>
        /// </summary>
        /// <remarks>A data block represents a byte array as base 16 (ASCII hex) or base 64 formatted strings </remarks>
        public DataBlock Value { get; set; }

        public override void AppendHexTo(StringBuilder commandLine)
        {
            // A null value writes nothing, not even a length, so later fields move left.
            if (Value == null) { return; }
            // the hex string could contain a length byte(s) dependent on the variable length type
            int totalLength = Value?.LengthBytes ?? 0;
            // Runs -Size times and writes the length least significant byte first: 300 bytes with
            // Size -2 gives "2C01".
            for (int i = Size; i < 0; i++)
            {
                commandLine.Append(string.Format("{0:X2}", totalLength & 255));
                totalLength /= 256;
            }

            commandLine.Append(Value?.Base16);
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            // Number of hex digits in the length prefix: 2 for Size -1, 4 for Size -2, none for
            // fixed sizes.
            int lengthLength = Size < 0 ? -Size * 2 : 0;
            if (index + lengthLength > (line?.Length ?? 0)) { return false; }

            int length = 0;
            // Reads the length bytes from last to first so LSB-first "2C01" gives 0x012C = 300.
            for (int i = lengthLength - 2; i >= 0; i -= 2)
            {
                length <<= 8;
                length += byte.Parse(line.Substring(index + i, 2), NumberStyles.HexNumber);
            }

            // fixed length arrays do not have a length field, size is always available
            if (lengthLength == 0) { length = Size; }
            // Fails without moving index when the data is shorter than the stated length.
            if (index + lengthLength + length * 2 > line.Length) { return false; }
            Value = new DataBlock(line.Substring(index + lengthLength, length * 2));
            index += (lengthLength + length * 2);

            return true;
        }

        /// <summary>
        /// Any negative size other than -1 maps to the large variable type.
        /// </summary>
        private static SimpleDataType ToDataType(int size)
        {
            return size > 0 ? SimpleDataType.ByteArrayFixed :
                size == -1 ? SimpleDataType.ByteArrayVariable :
                SimpleDataType.ByteArrayLargeVariable;
        }

        public override string ToString()
        {
            string typeText;
            if (Size > 0)
            {
                typeText = string.Format("[Byte Array({0}): {1}] {2}", Size, Name, Value);
            }
            else if (Size == -1)
            {
                typeText = string.Format("[Byte Array(Var): {0}] {1}", Name, Value);
            }
            else
            {
                typeText = string.Format("[Byte Array(Var) {0} LB: {1}] {2}", -Size, Name, Value);
            }

            return typeText;
        }
    }
}
