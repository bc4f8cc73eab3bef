/*
 * Models one bridge board result: a contract with level, denomination, stake, declarer, tricks
 * made and opening lead, or a non-playing status such as pass, not played, absent pair or an
 * artificial score. The status is carried in Level itself, so most members first branch on Level,
 * and text output returns a resource string for a status before building a contract string. Over-
 * and undertricks all come from one sum: tricks made minus six minus the level. Scores go through
 * one static PointScoreCalculator shared by every instance, and the North-South score is cached on
 * first read. Equality, hashing and ordering use the contract fields.
 */
using System;
using BellaLin.Bridge.Net5.EnumDescriptions;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.Properties;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// Serializable value-like contract with custom equality and ordering. Equality covers the
    /// declarer, lead, level, denomination, stake, tricks and both artificial levels. It leaves out
    /// vulnerability and whether the pair defended. Ordering uses only level, denomination and
    /// tricks.
    /// </summary>
    [Serializable]
    public class BridgeContract : IEquatable<BridgeContract>, IComparable, IComparable<BridgeContract>
    {
        #region Init

        /// <summary>
        /// Runs before any static or instance member is used, so score reads always find a
        /// calculator, even when callers never assign one.
        /// </summary>
        static BridgeContract()
        {
            PointScoreCalculator = new PointScoreCalculator();
        }

        /// <summary>
        /// Shared by all instances. Assigning a new calculator changes every later score
        /// computation, but a contract that already cached its North-South score keeps the old
        /// value.
        /// </summary>
        public static PointScoreCalculator PointScoreCalculator { get; set; }

        #endregion

        #region Static constructors

        ///<summary>
        /// Creates a BridgeContract by parsing a string with a BridgeContractParser.
        ///</summary>
        public static BridgeContract Parse(string contract)
        {
            // Each call creates a fresh parser, so nothing is shared between parse calls.
            var parser = new BridgeContractParser();
            return parser.Parse(contract);
        }

        /// <summary>
        /// Level NotSet marks an empty result. IsEmpty, the text methods and the trick checks all
        /// branch on it.
        /// </summary>
        public static BridgeContract EmptyContract()
        {
            return new BridgeContract { Level = ContractLevel.NotSet };
        }

        public static BridgeContract AbsentPairContract()
        {
            return new BridgeContract { Level = ContractLevel.AbsentPair };
        }

        public static BridgeContract NoOpponentContract()
        {
            return new BridgeContract { Level = ContractLevel.NoOpponent };
        }

        public static BridgeContract NotScheduledContract()
        {
            // A not-scheduled board is represented by null rather than by an instance, so callers
            // must null-check the result.
            return null;
        }

        /// <summary>
        /// The declaring side may be recorded for a passed board. It defaults to NotSet.
        /// </summary>
        public static BridgeContract PassedBoard(PairDirection declaringSide = PairDirection.NotSet)
        {
            return new BridgeContract { Level = ContractLevel.Pass, DeclaringSide = declaringSide };
        }

        public static BridgeContract CancelledBoard()
        {
            return new BridgeContract { Level = ContractLevel.NotPlayed };
        }

        public static BridgeContract ArtificiallyScoredBoard(ArtificialScoreType arb, PairDirection direction, ArtificialScoreType? opponentArb = null)
        {
            // SetArtificialResult switches Level to Artificial and clears denomination and stake.
            // The direction is assigned afterwards, because that method does not touch
            // DeclaringSide.
            var boardResult = new BridgeContract();
            boardResult.SetArtificialResult(arb, opponentArb);
            boardResult.DeclaringSide = direction;

            return boardResult;
        }

        public static BridgeContract ToBePlayedBoard()
        {
            return new BridgeContract { Level = ContractLevel.ToBePlayed };
        }

        public static BridgeContract WeightedScore()
        {
            return new BridgeContract { Level = ContractLevel.Weighted };
        }

        public static BridgeContract AssignedMatchScore()
        {
            return new BridgeContract { Level = ContractLevel.AssignedMatchScore };
        }

        #endregion

        #region Constructors

        public BridgeContract()
        {
            // Starts with an unset trick count, so result-based members (CalculateResult, IsMade,
            // UpTricks) treat the board as unfinished until tricks are recorded.
            TricksMade = ContractTricksMade.NotSet;
        }

        /// <summary>
        /// Runs the parameterless constructor first, then overwrites every field from the
        /// arguments. The optional defaults describe an undoubled contract with no declarer,
        /// vulnerability, tricks or lead.
        /// </summary>
        public BridgeContract(ContractLevel level, Denomination denomination, ContractStake stake = ContractStake.Normal, ContractTricksMade tricksMade = ContractTricksMade.NotSet, PairDirection direction = PairDirection.NotSet, PlayerDirection declarer = PlayerDirection.NotSet, bool isVulnerable = false, Suit leadSuit = Suit.NotSet, CardFlags leadCard = CardFlags.Void)
            : this()
        {
            Level = level;
            Denomination = denomination;
            Stake = stake;
            TricksMade = tricksMade;
            DeclaringSide = direction;
            Declarer = declarer;
            IsVulnerable = isVulnerable;
            LeadCard = leadCard;
            LeadSuit = leadSuit;
        }

        #endregion

        #region Properties

        public virtual ContractLevel Level { get; set; }
        public virtual Denomination Denomination { get; set; }
        public virtual ContractStake Stake { get; set; }
        public virtual PlayerDirection Declarer { get; set; }
        public virtual PairDirection DeclaringSide { get; set; }

        /// <summary>
        /// Prefers the individual declarer when known and falls back to the pair side. Callers get
        /// one direction value either way.
        /// </summary>
        public PairOrPlayerDirection DeclarerOrDeclaringSide
        {
            get 
            { 
                return Declarer == PlayerDirection.NotSet
                       ? DeclaringSide.ToPairOrPlayerDirection()
                       : Declarer.ToPairOrPlayerDirection(); 
            }
        }
        public virtual ContractTricksMade TricksMade { get; set; }
        public virtual Suit LeadSuit { get; set; }
        public virtual CardFlags LeadCard { get; set; }
        /// <summary>
        /// Needs both a suit and a card value; a lead with only one of them counts as absent.
        /// </summary>
        public bool HasLeadCard()
        {
            return LeadSuit != Suit.NotSet && LeadCard != CardFlags.Void;
        }
        public virtual bool IsVulnerable { get; set; }
        public virtual bool HasDefended { get; set; }

        /// <summary>
        /// Backing field with no public setter, so the artificial level can only change through
        /// SetArtificialResult.
        /// </summary>
        private ArtificialScoreType _artificialResultLevel;
        public virtual ArtificialScoreType ArtificialResultLevel
        {
            get
            {
                return _artificialResultLevel;
            }
        }
       
        /// <summary>
        /// Null means no explicit opponent level was given. InverseArtificialResult then derives
        /// one.
        /// </summary>
        private ArtificialScoreType? _opponentArtificialResultLevel;
        public virtual ArtificialScoreType? OpponentArtificialResultLevel
        {
            get { return _opponentArtificialResultLevel; }
        }
        /// <summary>
        /// Tricks available above the contract: for a level with integer value 4, 13 - 4 - 6 = 3.
        /// Null only when the level is NotSet.
        /// </summary>
        public virtual int? MaximumUptricks
        {
            get
            {
                return Level == ContractLevel.NotSet
                       ? default(int?) : 13 - (int)Level - 6;
            }
        }
        /// <summary>
        /// Tricks the declarer can go down, i.e. every trick required: level 4 needs 4 + 6 = 10, so
        /// down 10 is the maximum.
        /// </summary>
        public virtual int? MaximumDownTricks
        {
            get
            {
                return Level == ContractLevel.NotSet
                       ? default(int?) : (int)Level + 6;
            }
        }

        /// <summary>
        /// Recomputed on every read, unlike the cached point score.
        /// </summary>
        public virtual int? Result
        {
            get { return CalculateResult(); }
        }

        /// <summary>
        /// Lazily filled cache of the North-South score. Null until first read; after that the
        /// stored value is returned even if contract fields change. Clone copies the cached value
        /// along with the rest.
        /// </summary>
        private int? _northSouthPointScore;
        public int NorthSouthPointScore
        {
            get
            {
                if (!_northSouthPointScore.HasValue)
                {
                    // Delegates to the shared static calculator, asking for the North-South view.
                    _northSouthPointScore = PointScoreCalculator.GetScoreForDirection(this, PairDirection.NorthSouth);
                }
                return _northSouthPointScore.Value;
            }
        }

        public int EastWestPointScore
        {
            // Zero-sum view: East-West always gets the negated North-South score. For example,
            // +420 for North-South gives -420 here.
            get { return -1 * NorthSouthPointScore; }
        }

        #endregion

        #region Methods

        public void SetArtificialResult(ArtificialScoreType level, ArtificialScoreType? opponentLevel = null)
        {
            // The opponent level is kept as given, including null, so InverseArtificialResult can
            // tell an explicit opponent score from a derived one.
            _artificialResultLevel = level;
            _opponentArtificialResultLevel = opponentLevel;
            
            // Artificial scores have no contract, so denomination and stake are reset to NotSet to
            // keep them out of text and comparison.
            Level = ContractLevel.Artificial;
            Denomination = Denomination.NotSet;
            Stake = ContractStake.NotSet;
        }

        public ArtificialScoreType InverseArtificialResult()
        {
            // An explicitly stored opponent level wins over the mirrored default.
            if (_opponentArtificialResultLevel.HasValue)
            {
                return _opponentArtificialResultLevel.Value;
            }
            // Without an explicit opponent level, average-plus and average-minus mirror each
            // other. Any other level, such as plain average, is returned unchanged.
            switch (_artificialResultLevel)
            {
                case ArtificialScoreType.AverageMinus:
                    return ArtificialScoreType.AveragePlus;
                case ArtificialScoreType.AveragePlus:
                    return ArtificialScoreType.AverageMinus;
            }

            return _artificialResultLevel;
        }

        public void GraftPropertiesFrom(BridgeContract contract)
        {
            // A null source leaves this instance untouched instead of throwing.
            if (contract == null)
            {
                return;
            }
            if (contract.Level == ContractLevel.Artificial)
            {
                // Both the own and the opponent artificial levels are copied. The Denomination and
                // Stake assignments below then overwrite what SetArtificialResult reset.
                SetArtificialResult(contract.ArtificialResultLevel, contract.OpponentArtificialResultLevel);
            }
            else
            {
                // For non-artificial sources only the level is copied here. The remaining fields
                // are copied below in both cases.
                Level = contract.Level;
            }
            Declarer = contract.Declarer;
            DeclaringSide = contract.DeclaringSide;
            Denomination = contract.Denomination;
            HasDefended = contract.HasDefended;
            IsVulnerable = contract.IsVulnerable;
            LeadCard = contract.LeadCard;
            LeadSuit = contract.LeadSuit;
            Stake = contract.Stake;
            TricksMade = contract.TricksMade;
        }

        public string ResultText()
        {
            // Levels ordered after Seven are statuses, not contracts, so they have no result text.
            if (Level > ContractLevel.Seven)
            {
                return "";
            }

            // Tricks made equal to level plus six means exactly made: level 3 with 9 tricks gives
            // "=".
            if ((int)TricksMade == (int)Level + 6)
            {
                return "=";
            }

            // Otherwise the signed over/under count. For example, level 4 with 8 tricks gives 8 -
            // 6 - 4 = -2.
            return ((int)TricksMade - 6 - (int)Level).ToSignedString();
        }

        public bool IsMade()
        {
            // Both values are required; an unset level or trick count throws instead of guessing.
            if (Level == ContractLevel.NotSet
                || TricksMade == ContractTricksMade.NotSet)
            {
                throw new ArgumentException("Level and tricks made must be specified.");
            }
            // Made when at least level + 6 tricks were taken. For example, level 2 needs 8, and 8
            // or more returns true.
            return (int)TricksMade >= (int)Level + 6;
        }

        public bool IsSlam()
        {
            if (Level == ContractLevel.NotSet)
            {
                throw new ArgumentException("Level must be specified.");
            }
            // Compares by enum order, so any level ordered at or after Six counts.
            return Level >= ContractLevel.Six;
        }

        public bool IsSmallSlam()
        {
            if (Level == ContractLevel.NotSet)
            {
                throw new ArgumentException("Level must be specified.");
            }
            return Level == ContractLevel.Six;
        }

        public bool IsGrandSlam()
        {
            if (Level == ContractLevel.NotSet)
            {
                throw new ArgumentException("Level must be specified.");
            }
            return Level == ContractLevel.Seven;
        }

        public bool IsNatural
        {
            get
            {
                // True for the range from One through Pass in enum order, so a passed board is
                // natural even though it is not a contract.
                return Level >= ContractLevel.One
                       && Level <= ContractLevel.Pass;
            }
        }

        public bool IsContract
        {
            get
            {
                // A natural level other than Pass, i.e. an actual bid contract.
                return IsNatural
                       && Level != ContractLevel.Pass;
            }
        }

        public bool IsNotPlayed
        {
            get
            {
                return Level == ContractLevel.NotPlayed;
            }
        }

        public bool IsEmpty
        {
            get
            {
                return Level == ContractLevel.NotSet;
            }
        }

        public bool IsArtificial
        {
            get
            {
                return Level == ContractLevel.Artificial;
            }
        }

        public int UpTricks()
        {
            // Both level and tricks must be set before the difference is taken.
            if (Level == ContractLevel.NotSet)
            {
                throw new ArgumentException("Level must be specified.");
            }
            if (TricksMade == ContractTricksMade.NotSet)
            {
                throw new ArgumentException("Level must be specified.");
            }
            // Positive means overtricks, negative means undertricks. For example, level 5 with 12
            // tricks gives 12 - 5 - 6 = 1.
            return (int)TricksMade - (int)Level - 6;
        }

        public int DownTricks()
        {
            // Sign flip of UpTricks, so a contract two down returns 2. It throws in the same
            // cases.
            return -1 * UpTricks();
        }

        /// <summary>
        /// Sets TricksMade from a deviation relative to the contract: level 3 with deviantTricks -2
        /// stores 3 + 6 - 2 = 7 tricks.
        /// </summary>
        public void CalculateTotalTricks(int deviantTricks)
        {
            // Statuses and passed boards have no trick target, so they are left unchanged.
            if (IsContract == false)
            {
                return;
            }
            int newMadeValue = (int)Level + 6 + deviantTricks;
            // A total outside 0..13 is ignored silently and the previous TricksMade stays.
            if (newMadeValue > 13 || newMadeValue < 0)
            {
                return;
            }
            TricksMade = (ContractTricksMade)newMadeValue;
        }

        public int? CalculateResult()
        {
            // Status levels listed here have no trick result and yield null. Every other level
            // falls through to the trick arithmetic.
            switch (Level)
            {
                case ContractLevel.NotSet:
                case ContractLevel.Pass:
                case ContractLevel.NotPlayed:
                case ContractLevel.Artificial:
                case ContractLevel.UnKnown:
                    return null;
                default:
                    // A contract without a recorded trick count also yields null rather than a
                    // number.
                    if (TricksMade == ContractTricksMade.NotSet)
                    {
                        return null;
                    }

                    // Same formula as UpTricks. For example, level 2 with 7 tricks gives -1.
                    return (int)TricksMade - 6 - (int)Level;
            }
        }

        public string LeadCardDescription
        {
            get
            {
                // An empty contract has no lead, so no descriptor is consulted.
                if (IsEmpty)
                {
                    return string.Empty;
                }
                string cardDescription = CardFlagsDescriptor.Instance.GetDescription(LeadCard);
                // Suit text comes first, followed by the card text, each from its singleton
                // descriptor.
                return SuitDescriptor.Instance.GetDescription(LeadSuit) + cardDescription;
            }
        }

        public override string ToString()
        {
            // Status levels map straight to their resource text. Only real contracts reach the
            // compact format built below.
            if (Level == ContractLevel.Pass)
            {
                return Resources.ContractLevel_Pass;
            }
            if (Level == ContractLevel.NotSet)
            {
                return Resources.ContractLevel_Notset;
            }
            if (Level == ContractLevel.AbsentPair)
            {
                return Resources.ContractLevel_AbsentPair;
            }
            if (Level == ContractLevel.Artificial)
            {
                return Resources.ContractLevel_ArtificialScore;
            }
            if (Level == ContractLevel.NoOpponent)
            {
                return Resources.ContractLevel_NoOpponent;
            }
            if (Level == ContractLevel.NotPlayed)
            {
                return Resources.ContractLevel_NotPlayed;
            }
            if (Level == ContractLevel.NotScheduled)
            {
                return Resources.ContractLevel_NotScheduled;
            }
            if (Level == ContractLevel.ToBePlayed)
            {
                return Resources.ContractLevel_ToBePlayed;
            }
            if (Level == ContractLevel.Weighted)
            {
                return Resources.ContractLevel_Weighted;
            }
            if (Level == ContractLevel.UnKnown)
            {
                return Resources.ContractLevel_Unknown;
            }

            var representation = string.Empty;

            if (Level == ContractLevel.NotSet)
            {
                representation += "?";
            }
            else
            {
                // Compact layout: level digit, denomination letter padded to two characters, a
                // two-character stake mark, the result, then the declarer. For example, "4S x -1 "
                // is followed by the direction text.
                representation += Convert.ToInt32(Level).ToString();
            }

            DenominationLetterDescriptor denominationDescriptor = DenominationLetterDescriptor.Instance;
            representation += denominationDescriptor.GetDescription(Denomination).AlignLeftToLength(2);

            switch (Stake)
            {
                case ContractStake.NotSet:
                    representation += "? ";
                    break;
                case ContractStake.Doubled:
                    representation += "x ";
                    break;
                case ContractStake.Redoubled:
                    representation += "r ";
                    break;
                default:
                    representation += "  ";
                    break;
            }

            // Exactly made shows the short made text. Otherwise the signed difference is shown
            // with "+" added for overtricks; negative values carry their own minus sign.
            if ((int)TricksMade == (int)Level + 6)
            {
                representation += Resources.ContractMadeShortDescription + "  ";
            }
            else
            {
                int upOrDown = (int)TricksMade - 6 - (int)Level;
                representation += (upOrDown > 0 ? "+" : "") + upOrDown + " ";
            }

            // Falls back to the pair direction when no individual declarer is recorded, mirroring
            // DeclarerOrDeclaringSide.
            if (Declarer == PlayerDirection.NotSet)
            {
                representation = representation + CompactPairDirectionDescriptor.Instance.GetDescription(DeclaringSide);
            }
            else
            {
                representation = representation + CompactPlayerDirectionDescriptor.Instance.GetDescription(Declarer);
            }

            return representation;
        }

        /// <summary>
        /// Log-oriented variant of ToString. It has wider padding, writes "xx" for redoubled,
        /// spells out the declarer from resources and adds whether the pair played or defended.
        /// </summary>
        public string ToLogRegistration(string fallBackText = "")
        {
            if (Level == ContractLevel.Pass)
            {
                return Resources.ContractLevel_Pass;
            }
            if (Level == ContractLevel.NotSet)
            {
                // Only for an empty contract may the caller supply its own text. The NotSet
                // resource is used when the fallback is null or empty.
                return fallBackText.IsNullOrEmpty() == false
                       ? fallBackText
                       : Resources.ContractLevel_Notset;
            }
            if (Level == ContractLevel.AbsentPair)
            {
                return Resources.ContractLevel_AbsentPair;
            }
            if (Level == ContractLevel.Artificial)
            {
                // Artificial boards log both sides' percentages. For example, AveragePlus with
                // opponent AverageMinus gives "(60%-40%)". A null opponent level contributes an
                // empty string, giving "(60%-)".
                var text = "(";
                text += ArtifialScoretypeDescription(ArtificialResultLevel);
                text += "-";
                text += ArtifialScoretypeDescription(OpponentArtificialResultLevel);
                text += ")";
                return text;
            }
            if (Level == ContractLevel.NoOpponent)
            {
                return Resources.ContractLevel_NoOpponent;
            }
            if (Level == ContractLevel.NotPlayed)
            {
                return Resources.ContractLevel_NotPlayed;
            }
            if (Level == ContractLevel.NotScheduled)
            {
                return Resources.ContractLevel_NotScheduled;
            }
            if (Level == ContractLevel.ToBePlayed)
            {
                return Resources.ContractLevel_ToBePlayed;
            }
            if (Level == ContractLevel.Weighted)
            {
                return Resources.ContractLevel_Weighted;
            }
            if (Level == ContractLevel.UnKnown)
            {
                return Resources.ContractLevel_Unknown;
            }

            var representation = string.Empty;

            if (Level == ContractLevel.NotSet)
            {
                representation += "?";
            }
            else
            {
                representation += Convert.ToInt32(Level).ToString();
            }

            DenominationLetterDescriptor denominationDescriptor = DenominationLetterDescriptor.Instance;
            // Denomination padded to three characters, and the stake marks below are three
            // characters wide, so log columns line up.
            representation += denominationDescriptor.GetDescription(Denomination).AlignLeftToLength(3);

            switch (Stake)
            {
                case ContractStake.NotSet:
                    representation += "?  ";
                    break;
                case ContractStake.Doubled:
                    representation += "x  ";
                    break;
                case ContractStake.Redoubled:
                    representation += "xx ";
                    break;
                default:
                    representation += "   ";
                    break;
            }

            if ((int)TricksMade == (int)Level + 6)
            {
                representation += Resources.ContractMadeShortDescription + "  ";
            }
            else
            {
                int upOrDown = (int)TricksMade - 6 - (int)Level;
                if (upOrDown > 0)
                {
                    representation += "+" + upOrDown + " ";
                }
                else if (upOrDown < 0)
                {
                    representation += upOrDown + " ";
                }
                else
                {
                    representation += "= ";
                }
            }

            if (Declarer == PlayerDirection.NotSet)
            {
                // Unrecognised pair directions are still labelled through the unknown-side
                // resource. For an individual declarer, only the four compass seats append text.
                switch (DeclaringSide)
                {
                    case PairDirection.NorthSouth:
                        representation += Resources.ContractByNS;
                        break;
                    case PairDirection.EastWest:
                        representation += Resources.ContractByEW;
                        break;
                    default:
                        representation += Resources.ContractByUnknown;
                        break;
                }
            }
            else
            {
                switch (Declarer)
                {
                    case PlayerDirection.North:
                        representation += Resources.ContractByNorth;
                        break;
                    case PlayerDirection.East:
                        representation += Resources.ContractByEast;
                        break;
                    case PlayerDirection.South:
                        representation += Resources.ContractBySouth;
                        break;
                    case PlayerDirection.West:
                        representation += Resources.ContractByWest;
                        break;
                }
            }

            // HasDefended picks between the played and defended suffixes.
            if (HasDefended == false)
            {
                representation = representation + " (" + Resources.ContractPlayed + ")";
            }
            else
            {
                representation = representation + " (" + Resources.ContractDefended + ")";
            }

            return representation;
        }

        public string ArtifialScoretypeDescription(ArtificialScoreType? scoretype)
        {
            // Maps the three average levels to their percentage text. Null and any other level
            // give an empty string.
            if (scoretype.HasValue)
            {
                switch (scoretype.Value)
                {
                    case ArtificialScoreType.AveragePlus:
                        return "60%";
                    case ArtificialScoreType.AverageMinus:
                        return "40%";
                    case ArtificialScoreType.Average:
                        return "50%";
                }
            }
            return "";
        }

        /// <summary>
        /// Retrieve the score for both East-West and North-South from the perspective of a North-South resulting boardscore.
        /// </summary>
        public int GetNorthSouthScore()
        {
            // The calculator scores from the declaring side's point of view. East-West declarers
            // are negated so the value is always North-South oriented. For example, East-West
            // making 400 gives -400.
            int value = PointScoreCalculator.GetScoreForDeclaringSide(this);

            if (DeclaringSide == PairDirection.EastWest)
            {
                value *= -1;
            }

            return value;
        }

        /// <summary>
        /// Retrieve the score for both East-West and North-South from the perspective of an East-West resulting boardscore.
        /// </summary>
        public int GetEastWestScore()
        {
            // Zero-sum mirror of the North-South score, recomputed on each call rather than
            // cached.
            return -1 * GetNorthSouthScore();
        }

        public string GetDescription()
        {
            return GetDescription(false);                
        }

        public string GetAlignedDescription()
        {
            return GetDescription(true);
        }

        /// <summary>
        /// Declarer-first description used by GetDescription and GetAlignedDescription. Statuses
        /// return resource text; contracts become side, space, level, denomination, stake and
        /// result.
        /// </summary>
        public string GetDescription(bool doAlign)
        {
            if (Level == ContractLevel.Pass)
            {
                return Resources.ContractLevel_Pass;
            }
            if (Level == ContractLevel.NotSet)
            {
                return Resources.ContractLevel_Notset;
            }
            if (Level == ContractLevel.AbsentPair)
            {
                return Resources.ContractLevel_AbsentPair;
            }
            if (Level == ContractLevel.Artificial)
            {
                return Resources.ContractLevel_ArtificialScore;
            }
            if (Level == ContractLevel.NoOpponent)
            {
                return Resources.ContractLevel_NoOpponent;
            }
            if (Level == ContractLevel.NotPlayed)
            {
                return Resources.ContractLevel_NotPlayed;
            }
            if (Level == ContractLevel.NotScheduled)
            {
                return Resources.ContractLevel_NotScheduled;
            }
            if (Level == ContractLevel.ToBePlayed)
            {
                return Resources.ContractLevel_ToBePlayed;
            }
            if (Level == ContractLevel.Weighted)
            {
                return Resources.ContractLevel_Weighted;
            }
            if (Level == ContractLevel.UnKnown)
            {
                return Resources.ContractLevel_Unknown;
            }

            var representation = string.Empty;

            // Alignment only affects the declarer part. See GetDeclaringSideDescription.
            representation += GetDeclaringSideDescription(doAlign);
            representation += " "; 
            if (Level == ContractLevel.NotSet)
            {
                representation += "?";
            }
            else
            {
                representation += ((int)Level).ToString();
            }

            // Uses localized short suit texts. A denomination outside these five adds nothing.
            switch (Denomination)
            {
                case Denomination.Clubs:
                    representation += Resources.ClubsShortDescription;
                    break;
                case Denomination.Diamonds:
                    representation += Resources.DiamondsShortDescription;
                    break;
                case Denomination.Hearts:
                    representation += Resources.HeartsShortDescription;
                    break;
                case Denomination.Spades:
                    representation += Resources.SpadesShortDescription;
                    break;
                case Denomination.NoTrump:
                    representation += Resources.NoTrumpShortDescription;
                    break;
            }

            switch (Stake)
            {
                case ContractStake.NotSet:
                    representation += "? ";
                    break;
                case ContractStake.Doubled:
                    representation += "x ";
                    break;
                case ContractStake.Redoubled:
                    representation += "r ";
                    break;
                default:
                    representation += "  ";
                    break;
            }

            representation += GetResultDescription();

            return representation;
        }

        public string GetDeclaringSideDescription(bool doAlign)
        {
            // The pair direction is returned whether or not alignment is requested. Only an
            // individual declarer is affected by doAlign.
            if (Declarer == PlayerDirection.NotSet)
            {
                return CompactPairDirectionDescriptor.Instance.GetDescription(DeclaringSide);
            }

            var directionDescriptor = CompactPlayerDirectionDescriptor.Instance; 
            // With alignment, the player letter is replaced by a single space.
            var description = doAlign ? " "
                              : directionDescriptor.GetDescription(Declarer);

            // A null descriptor text becomes an empty string so concatenation never adds "null"
            // text.
            return description ?? "";
        }

        public string GetResultDescription()
        {
            // Convert.ToInt32 on the enums gives the same numbers as the casts used elsewhere.
            // Equality to level + 6 means made exactly, shown with a leading space to keep width.
            if (Convert.ToInt32(TricksMade) == Convert.ToInt32(Level) + 6)
            {
                return " " + Resources.ContractMadeShortDescription;
            }

            var result = Convert.ToInt32(TricksMade) - 6 - Convert.ToInt32(Level);

            // Differences below -13 cannot come from a real 0..13 trick count, so they produce no
            // text.
            return result >= -13
                   ? result.ToSignedString()
                   : string.Empty;
        }

        #endregion

        #region Overriden methods

        public virtual BridgeContract Clone()
        {
            // A shallow copy is enough because every field is a value type or nullable. The copy
            // carries the cached point score and both artificial levels.
            return (BridgeContract)MemberwiseClone();
        }

        public override int GetHashCode()
        {
            // Sums the enum values of fields that Equals also compares, so equal contracts always
            // hash alike. Different contracts can still collide when their sums match.
            return 23 + Convert.ToInt32(Declarer) + Convert.ToInt32(DeclaringSide) + Convert.ToInt32(Denomination) + Convert.ToInt32(LeadCard) +
                   Convert.ToInt32(LeadSuit) + Convert.ToInt32(Level) + Convert.ToInt32(Stake) + Convert.ToInt32(TricksMade);
        }

        public override bool Equals(object obj)
        {
            // Non-contract objects and null become null through the as-cast, and the typed
            // overload then returns false.
            return Equals(obj as BridgeContract);
        }

        public bool Equals(BridgeContract other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            return Declarer == other.Declarer
                   && DeclaringSide == other.DeclaringSide
                   && Denomination == other.Denomination
                   && LeadCard == other.LeadCard
                   && LeadSuit == other.LeadSuit
                   && Level == other.Level
                   && ArtificialResultLevel == other.ArtificialResultLevel
                   && OpponentArtificialResultLevel == other.OpponentArtificialResultLevel
                   && Stake == other.Stake
                   && TricksMade == other.TricksMade;
        }

        public static bool operator ==(BridgeContract left, BridgeContract right)
        {
            // Reference check first, so two nulls are equal and the same instance short-circuits.
            if (ReferenceEquals(left, right))
            {
                return true;
            }
            // A null left with a non-null right is unequal. Otherwise the typed Equals handles a
            // null right.
            if (ReferenceEquals(left, null))
            {
                return false;
            }
            return left.Equals(right);
        }

        public static bool operator !=(BridgeContract left, BridgeContract right)
        {
            if (ReferenceEquals(left, right))
            {
                return false;
            }
            // This uses the overloaded ==, which returns true only for null here because left and
            // right were already shown to be different references.
            if (left == null)
            {
                return true;
            }
            return !left.Equals(right);
        }

        public int CompareTo(object obj)
        {
            // Comparison requires a contract. Both null and non-contract objects throw instead of
            // being ordered.
            if (obj == null)
            {
                throw new ArgumentNullException("obj");
            }
            var other = obj as BridgeContract;
            if (other == null)
            {
                throw new ArgumentNullException();
            }
            return CompareTo(other);
        }

        public int CompareTo(BridgeContract other)
        {
            if (other == null)
            {
                throw new ArgumentNullException("other");
            }
            // Orders by level, then denomination, then tricks made. Contracts differing only in
            // stake, declarer or lead compare as 0 while Equals reports them unequal.
            int comp = Level.CompareTo(other.Level);
            if (comp != 0)
            {
                return comp;
            }
            comp = Denomination.CompareTo(other.Denomination);
            if (comp != 0)
            {
                return comp;
            }
            comp = TricksMade.CompareTo(other.TricksMade);
            return comp;
        }

        public static bool operator <(BridgeContract left, BridgeContract right)
        {
            // The relational operators reject nulls instead of ordering them first, unlike == and
            // !=.
            if (left == null)
            {
                throw new ArgumentNullException("left");
            }
            if (right == null)
            {
                throw new ArgumentNullException("right");
            }
            return left.CompareTo(right) < 0;
        }

        /// <summary>
        /// Same null rules as &lt;, with a strictly greater result from CompareTo.
        /// </summary>
        public static bool operator >(BridgeContract left, BridgeContract right)
        {
            if (left == null)
            {
                throw new ArgumentNullException("left");
            }
            if (right == null)
            {
                throw new ArgumentNullException("right");
            }
            return left.CompareTo(right) > 0;
        }

        /// <summary>
        /// Returns true also when CompareTo finds the sort keys equal, even if Equals would not.
        /// </summary>
        public static bool operator <=(BridgeContract left, BridgeContract right)
        {
            if (left == null)
            {
                throw new ArgumentNullException("left");
            }
            if (right == null)
            {
                throw new ArgumentNullException("right");
            }
            return left.CompareTo(right) <= 0;
        }

        /// <summary>
        /// Mirror of &lt;=, with the same null checks and the same tie behaviour.
        /// </summary>
        public static bool operator >=(BridgeContract left, BridgeContract right)
        {
            if (left == null)
            {
                throw new ArgumentNullException("left");
            }
            if (right == null)
            {
                throw new ArgumentNullException("right");
            }
            return left.CompareTo(right) >= 0;
        }

        #endregion

    }
}
