/*
 * Wraps a stored board result model as a calculatable board result keyed by section, participant,
 * board and scoring side. The public constructor derives the key, direction, participant, optional
 * weighted score and status from the model. It then wraps each comparable result the same way, so
 * the calculator sees the whole comparison set. Artificial results get no weighted score.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Text.Json.Serialization;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridge.Net5.ScoreCalculation.CalculationGroupResults;
using BellaLin.Bridge.Net5.ScoreCalculation.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.BridgeObjects.DealObjects;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using Interfaces;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;

public class DomainCalculatableBoardResult : B3I_BoardResult<ParticipantModel>
{
	private readonly BoardResultModel _boardResultModel;

	public static string CreateBoardKey(BoardResultModel model)
	{
		if (model == null) throw new ArgumentNullException(nameof(model));
		return CreateBoardKey(model.SectionLetterId, model.PairPlayer, model.BoardId, model.ScoringSide);
	}

	/// <summary>
	/// The key joins the four parts with hyphens; for section "A", participant 3 and board 7 it is
	/// "A-3-7-" followed by the scoring side's enum name.
	/// </summary>
	public static string CreateBoardKey(string sectionLetters, int participantNumber, int boardNumber,
		B3I_ScoringSide scoringSide)
	{
		return  $"{sectionLetters}-{participantNumber}-{boardNumber}-{scoringSide}";
	}

	/// <summary>
	/// A weighted score is built only for a natural contract, because DomainWeightedScore rejects
	/// other results; the status comes from the model's level.
	/// </summary>
	public DomainCalculatableBoardResult(BoardResultModel model, SingleScoreMethod scoreMethod, WinnersType winners, bool convertComparableResults = true)
		: this(CreateBoardKey(model), model.ScoringSide.ConvertToBridgeEnum(), model.GetParticipant(winners),
			model.HasNaturalContract() ? new DomainWeightedScore( model) : null, scoreMethod, model.Level.ConvertToBridgeBoardStatus())
	{
		_boardResultModel = model ?? throw new ArgumentNullException(nameof(model));
		SectionLetters = model.SectionLetterId;
		RoundNumber = model.RoundId;
		BoardNumber = model.BoardId;
		// Nested results are built with convertComparableResults false, so wrapping stops after
		// one level instead of recursing through each result's own comparison set.
		if (convertComparableResults)
			ResultsToCompareTo = model.GetResultsToCompareTo
				.Select<BoardResultModel, IBoardResult<ParticipantModel>>(rtct => new DomainCalculatableBoardResult(rtct, scoreMethod, winners, false))
				.ToHashSet();
	}

	protected DomainCalculatableBoardResult(string boardKey, PairDirection direction, ParticipantModel contestant,
		DomainWeightedScore score, SingleScoreMethod scoreMethod, BoardResultStatus status)
		: base(boardKey, direction, contestant, score, scoreMethod)
	{
		Status = status;
	}

	public string SectionLetters { get; }
	public int RoundNumber { get; }
	public int BoardNumber { get; }

	/// <summary>
	/// MemberwiseClone is shallow: the copy shares the model, weighted score and comparison set
	/// with the original.
	/// </summary>
	public DomainCalculatableBoardResult Clone() => (DomainCalculatableBoardResult) this.MemberwiseClone();

	public BoardResultModel BoardResultModel => _boardResultModel;
}
