using System;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Helpers;

public struct MatchScoreLight
{
    public decimal? MatchScore;
    public ScoringTypes ScoringType;
    public int?      NumberOfDecimals;

    public override string ToString()
    {
        // A missing score always gives an empty string, whatever the scoring type, so the later
        // HasValue checks in each branch never see a null value.
        if (!MatchScore.HasValue) return string.Empty;

        switch (ScoringType)
        {
            case ScoringTypes.MatchPoints:
                // If no score yet, return an empty string
                if (!MatchScore.HasValue) return "";
                // Convert the match percentage to a number from 0 to 100.Round the percentage to 2 decimals.Format the sring with 2 decimals as percentages
                var percentage = string.Format("{0:0.00}", Math.Round(100 * MatchScore.Value, 2));
                return percentage + "%";
            default:
                if (ScoringType.IsCrossImpScoringMethod())
                {
                    if (!MatchScore.HasValue) return "0 Imp";
                    // Format to 1 decimal as Imps
                    var impScore = string.Format("{0:0.0}", Math.Round(MatchScore.Value, 1));
                    return impScore + " Imp";
                }
                else
                    return $"{MatchScore.GetValueOrDefault()} Imp";
        }
    }
}
