/*
 * Queue item that sets a board's hand record, either at a table seat or for a scoring group. Both
 * constructors store the given hand record, unchecked, in the property owned by the base class.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class SetHandRecordBoardEventQueueItem : HandrecordBoardEventQueueItem
    {

        public SetHandRecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, int boardNumber, BridgeHandrecord handrecord)
            : base(eventGuid, id, source, sectionLetters, tableNumber, direction, boardNumber)
        {
            this.HandRecord = handrecord;
        }
        /// <summary>
        /// Scoring-group form: the base uses placeholder table data, and IsDefinedByScoringGroup is
        /// true.
        /// </summary>
        public SetHandRecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, int scoringGroupId, int boardNumber, BridgeHandrecord handrecord)
            : base(eventGuid, id, source, scoringGroupId, boardNumber)
        {
            this.HandRecord = handrecord;
        }

        public override EventQueueItemType Type => EventQueueItemType.SetHandrecord;


        public override string Remarks { get => ""; set { } }
    }
}
