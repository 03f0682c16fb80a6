namespace ObleMex.Rfid.SimpleProtocol
{
    using System;

    /// <summary>
    /// Codes of the simple functions, sent MSB first as the first four hex digits of a command
    /// line. They are constants, not an enum, so they pass straight to SimpleCommand(UInt16).
    /// </summary>
    public static class SimpleCommandId
    {
        public const UInt16 SystemGetVersion = 0x0001;
        public const UInt16 SystemGetDeviceUID = 0x0002;
        public const UInt16 SystemGetTicksMs = 0x0003;
        public const UInt16 RfGetSupportedTransponders = 0x0101;
        public const UInt16 RfGetTransponders = 0x0102;
        public const UInt16 RfSetTransponders = 0x0103;
        public const UInt16 RfSearchTag = 0x0104;
        public const UInt16 RfSetRfOff = 0x0105;
        public const UInt16 MifareUltralightReadPage = 0x0A01;
        public const UInt16 Iso15693GetSystemInformation = 0x0D01;
        public const UInt16 Iso15693ReadSingleBlock = 0x0D02;
        public const UInt16 Iso15693GenericCommand = 0x0D00;
        public const UInt16 TiLfMpGeneralReadPage = 0x1501;
        public const UInt16 TiLfMpProgramPageCommand = 0x1502;
    }
}
