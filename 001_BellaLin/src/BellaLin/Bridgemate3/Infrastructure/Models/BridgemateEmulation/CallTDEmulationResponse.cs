/*
 * Declares the CallTD, connect and disconnect responses. They differ only in the SuccessByte that
 * RequestSucceeded compares the reply payload with: 'U' (0x55), 'A' (0x41) and 'B' (0x42). Only
 * connect and disconnect offer a constructor that presets header and payload.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class CallTDEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => (int) 'U';
    }

    public class ConnectEmulationResponse : EmulationResponse
    {
        public ConnectEmulationResponse()
        {
        }

        public ConnectEmulationResponse(byte header, byte payload) : base(header, payload)
        {
        }

        public override byte SuccessByte => (int) 'A';
    }

    public class DisconnectEmulationResponse : EmulationResponse
    {
        public DisconnectEmulationResponse()
        {
        }

        public DisconnectEmulationResponse(byte header, byte payload) : base(header, payload)
        {
        }

        public override byte SuccessByte => (int) 'B';
    }
}
