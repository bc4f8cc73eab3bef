/*
 * Response to a hand-record deletion; it succeeds on payload 'U' (0x55), the same byte as CallTD.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class DeleteHandrecordEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => (int) 'U';
    }
}
