/*
 * Holds a board's point score with a fraction and weight for the score calculation, either from
 * explicit values or computed from a stored board result with a natural contract.
 */
using BM3Infrastructure.BridgeObjects.DealObjects;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BM3Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Numbers;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;
// ReSharper disable once InconsistentNaming
public class DomainWeightedScore : IRelativeWeightedScore
{
	public DomainWeightedScore(int pointScore, decimal fraction = decimal.One, int weight = 1)
	{
		PointScore = pointScore;
		Fraction = fraction;
		Weight = weight;
	}

	/// <summary>
	/// Fraction and weight are fixed at 1; the point score is taken relative to the model's scoring
	/// side, and any non-natural result throws.
	/// </summary>
	public DomainWeightedScore(BoardResultModel model)
	{
		Fraction = decimal.One;
		Weight = 1;
		if (model.HasNaturalContract())
			PointScore = PointScoreCalculator.GetScoreAccoringToScoringSide(model.ToContract());
		else
			throw new ArgumentException("Do not create weighted scores for artifical results.");
	}

	public decimal Fraction { get; set; }
	public int PointScore { get; set; }
	public int Weight { get; set; }

	public IWeightedScore Clone()
	{
		return (DomainWeightedScore)MemberwiseClone();	
	}

	public override string ToString()
	{
		// Falls back to an empty string when the signed conversion yields null.
		return PointScore.ToSignedString()??"";
	}
}
