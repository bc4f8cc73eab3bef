/*
 * Adapts the shared board-result base to the match-score interface for one contestant, exposing
 * the status as a special score and mapping the single score method onto a scoring type. The
 * constructor passes a normal-result status to the base, so subclasses that need another status
 * must set it afterwards.
 */
using BellaLin.Bridge.Net5.CardPlaying;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridge.Net5.ScoreCalculation.CalculationGroupResults;
using BellaLin.Bridge.Net5.ScoreCalculation.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Match;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Individual;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Pair;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Players;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Team;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Framework.Net5.Numbers;
using BellaLin.Framework.Ranking;
using BM3Infrastructure.Enums;
using Interfaces;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;

public abstract class B3I_BoardResult<TContestant> : BoardResultBase<TContestant>, IMatchScore<TContestant>
	where TContestant : IRankable<decimal>, IEquatable<TContestant>
{
	public decimal? MatchScore => TotalMatchScore;
	
	public BoardResultStatus SpecialScore
	{
		get => Status;
		set => Status = value;
	}

	public SingleScoreMethod Scoremethod
	{
		get => (SingleScoreMethod)ScoreMethod;
		set => throw new NotImplementedException();
	}

	/// <summary>
	/// Only two flags get their own scoring type, Matchpoints and WeightedImpsUsingBlank; every
	/// other score method falls through to IMP2_Weighted.
	/// </summary>
	public ScoringTypes ScoringType => Scoremethod.ScoreMethod switch
	{
		ScoreMethodFlags.Matchpoints => ScoringTypes.MatchPoints,
		ScoreMethodFlags.WeightedImpsUsingBlank => ScoringTypes.XIMP2_Total,
		_ => ScoringTypes.IMP2_Weighted
	};

	/// <summary>
	/// Sets status and score together, so a special result always carries the match score chosen
	/// for it.
	/// </summary>
	public void SetSpecialScore(BoardResultStatus specialScore, decimal matchScore)
	{
		SpecialScore = specialScore;
		TotalMatchpoints = matchScore;
	}

	/// <summary>
	/// Any status other than NormalResult counts as special, including a status set through the
	/// SpecialScore setter.
	/// </summary>
	public bool HasSpecialScore() => SpecialScore != BoardResultStatus.NormalResult;

	public B3I_BoardResult(string boardKey, PairDirection direction, TContestant contestant,
		IWeightedScore score, SingleScoreMethod scoreMethod)
		: base(boardKey, direction, score, scoreMethod, 1, BoardResultStatus.NormalResult)
	{
		Participant = contestant;
	}
	public override string ToString() => $"{BoardKey}-{Direction} ({MatchScore})";
}
