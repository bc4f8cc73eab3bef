namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    /// <summary>
    /// Error codes up to 0x0F come from the terminal protocol.
    /// </summary>
    public enum ErrorCode
    {
        NotSet = 0,
        BadPacketOrUnknownCommand = 0x01,	// hex '01'
        WrongParameterData = 0x02,	// hex '02'
        BadProtocolVersion = 0x03,	// hex '03'
        GenericProtocolError = 0x0F,	// hex '0F'
        /// <summary>
        /// Codes from 0x10 upward are set locally by the emulation and are never sent by a
        /// terminal.
        /// </summary>
        ClientNotConnected = 0x10,   // Emulation specific - client was not connected
        ConnectionError = 0x11,      // Emulation specific - connection was lost during handshake or read/write attempt
    }
}
