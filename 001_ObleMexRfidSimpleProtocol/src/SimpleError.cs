namespace ObleMex.Rfid.SimpleProtocol
{
    /// <summary>Response error codes from RFID module simple functions.</summary>
    public enum SimpleError
    {
        /// <summary>
        /// Success; every other value reports a failure.
        /// </summary>
        None = 0,

        /// <summary>
        /// Cannot find this function code in the simple function list.
        /// </summary>
        UnknownFunction = 1,

        /// <summary>
        /// Not all necessary parameters are supplied with the command.
        /// </summary>
        MissingParameter = 2,

        /// <summary>
        /// There are unused parameters in the packet. The has possibly been used to send additional request data.
        /// </summary>
        UnusedParameters = 3,

        /// <summary>
        /// Invalid function message received, i.e. bad checksum, bad preamble, bad length, no checksum.
        /// </summary>
        InvalidFunction = 4,

        /// <summary>
        /// Invalid response datatype, i.e. closing character is missing, uneven hex string length.
        /// </summary>
        ParserError = 5,

        /// <summary>
        /// Set on this side when a reply arrives cut short.
        /// </summary>
        ReceivedIncomplete = 254,

        /// <summary>
        /// Set on this side when no reply arrives at all.
        /// </summary>
        NotReceived = 255
    }
}
