/*
 * Queue item asking for a stored board result to be erased, identified by table, seat, round and
 * board.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class DeleteBoardResultEventQueueItem : BoardEventQueueItem
    {

        /// <summary>
        /// Copies the location from a BoardResultModel, using its declarer direction as the item's
        /// direction and keeping the model's time stamp.
        /// </summary>
        public DeleteBoardResultEventQueueItem(BoardResultModel model, string eventGuid, int id, B3I_Source source)
            : this(eventGuid, id, source, model.SectionLetterId, model.TableNumberId, model.DeclarerDirection, model.RoundId, model.BoardId, model.TimeStamp)
        {
        }

        public DeleteBoardResultEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLeters, int tableNumber, B3I_Direction direction, int roundNumber, int boardNumber, DateTime? timeStamp = null) : base(eventGuid, id, source, sectionLeters, tableNumber, direction, roundNumber, boardNumber, timeStamp)
        {
        }

        public override EventQueueItemType Type => EventQueueItemType.DeleteBoardResult;


        /// <summary>
        /// Remarks is fixed text, and assignments to it are ignored.
        /// </summary>
        public override string Remarks { get => "Result erased"; set { } }


        /// <summary>
        /// The table is left-aligned in five characters, and round and board in two. For example,
        /// section A, table 3, round 2, board 14 gives "T: A3     R: 2  B: 14".
        /// </summary>
        public override string ToString()
        {
            return $"T: {SectionLetters}{TableNumber,-5} R: {RoundNumber,-2} B: {BoardNumber,-2}";
        }
    }
}
