/*
 * Defines two flag sets, with one bit per LF tag type and one bit per HF tag type, and a
 * single-byte code list naming the same types. For every name, the code equals 0x40 plus the LF
 * bit index or 0x80 plus the HF bit index; HidProx, for example, is 1 << 9 in TransponderTypeLf
 * and 0x49 in TransponderType.
 */
namespace ObleMex.Rfid.SimpleProtocol
{
    using System;

    /// <summary>
    /// Flags lets LF types combine in one value; bits 0 to 26 are used.
    /// </summary>
    [Flags]
    public enum TransponderTypeLf
    {
        EM4x02 = 1 << 0,
        HITAG1 = 1 << 1,
        HITAG2 = 1 << 2,
        EM4x50 = 1 << 3,
        T55x7 = 1 << 4,
        IsoFDX_B = 1 << 5,
        IDRO_H = 1 << 6,
        IDRW_I = 1 << 7,
        IDRW_K = 1 << 8,
        HidProx = 1 << 9,
        IsoHDX_TIRIS = 1 << 10,
        Cotag = 1 << 11,
        ioProx = 1 << 12,
        Indala = 1 << 13,
        NexWatch = 1 << 14,
        AWID = 1 << 15,
        GProx = 1 << 16,
        Pyramid = 1 << 17,
        Keri = 1 << 18,
        Deister = 1 << 19,
        Cardax = 1 << 20,
        Nedap = 1 << 21,
        PAC = 1 << 22,
        IDTECK = 1 << 23,
        UltraProx = 1 << 24,
        ICT = 1 << 25,
        Isonas = 1 << 26
    }

    /// <summary>
    /// HF types occupy bits 0 to 10 and can be combined the same way.
    /// </summary>
    [Flags]
    public enum TransponderTypeHf
    {
        ISO14443A_MIFARE = 1 << 0,
        ISO14443B = 1 << 1,
        ISO15693 = 1 << 2,
        LEGIC = 1 << 3,
        HID_iCLASS = 1 << 4,
        FeliCa = 1 << 5,
        SRX = 1 << 6,
        NfcPeerToPeer = 1 << 7,
        BluetoothLowEnergy = 1 << 8,
        Topaz = 1 << 9,
        CTS256_CTS512 = 1 << 10
    }

    /// <summary>
    /// Not a flags enum: each value names one type, with None as 0, LF codes from 0x40 to 0x5A and
    /// HF codes from 0x80 to 0x8A.
    /// </summary>
    public enum TransponderType
    {
        // None
        None = 0x00,

        // LF
        EM4x02 = 0x40,
        HITAG1 = 0x41,
        HITAG2 = 0x42,
        EM4x50 = 0x43,
        T55x7 = 0x44,
        IsoFDX_B = 0x45,
        IDRO_H = 0x46,
        IDRW_I = 0x47,
        IDRW_K = 0x48,
        HidProx = 0x49,
        IsoHDX_TIRIS = 0x4A,
        Cotag = 0x4B,
        ioProx = 0x4C,
        Indala = 0x4D,
        NexWatch = 0x4E,
        AWID = 0x4F,
        GProx = 0x50,
        Pyramid = 0x51,
        Keri = 0x52,
        Deister = 0x53,
        Cardax = 0x54,
        Nedap = 0x55,
        PAC = 0x56,
        IDTECK = 0x57,
        UltraProx = 0x58,
        ICT = 0x59,
        Isonas = 0x5A,

        // HF
        ISO14443A_MIFARE = 0x80,
        ISO14443B = 0x81,
        ISO15693 = 0x82,
        LEGIC = 0x83,
        HID_iCLASS = 0x84,
        FeliCa = 0x85,
        SRX = 0x86,
        NfcPeerToPeer = 0x87,
        BluetoothLowEnergy = 0x88,
        Topaz = 0x89,
        CTS256_CTS512 = 0x8A
    }
}
