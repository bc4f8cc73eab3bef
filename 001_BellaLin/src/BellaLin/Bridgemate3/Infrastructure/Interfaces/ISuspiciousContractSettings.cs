/*
 * Declares two switchable checks for flagging contracts, one on combined North-South and East-West
 * trick totals and one on double-dummy deviation, each with trump and no-trump thresholds.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface ISuspiciousContractSettings
    {
        bool UseTotalNortSouthAndEastWestTricks { get; set; }
        int TotalNsEwTrumpContractThreshold { get; set; }
        int TotalNsEwNoTrumpContractThreshold { get; set; }

        bool UseDeviationFromDoubleDummyAnalysis { get; set; }
        int DoubleDummyDeviationTrumpThreshold { get; set; }
        int DoubleDummyDeviationNoTrumpThreshold { get; set; }

        ISuspiciousContractSettings GetDefaults();
    }
}
