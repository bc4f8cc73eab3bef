namespace BellaLin.Bridge.Net5.Validation
{
    /// <summary>
    /// Kinds of problems a movement (seating and rotation plan) check can report; NotSet is the
    /// default value of the enum, so an unassigned error reads as NotSet.
    /// </summary>
    public enum MovementValidationError
    {
        NotSet,
        NoSeatingsLoaded,
        ContestantRoundMoreThanOnce,
        ContestantNotInRound,
        ContestantBoardgroupMoreThanOnce,
        ContestantNotBoardgroup,
        ContestantsMeetMoreThanOnce,
        RoundTableCombinationMissing,
        RoundTableCombinationDouble,
        SeatingOutOfBounds,
        SameContestantsOnTable,
        ContestantsHaveNoBoardgroup,
        BoardgroupHasNoContestants,
        /// <summary>
        /// Reported when the plan includes a wait table.
        /// </summary>
        HasWaitTable,
        BoardgroupNumbersMissing,
        TableNumbersMissing,
        RoundNumbersMissing,
        ContestantNumbersMissing,
        NumberOfBoardgroupsWrong,
        NumberOfTablesWrong,
        NumberOfRoundsWrong,
        NumberOfContestantsWrong
    }
}
