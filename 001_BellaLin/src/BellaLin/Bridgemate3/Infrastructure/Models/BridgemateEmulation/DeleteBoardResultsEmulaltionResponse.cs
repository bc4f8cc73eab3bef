/*
 * Response to a board-result deletion; it succeeds when the payload byte is 'L' (0x4C).
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class DeleteBoardResultsEmulaltionResponse : EmulationResponse
    {
        public override byte SuccessByte => (int) 'L';
    }
}
