/*
 * Queue item asking for a board's hand record to be removed, aimed either at a table seat or at a
 * scoring group. The base sets the round to the Irrelevant placeholder, and HandRecord stays
 * unset.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class DeleteHandRecordBoardEventQueueItem : HandrecordBoardEventQueueItem
    {

        public DeleteHandRecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, int boardNumber)
            : base(eventGuid, id, source, sectionLetters, tableNumber, direction, boardNumber)
        {
        }
        /// <summary>
        /// Scoring-group form: the base fills the table data with placeholders, and
        /// IsDefinedByScoringGroup becomes true.
        /// </summary>
        public DeleteHandRecordBoardEventQueueItem(string eventGuid, int id, B3I_Source source, int scoringGroupId, int boardNumber)
            : base(eventGuid, id, source, scoringGroupId, boardNumber)
        {
        }

        public override EventQueueItemType Type => EventQueueItemType.DeleteHandrecord;


        public override string Remarks { get => ""; set { } }
    }
}
