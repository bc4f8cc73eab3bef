/*
 * Queue item for swapping the players on one scoring side of a table in a round, stamped with the
 * local time at creation. ScoringSide, SubsequentOnly and the two new player ids stay settable
 * after construction. The new ids start as null, because the constructor does not set them.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class SwapPlayersEventQueueItem : EventQueueItem
    {

        public SwapPlayersEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction bridgemateDirection, int roundNumber, B3I_Moment moment, B3I_ScoringSide scoringSide, bool subsequentOnly) : base(eventGuid, id, source, sectionLetters, tableNumber, bridgemateDirection)
        {
            RoundNumber = roundNumber;
            Moment = moment;
            ScoringSide = scoringSide;
            SubsequentOnly = subsequentOnly;
            TimeStamp = DateTime.Now;
        }


        public int RoundNumber { get; protected set; }
        public B3I_Moment Moment { get; protected set; }
        public B3I_ScoringSide ScoringSide { get; set; }
        public bool SubsequentOnly { get; set; }
        public string? NewNorthOrEastPlayerId { get; set; }
        public string? NewSouthOrWestPlayerId { get; set; }

        public override EventQueueItemType Type => EventQueueItemType.SwapPlayers;

        public override string Remarks { get => ""; set { } }

        /// <summary>
        /// The table is padded to five characters and the round to two, followed by the enum name
        /// of the scoring side.
        /// </summary>
        public override string ToString()
        {
            return $"T: {SectionLetters}{TableNumber,-5} R: {RoundNumber,-2}: {ScoringSide}";
        }
    }
}
