/*
 * Queue item for a CallTD event from a table seat. It holds the round, a connected flag and a
 * TDCallStatus that stays settable after construction. Its time stamp is the local time at
 * creation, and its Remarks are empty and ignore writes.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class CallTDEventQueueItem : EventQueueItem
    {
        public CallTDEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, int roundNumber, bool connected) : base(eventGuid, id, source, sectionLetters, tableNumber, direction)
        {
            RoundNumber = roundNumber;
            Connected = connected;
            TimeStamp = DateTime.Now;
        }


        public int RoundNumber { get; protected set; }
        public bool Connected { get; protected set; }

        public TDCallStatus TDCallStatus { get; set; }

        public override EventQueueItemType Type => EventQueueItemType.CallTD;

        public override string Remarks { get => ""; set { } }

    }
}
