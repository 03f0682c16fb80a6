/*
 * Holds one identifier from an inventory, the time it was seen and, when the reader put a type in
 * front of it, that type code. FromIdentifier builds each instance. StyleHf and StyleLf convert
 * Style through TransponderTypeExtensions and keep a non-null result in the nullable fields.
 */
using System;
using System.Globalization;

namespace ObleMex.Rfid.SimpleProtocol
{
    public class TransponderHfLf
    {
        private TransponderTypeHf? styleHf;
        private TransponderTypeLf? styleLf;

        private TransponderHfLf()
        { }
        public DateTime TimeStamp { get; private set; }
        public string Identifier { get; private set; }

        public TransponderType Style { get; private set; }

        public TransponderTypeHf? StyleHf { get { return styleHf ?? (styleHf = Style.ToTransponderTypeHf()); } }

        public TransponderTypeLf? StyleLf { get { return styleLf ?? (styleLf = Style.ToTransponderTypeLf()); } }

        public static TransponderHfLf FromIdentifier(string identifier, bool withTransponderType, DateTime seen)
        {
            if (string.IsNullOrEmpty(identifier))
            {
                throw new ArgumentNullException("identifier");
            }

            // Without a type prefix, Style keeps the enum's default value.
            if (!withTransponderType)
            {
                return new TransponderHfLf { Identifier = identifier, TimeStamp = seen };
            }

            if (identifier.Length < 2)
            {
                throw new FormatException("Invalid identifier. Transponder Type should be prefixed to start of identifier");
            }

            // The first two characters are read as hex, so "8A1234" gives type code 138 and
            // identifier "1234". A prefix that is not hex makes int.Parse throw FormatException.
            var transponderTypeText = identifier.Substring(0, 2);
            var transponderType = (TransponderType)int.Parse(transponderTypeText, NumberStyles.HexNumber);
            identifier = identifier.Substring(2);

            return new TransponderHfLf { Identifier = identifier, Style = transponderType, TimeStamp = seen };
        }
    }
}
