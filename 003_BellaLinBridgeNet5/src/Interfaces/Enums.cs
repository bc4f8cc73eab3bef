using System;

namespace BellaLin.Bridge.Net5.Interfaces
{
    [Flags]
    public enum ScoreMethodFlags
    {
        NotSet                  = 0x0000,   // No score method selected
        MatchPoint              = 0x0001,   // Allow MatchPoint
        ButlerIMP               = 0x0002,   // Allow Butler IMP
        XIMP                    = 0x0004,   // Allow XIMP
        TeamImp                 = 0x0008,   // Allow TeamIMP
        /// <summary>
        /// The Victory Point variants include the TeamImp bit 0x0008, so HasFlag(TeamImp) is true
        /// for them.
        /// </summary>
        VPContinuous            = 0x0008 | 0x0200, // Allow Victory Points, Continuous
        VPDiscrete              = 0x0008 | 0x0400, // Allow Victory Points, Discrete
        VPClassic               = 0x0008 | 0x0010, // Allow Victory Points, Classic
        VPNBB2013               = 0x0008 | 0x0020, // Allow Victory Points, Nederlandse Bridge Bond 2013
        BoardAMatch             = 0x0040,   // Allow Board-A-Match
        Custom                  = 0x0080,   // Allow table score method, based on values from [t_ScoreMethodCustom]
        /// <summary>
        /// Patton includes the TeamImp and BoardAMatch bits, so flag tests for either also match
        /// Patton.
        /// </summary>
        Patton                  = 0x0008 | 0x0040 | 0x0100,
    }

    [Flags]
    public enum CardFlags
    {
        /// <summary>
        /// Void is 0, so HasFlag(Void) is always true and can't detect an empty suit.
        /// </summary>
        Void  = 0x0000,
        /// <summary>
        /// The values start at 0x0004, so bits 0x0001 and 0x0002 never hold a card.
        /// </summary>
        Two   = 0x0004,
        Three = 0x0008,
        Four  = 0x0010,
        Five  = 0x0020,
        Six   = 0x0040,
        Seven = 0x0080,
        Eight = 0x0100,
        Nine  = 0x0200,
        Ten   = 0x0400,
        Jack  = 0x0800,
        Queen = 0x01000,
        King  = 0x02000,
        Ace   = 0x04000
    }

    public enum Suit
    {
        NotSet,
        Clubs,
        Diamonds,
        Hearts,
        Spades,
        NotSetOrDefault = NotSet
    }

    /// <summary>
    /// This enumeration is to make the source code more readable for result's status
    /// </summary>
    public enum BoardResultStatus
    {
        NotSet                  = 0,
        AwaitingScore           = 1,
        NaturalScore            = 2,
        AssignedMatchScore      = 3,
        MatchScoreCorrection    = 4,
        AverageMinus            = 5,
        Average                 = 6,
        AveragePlus             = 7,
        OwnMean                 = 8,
        NotPlayed               = 9,
        NotScheduled            = 10,
        WaitTable               = 11,
        Absent                  = 12,
        // Flags
        CancelledFlag           = 1024
    }

    /// <summary>
    /// The level of a contract, or the reason why no contract level applies.
    /// </summary>
    public enum ContractLevel
    {
        NotSet = 0,
        One = 1,
        Two = 2,
        Three = 3,
        Four = 4,
        Five = 5,
        Six = 6,
        Seven = 7,
        /// <summary>
        /// Values from 8 up are not real levels. Test for a number of tricks to bid with One..Seven
        /// (1..7).
        /// </summary>
        Pass = 8,
        ToBePlayed = 9,
        NotPlayed = 10,    // In some cases tables are not played because they had no opponent or because stopped the event. In those cases a table cannot be scored neither artificially.
        AbsentPair = 11,
        NoOpponent = 12,
        NotScheduled = 13,
        Artificial = 14,
        UnKnown = 15,
        Weighted = 16,
        AssignedMatchScore = 17,  // Use this for table with status BoardResultStatus.AssignedMatchScore
        AverageOrAverageMinus = Artificial,
        PassOutHack = Artificial
    }

