/*
 * Reply to a board-result save; the class overrides only the success byte.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SaveBoardResultEmulationResponse : EmulationResponse
    {
        public override byte SuccessByte => 0x4A;//hexadecimal for 'J'
    }
}
