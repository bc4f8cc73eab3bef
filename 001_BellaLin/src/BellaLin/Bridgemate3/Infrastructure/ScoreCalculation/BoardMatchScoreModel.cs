/*
 * Holds one board's match score for a section and hand record, with the participants and board
 * results that produced it. The score-calculation interface reads and writes through explicit
 * members that forward to the public properties, so both views share the same values.
 */
using System.Collections.Generic;
using BellaLin.Bridge.Net5.ScoreCalculation.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;

public class BoardMatchScoreModel : Model, IBoardMatchScore<ParticipantModel>
{
    /// <summary>
    /// Both lists start empty so callers can add to them without a null check.
    /// </summary>
    public BoardMatchScoreModel()
    {
        Participants = new();
        BoardResults = new();
    }
    
    public string SectionLetterId { get; set; } = null!;
    public int BoardId { get; set; }
    public int HandrecordId { get; set; }
    public int Score { get; set; }
    public decimal Frequency { get; set; }
    public decimal MatchScore { get; set; }
    public List<ParticipantModel> Participants { get; set; }
    public List<IBoardResult<ParticipantModel>> BoardResults { get; set; }
    /// <summary>
    /// Two scores count as the same entity when section, board and hand record all match; the
    /// numeric results play no part.
    /// </summary>
    public override object Key => (SectionLetterId, BoardId, HandrecordId);
    /// <summary>
    /// Each explicit member below only forwards to its public property, so setting either one
    /// changes the other.
    /// </summary>
    int IBoardMatchScore<ParticipantModel>.Score { get => Score; set => Score = value; }
    decimal IBoardMatchScore<ParticipantModel>.Frequency { get => Frequency; set => Frequency = value; }
    decimal IBoardMatchScore<ParticipantModel>.MatchScore { get => MatchScore; set => MatchScore = value; }
    List<ParticipantModel> IBoardMatchScore<ParticipantModel>.Participants { get => Participants; set => Participants = value; }
    List<IBoardResult<ParticipantModel>> IBoardMatchScore<ParticipantModel>.BoardResults { get => BoardResults; set => BoardResults = value; }
}
