/*
 * Abstract base for hand-record queue items, which target a board either at a table seat or at a
 * whole scoring group. Both constructors pass Irrelevant as the round.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public abstract class HandrecordBoardEventQueueItem : BoardEventQueueItem
    {
        protected HandrecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, int boardNumber, DateTime? timeStamp = null) : base(eventGuid, id, source, sectionLetters, tableNumber, direction, Irrelevant, boardNumber, timeStamp)
        {
        }
        /// <summary>
        /// Scoring-group form: the section is null, the table is 0 and the direction is North, all
        /// as placeholders. Only this path sets ScoringGroupId, which is what makes
        /// IsDefinedByScoringGroup true.
        /// </summary>
        protected HandrecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, int scoringGroupId, int boardNumber, DateTime? timeStamp = null) : base(eventGuid, id, source, null, 0, B3I_Direction.North, Irrelevant, boardNumber, timeStamp)
        {
            ScoringGroupId = scoringGroupId;
        }

        public int? ScoringGroupId { get; }
        public BridgeHandrecord HandRecord { get; protected set; }
        public bool IsDefinedByScoringGroup => ScoringGroupId.HasValue;
    }
}
