/*
 * Holds one scored board at a table in a round, keyed by section, table, round and board; unlike
 * BoardResultModel, the scoring side is a raw byte and is not part of the key.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class BoardScoreModel : Model
{
    public BoardScoreModel()
    {
    }

    public override object Key => (SectionLetterId, TableNumberId, RoundId, BoardId);
 
    public string SectionLetterId { get; set; }
    public int TableNumberId { get; set; }
    public int RoundId { get; set; }
    public int BoardId { get; set; }

    public byte ScoringSide { get; set; }
    public bool PairSwitch { get; set; }

    public short ScoreValue { get; set; }
    public byte Complete { get; set; }
}
