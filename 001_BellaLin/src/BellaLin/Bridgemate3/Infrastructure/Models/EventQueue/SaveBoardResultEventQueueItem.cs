/*
 * Queue item carrying a played board result: the contract, the table and round location, optional
 * pair and player numbers, and flags for switched, intermediate and backup scores. It derives the
 * declarer direction from the contract and picks the declaring pair from the pair numbers. It
 * builds readable Remarks from the switched flag and the state of the contract.
 */
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class SaveBoardResultEventQueueItem : BoardEventQueueItem
    {
        /// <summary>
        /// A public field, unlike the other members. The constructor sets it, with None as the
        /// default argument.
        /// </summary>
        public SuspicionLevel SuspicionLevel;
        public SaveBoardResultEventQueueItem(string sessionGuid, int id, B3I_Source source, string sectionLeters, int tableNumber, B3I_Direction direction, int roundNumber, int boardNumber, BridgeContract contract, bool isSwitched = false, bool isIntermediate = false, int? pairNS = null, int? pairEW = null, int? north = null, int? east = null, int? south = null, int? west = null, DateTime? timeStamp = null, bool isBackupScore = false, SuspicionLevel suspicionLevel = SuspicionLevel.None) : base(sessionGuid, id, source, sectionLeters, tableNumber, direction, roundNumber, boardNumber, timeStamp)
        {
            IsSwitched = isSwitched;
            IsIntermediate = isIntermediate;
            // A null contract throws at once, because DeclarerDirection, DeclaringPair, Remarks
            // and ToString all read it.
            Contract = contract ?? throw new ArgumentNullException(nameof(contract));
            PairNS = pairNS;
            PairEW = pairEW;
            North = north;
            East = east;
            South = south;
            West = west;
            IsBackupScore = isBackupScore;
            SuspicionLevel = suspicionLevel;
        }

        public BridgeContract Contract { get; protected set; }
        public bool IsBackupScore { get; }
        public bool IsSwitched { get; }
        public bool IsIntermediate { get; }
        public int? PairNS { get; set; }
        public int? PairEW { get; set; }
        public int? North { get; set; }
        public int? East { get; set; }
        public int? South { get; set; }
        public int? West { get; set; }

        /// <summary>
        /// Converts the contract's declarer to the infrastructure direction enum on every read.
        /// </summary>
        public B3I_Direction DeclarerDirection => Contract.Declarer.ConvertToInfrastructure();
        /// <summary>
        /// A declarer in North or South normally means pair NS declared, and IsSwitched swaps the
        /// sides. For example, with declarer East, PairNS 3 and PairEW 7, the result is 7 when not
        /// switched and 3 when switched. A missing pair number yields 0.
        /// </summary>
        public int DeclaringPair
        {
            get
            {
                if (!IsSwitched)
                {
                    if (DeclarerDirection == B3I_Direction.North || DeclarerDirection == B3I_Direction.South)
                    {
                        return PairNS ?? 0;
                    }
                    else
                    {
                        return PairEW ?? 0;
                    }
                }
                if (DeclarerDirection == B3I_Direction.North || DeclarerDirection == B3I_Direction.South)
                {
                    return PairEW ?? 0;
                }
                else
                {
                    return PairNS ?? 0;
                }
            }
        }

        /// <summary>
        /// Counts as individual when both the South and West player numbers are present; North and
        /// East are not checked.
        /// </summary>
        public bool IsIndividual => South.HasValue && West.HasValue;

        /// <summary>
        /// The text is rebuilt on each read, and the setter ignores assignments. Each part ends
        /// with a space, so a switched, unplayed result gives "Wrong direction Not played ".
        /// </summary>
        public override string Remarks
        {
            get
            {
                var remarks = "";

                if (IsSwitched)
                {
                    remarks += "Wrong direction ";
                }
                if (Contract.IsNotPlayed)
                {
                    remarks += "Not played ";
                }
                if (Contract.IsArtificial)
                {
                    // Artificial results show their own level and the opponents' level, joined by
                    // a dash.
                    remarks += Contract.ArtifialScoretypeDescription(Contract.ArtificialResultLevel) + "-" + Contract.ArtifialScoretypeDescription(Contract.OpponentArtificialResultLevel) + " ";
                }
                return remarks;
            }
            set { }
        }

        public override EventQueueItemType Type => EventQueueItemType.SaveBoardResult;


        /// <summary>
        /// Same layout as the delete-result item, followed by the text of the contract.
        /// </summary>
        public override string ToString()
        {
            return $"T: {SectionLetters}{TableNumber,-5} R: {RoundNumber,-2} B: {BoardNumber,-2}; {Contract}";
        }
    }
}
