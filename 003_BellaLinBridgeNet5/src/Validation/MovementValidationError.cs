/*
 * Declares named error codes with no logic of their own, numbered implicitly from zero in
 * declaration order.
 */
namespace BellaLin.Bridge.Net5.Validation
{
    public enum MovementValidationError
    {
        /// <summary>
        /// NotSet gets the value zero, so a default or unassigned field of this type reads as
        /// NotSet.
        /// </summary>
        NotSet,
        NoSeatings,
        ContestantParticipatesMoreThanOnce,
        NoParticipationInRound,
        ContestantParticipatesMoreThanOnceInBoardgroup,
        BoardgroupNotPlayed,
        ExtraBoardInGroup,
        OpponentsMetSeveralTimes,
        TableIsNotAssigned,
        TableInRoundMissingOrMoreThanOnce,
        SeatingValueIsOutOfRange,
        NorthIsSouthAndEastIsWest,
        ContestantHasNoBoardgroupAssigned,
        BoardgroupHasNoContestantAssigned,
        ContestantHasWaittable,
        BoardgroupNumbersMissing,
        TableNumbersMissing,
        RoundNumbersMissing,
        ContestantNumbersMissing,
        NumberOfBoardgroupsWrong,
        NumberOfTablesWrong,
        NumberOfRoundsWrong,
        /// <summary>
        /// Inserting or reordering members shifts every later value; NumberOfContestantsWrong is
        /// currently 22.
        /// </summary>
        NumberOfContestantsWrong
    }
}