    public enum Denomination
    {
         NotSet = 0,
         Clubs = 1,
         Diamonds = 2,
         Hearts = 3,
         Spades = 4,
         NoTrump = 5,
         NotSetOrDefault = NotSet,
         NoTrumps = NoTrump
    }

    /// <summary>
    /// Enums the contract stake.
    /// </summary>
    public enum ContractStake
    {
        NotSet = 0,
        Normal = 1,
        Doubled = 2,
        Redoubled = 3,
        None = Normal
    }

    /// <summary>
    /// Enum the artificial score type.
    /// </summary>
    public enum ArtificialScoreType
    {
        NotSet = 0,
        AverageMinus = 1,
        Average = 2,
        AveragePlus = 3,
        OwnMean = 4,
        ToBeDetermined = 5,
        None = NotSet
    }

    /// <summary>
    /// Enum the score status.
    /// </summary>
    public enum ScoreStatus
    {
        NotSet = 0,
        /// <summary>
        /// Negative values are artificial scores, positive values are the other statuses, and 0 is
        /// unset.
        /// </summary>
        AveragePlus = -1,
        Average = -2,
        AverageMinus = -3,
        AssignedMatchScore = -4,
        Suppress = -5,
        AwaitingScore = 1,
        NotPlayed = 2,
        OwnMean = 3,
        NotScheduled = 4,
        NoOpponent = 5,
        AbsentPair = 6,
        WeightedScore = 7,
        NaturalScore = 8
    }

    /// <summary>
    /// Enum contract tricks
    /// </summary>
    public enum ContractTricksMade
    {
        /// <summary>
        /// -1 is unset, so Zero..Thirteen equal the number of tricks, 0..13.
        /// </summary>
        NotSet = -1,
        Zero,
        One,
        Two,
        Three,
        Four,
        Five,
        Six,
        Seven,
        Eight,
        Nine,
        Ten,
        Eleven,
        Twelve,
        Thirteen,
        IntermediateResult = 15,
        Pass = Zero
    }

    /// <summary>
    /// Enum vulnerability.
    /// </summary>
    [Flags]
    public enum VulnerabilityFlags
    {
        /// <summary>
        /// NotSet (0) is separate from None (1), so "no side vulnerable" stays distinguishable from
        /// unset.
        /// </summary>
        NotSet                          = 0,
        None                            = 1,
        NorthSouth                      = 2,
        EastWest                        = 4,
        /// <summary>
        /// All is both side bits together, so HasFlag(NorthSouth) is also true for All.
        /// </summary>
        All                             = NorthSouth | EastWest

    }

    /// <summary>
    /// Flags for checking the existence and kind of a point score.
    /// </summary>
    [Flags]
    public enum PointScoreCheckFlags
    {
        DoesNotExist                = 0x00,
        ScoreExists                 = 0x01,
        NonVulnerable               = 0x02,
        Vulnerable                  = 0x04,
        ForMadeContracts            = 0x08,
        ForFailedContracts          = 0x10
    }

    public enum PlayerDirection
    {
        NotSet                      = 0x00,
        North                       = 0x01,
        /// <summary>
        /// The numbers run clockwise 1..4 and are not bit flags: South (3) equals North | East.
        /// </summary>
        East                        = 0x02,
        South                       = 0x03,
        West                        = 0x04
    }


    public enum PlayerInPairDirection
    {
        NotSet                      = 0x00,
        NorthOrEast                 = 0x01,
        SouthOrWest                 = 0x02,
        PlayerA                     = NorthOrEast,
        PlayerB                     = SouthOrWest
    }

    public enum PairDirection
    {
        NotSet                      = 0x00,
        NorthSouth                  = 0x01,
        EastWest                    = 0x02,
        NotSetOrDefault             = NotSet
    }

    public enum MeetingPart
    {
        NotSet                      = 0x00,
        CaptainsCaptains_MatesMates = 0x01,
        CaptainsMates_CaptainsMates = 0x02
    }
}
