namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Specifies to which rounds a player-number correction applies in a movement.
    /// </summary>
    public enum PlayerCorrectionScope
    {
        /// <summary>Scope not specified.</summary>
        NotSet,

        /// <summary>Correction applies to all rounds in the movement.</summary>
        AllRounds,

        /// <summary>Correction applies to the current round only.</summary>
        ThisRound,

        /// <summary>Correction applies from the current round to the end of the movement.</summary>
        FromThisRound
    }
}
