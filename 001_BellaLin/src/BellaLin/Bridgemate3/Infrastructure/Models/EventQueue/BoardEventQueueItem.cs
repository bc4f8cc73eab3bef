/*
 * Abstract queue item for an event tied to one board in one round. It adds round and board numbers
 * to the base item's table and seat data.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public abstract class BoardEventQueueItem : EventQueueItem
    {
        /// <summary>
        /// Round number passed by items that have no round, such as hand-record items.
        /// </summary>
        public const byte Irrelevant = 0;

        protected BoardEventQueueItem(string sessionGuid, int id, B3I_Source source, string sectionLeters, int tableNumber, B3I_Direction direction, int roundNumber, int boardNumber, DateTime? timeStamp = null) : base(sessionGuid, id, source, sectionLeters, tableNumber, direction)
        {
            RoundNumber = roundNumber;
            BoardNumber = boardNumber;
            // A missing time stamp falls back to the local time at construction.
            TimeStamp = timeStamp ?? DateTime.Now;
        }

        public int RoundNumber { get; protected set; }
        public int BoardNumber { get; protected set; }
    }
}
