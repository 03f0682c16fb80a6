/*
 * Encodes and decodes a 32-bit parameter as eight hex characters in little-endian byte order,
 * whatever the machine's endianness.
 */
namespace ObleMex.Rfid.SimpleProtocol.Parameters
{
    using System;
    using System.Text;

    public class SimpleParameterUInt32 : SimpleParameter
    {
        public SimpleParameterUInt32(string name)
            : base(SimpleDataType.UInt32, name)
        {
        }

        public UInt32 Value { get; set; }

        public override void AppendHexTo(StringBuilder commandLine)
        {
            // GetBytes follows the host's byte order, so big-endian hosts reverse the array to
            // keep the low byte first; 0x12345678 becomes 78563412.
            byte[] valueData = BitConverter.GetBytes(Value);
            if (!BitConverter.IsLittleEndian)
            {
                Array.Reverse(valueData);
            }

            for (int i = 0; i < valueData.Length; i++)
            {
                commandLine.AppendFormat("{0:X2}", valueData[i]);
            }
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            // A null or too-short line returns false and leaves index unchanged; invalid hex makes
            // byte.Parse throw.
            if (index + 8 <= line?.Length)
            {
                byte[] valueData = new byte[4];
                for (int i = 0; i < valueData.Length; i++)
                {
                    valueData[i] = byte.Parse(line.Substring(index + (i * 2), 2), System.Globalization.NumberStyles.HexNumber);
                }

                // Reversing restores host order before ToUInt32, undoing the little-endian wire
                // layout on big-endian machines.
                if (!BitConverter.IsLittleEndian)
                {
                    Array.Reverse(valueData);
                }

                Value = BitConverter.ToUInt32(valueData, 0);

                index += 8;
                return true;
            }

            return false;
        }

        public override string ToString() => string.Format("[{1}: {0}] {2}", Name, DataType, Value);
    }
}
