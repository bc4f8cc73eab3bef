/*
 * Runs ranking calculations over participants and their calculatable board results.
 * CalculateRankings validates the results, picks a matchpoint or IMP group calculator from the
 * scoring type, runs it and wraps the ranked participants. Both calculator subclasses call
 * CoupleResultsToParticipants in their constructors. As a result, each participant already holds
 * its own results and the scoring type before the calculation starts.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridge.Net5.ScoreCalculation.CalculationGroupResults;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring;
using BellaLin.Bridge.Net5.ScoreCalculation.Scoring.Players;
using BM3Infrastructure.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;

public static class RankingCalculators
{


	/// <summary>
	/// Replaces each participant's CalculatedResults with a new list of its grouped results; Cast
	/// throws if any grouped result is not a DomainCalculatableBoardResult.
	/// </summary>
	public static void CoupleResultsToParticipants(CalculationGroupCalculator<ParticipantModel> calculator, ScoringTypes scoringType)
	{
		foreach (var participantResults in calculator.ResultsByParticipant)
		{
			participantResults.Key.CalculatedResults =
				participantResults.Value
					.Cast<DomainCalculatableBoardResult>()
					.ToList();
			participantResults.Key.ScoringType = scoringType;
		}
	}

	public static ParticipantListModel CalculateRankings(ScoringTypes scoringType,
		IEnumerable<ParticipantModel> participants,
		IEnumerable<DomainCalculatableBoardResult> results, int? top = null)
	{
		// A single result without a calculatable result aborts the whole ranking before any
		// calculator is built.
		if (results.Where(r => !r.HasCalculatableResult).Any() )
			throw new InvalidOperationException(
				"No non calculatable results may be passed to the ranking calculation. For instance: not played boards are NOT allowed, but boards with an artifical score are.");
		CalculationGroupCalculator<ParticipantModel> calculator;
		// Stays null except for matchpoint scoring, where 50 is handed to Calculate.
		decimal? minimumMatchpoints=null;
		
		switch (scoringType)
		{
			case ScoringTypes.MatchPoints:
				// Matchpoint calculation needs the top, so a missing value fails here rather than
				// inside the calculator.
				if(top==null)
					throw new ArgumentNullException("top must not be null for matchpoint scoring.");
				calculator = new DomainMatchpointRankingCalculator(participants, results, top.Value);
				minimumMatchpoints = 50;
				break;
			// Butler, teams and cross-IMP types share one IMP calculator and differ only in the
			// scoring type stored on participants.
			case ScoringTypes when scoringType.IsButlerImpScoringMethod()
			                       || scoringType.IsTeamsScoringType()
			                       || scoringType.IsCrossImpScoringMethod():
				var ims = DefaultImpScoreCalculationSettings.Instance;
				calculator = new DomainImpRankingCalculator(scoringType, participants, results,
					(decimal)ims.ButlerImpAverageMinus, (decimal)ims.ButlerImpAverage,
					(decimal)ims.ButlerImpAveragePlus);
				break;
			default:
				throw new NotImplementedException($"No ranking calculation is available for scoremethod '{scoringType}'");
		}
		// Coupling has already run in the calculator's constructor, so participants hold
		// references to the same result objects the calculator works on.
		calculator.Calculate(minimumMatchpoints);
		return new ParticipantListModel(calculator.Participants);
	}

	public class DomainMatchpointRankingCalculator : MatchpointCalculationGroupCalculator<ParticipantModel>
	{
		public DomainMatchpointRankingCalculator(IEnumerable<ParticipantModel> participants,
			IEnumerable<DomainCalculatableBoardResult> results, int top) : base(participants, results, top)
		{
			// Runs once the base constructor has finished and tags every participant with
			// MatchPoints.
			CoupleResultsToParticipants(this, ScoringTypes.MatchPoints);
		}
	}
	public class DomainImpRankingCalculator : ImpCalculationGroupCalculator<ParticipantModel>
	{
		public DomainImpRankingCalculator(ScoringTypes scoringType, IEnumerable<ParticipantModel> participants, IEnumerable<IMatchScore<ParticipantModel>> results,
			decimal avMinus, decimal average, decimal avPLus)
			: base(participants, results, avMinus, average,  avPLus)
		{
			// Tags participants with the requested IMP scoring type rather than a fixed one.
			CoupleResultsToParticipants(this, scoringType);
		}
	}
}
