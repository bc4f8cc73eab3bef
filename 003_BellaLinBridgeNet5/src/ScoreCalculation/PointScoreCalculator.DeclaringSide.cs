using System;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridge.Net5.ScoreCalculation
{
    public partial class PointScoreCalculator
    {
        /// <summary>
        /// Returns the duplicate score from the declaring side's view, whether or not this side
        /// defended: a passed board gives 0, a contract its cached score. A null vulnerability
        /// falls back to the contract's own.
        /// </summary>
        public static int GetScoreForDeclaringSide(BridgeContract contract, bool? isVulnerable = null)
        {
            if (contract.Level == ContractLevel.Pass)
            {
                return 0;
            }

            if (!contract.IsContract)
            {
                throw new ArgumentException("Only a played contract or a passed board has a score.");
            }

            var vulnerabilityIndex = (isVulnerable ?? contract.IsVulnerable) ? VulnerableIndex : NonVulnerableIndex;
            return s_scores[new CompositeKey((int)contract.Level, (int)contract.Denomination)][(int)contract.Stake, (int)contract.TricksMade, vulnerabilityIndex];
        }
    }
}
