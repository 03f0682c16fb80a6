/*
 * Maps between the combined TransponderType codes and the HF and LF flag enums. HF flags map to
 * codes from 128 upward and LF flags to codes from 64 upward. Each code's offset is the bit
 * position of its flag.
 */
namespace ObleMex.Rfid.SimpleProtocol
{
    public static class TransponderTypeExtensions
    {
        public static TransponderType ToTransponderType(this TransponderTypeHf transponder)
        {
            int t = (int)transponder, o = 0;
            // Counts up to the highest set bit. Flag 8 shifts out after four steps, so o is 4 and
            // the result is 128 + 3 = 131.
            while (t > 0)
            {
                t >>= 1;
                o++;
            }
            return (TransponderType)(128 + o - 1);
        }
        public static TransponderType ToTransponderType(this TransponderTypeLf transponder)
        {
            int t = (int)transponder, o = 0;
            while (t > 0)
            {
                t >>= 1;
                o++;
            }
            return (TransponderType)(64 + o - 1);
        }

        /// <summary>
        /// Inverse of the Lf mapping: 66 gives 1 &lt;&lt; 2 = flag 4; codes outside 64 to 95 return null.
        /// </summary>
        public static TransponderTypeLf? ToTransponderTypeLf(this TransponderType transponder)
        {
            var t = (int)transponder;
            if (t < 64 || t > 95)
            {
                return null;
            }

            // Subtraction binds tighter than the shift, so this computes 1 << (t - 64).
            return (TransponderTypeLf)(1 << t - 64);
        }
        public static TransponderTypeHf? ToTransponderTypeHf(this TransponderType transponder)
        {
            var t = (int)transponder;
            if (t < 128)
            {
                return null;
            }

            // This is the inverse of the HF mapping: 130 gives 1 << 2, which is flag 4.
            return (TransponderTypeHf)(1 << t - 128);
        }
    }
}
