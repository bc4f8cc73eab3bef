/*
 * Reply to a hand-record upload; the class overrides only the success byte.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetHandrecordEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => 0x54; // hex 'T'
    }
}
