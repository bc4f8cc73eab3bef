/*
 * Reply to a player-name write; the class overrides only the success byte.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetPlayerNameEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => 0x48; // hexadecimal value for 'H'
    }
}
