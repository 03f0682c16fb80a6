namespace ObleMex.Rfid.SimpleProtocol
{
    using System;

    /// <summary>
    /// Types of parameter data supported in the Simple protocol.
    /// </summary>
    public enum SimpleDataType
    {
        /// <summary>
        /// A byte is a 8 bit value in the range 0 to 0xFF
        /// </summary>
        Byte,

        /// <summary>
        /// Two bytes, least significant first unless the parameter is built MSB first.
        /// </summary>
        UInt16,

        /// <summary>
        /// Four bytes, always least significant first.
        /// </summary>
        UInt32,

        /// <summary>
        /// This is not used as a parameter type, but is used by commands to define their data structures in the backend.
        /// </summary>
        Bool,

        /// <summary>
        /// Used when there is fixed length byte array parameter.
        /// </summary>
        ByteArrayFixed,

        /// <summary>
        /// Used when there is variable length byte array parameter.
        /// </summary>
        ByteArrayVariable,

        /// <summary>
        /// Used when there is variable length byte array, but where lengths are more than 255.
        /// </summary>
        ByteArrayLargeVariable,

        /// <summary>
        /// Used when there is variable length single byte array parameter.
        /// Note: Although there is no support for this data type in the Simple
        /// protocol spec I suspect it will be needed due to the way GetVersion itself
        /// is implemented on some models.
        /// </summary>
        Ascii
    }
}
