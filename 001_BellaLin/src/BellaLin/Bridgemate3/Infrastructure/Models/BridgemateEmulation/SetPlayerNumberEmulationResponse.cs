/*
 * Reply to a player-number write; the class overrides only the success byte.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetPlayerNumberEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => 0x46; // hexadecimal for 'F'
    }
}
