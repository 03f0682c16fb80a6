/*
 * Encodes and decodes a 16-bit parameter as four hex characters, with the byte order chosen once
 * at construction through IsMsbFirst.
 */
namespace ObleMex.Rfid.SimpleProtocol.Parameters
{
    using System;
    using System.Text;

    public class SimpleParameterUInt16 : SimpleParameter
    {
        public SimpleParameterUInt16(string name, bool msbFirst = false)
            : base(SimpleDataType.UInt16, name)
        {
            IsMsbFirst = msbFirst;
        }

        public UInt16 Value { get; set; }

        public bool IsMsbFirst { get; private set; }

        /// <summary>
        /// For Value 0x1234 this appends 1234 when IsMsbFirst is set and 3412 otherwise; X2 pads
        /// each byte to two digits.
        /// </summary>
        public override void AppendHexTo(StringBuilder commandLine)
        {
            if (IsMsbFirst)
            {
                commandLine.AppendFormat("{0:X2}", Value >> 8);
                commandLine.AppendFormat("{0:X2}", Value & 0xFF);
            }
            else
            {
                commandLine.AppendFormat("{0:X2}", Value & 0xFF);
                commandLine.AppendFormat("{0:X2}", Value >> 8);
            }
        }

        public override bool TryParseHexFrom(string line, ref int index)
        {
            // A null line makes the lifted comparison false and too few characters fail it too, so
            // false is returned and index is left alone; non-hex text makes byte.Parse throw
            // instead.
            if (index + 4 <= line?.Length)
            {
                // Which of the two bytes is the high byte depends on IsMsbFirst below.
                byte firstByte = byte.Parse(line.Substring(index, 2), System.Globalization.NumberStyles.HexNumber);
                byte secondByte = byte.Parse(line.Substring(index + 2, 2), System.Globalization.NumberStyles.HexNumber);
                if (IsMsbFirst)
                {
                    Value = (ushort)((firstByte << 8) + secondByte);
                }
                else
                {
                    // For input 3412 with the low byte first, firstByte 0x34 and secondByte 0x12
                    // give 0x1234.
                    Value = (ushort)((secondByte << 8) + firstByte);
                }

                // Advancing index by four lets the next parameter parse from where this one ended.
                index += 4;
                return true;
            }

            return false;
        }

        public override string ToString() => string.Format("[{1}: {0}] {2}", Name, DataType, Value);
    }
}
