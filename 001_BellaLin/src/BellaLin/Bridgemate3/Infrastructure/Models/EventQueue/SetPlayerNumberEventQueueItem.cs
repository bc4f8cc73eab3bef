/*
 * Queue item that assigns only a player number, with no name, to a seat in a round. A second
 * constructor copies every field, Id included, from any player-data item, so a SetPlayerData item
 * can be turned back into a number-only one.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class SetPlayerNumberEventQueueItem : SetPlayerDataBaseEventQueueItem
    {
        public SetPlayerNumberEventQueueItem(string sessionGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction bridgemateDirection, int roundNumber, B3I_Moment moment, string? playerNumber, B3I_Direction position)
            : base(sessionGuid, id, source, sectionLetters, tableNumber, bridgemateDirection, roundNumber, moment, playerNumber, position)
        {
            // The setter trims the value and maps null to an empty string, so a null playerNumber
            // reads as "".
            PlayerNumber = playerNumber;
        }
        public SetPlayerNumberEventQueueItem(SetPlayerDataBaseEventQueueItem setPlayerDataBaseEventQueueItem) : this(setPlayerDataBaseEventQueueItem.SessionGuid, setPlayerDataBaseEventQueueItem.Id, setPlayerDataBaseEventQueueItem.Source, setPlayerDataBaseEventQueueItem.SectionLetters, setPlayerDataBaseEventQueueItem.TableNumber, setPlayerDataBaseEventQueueItem.BridgemateDirection, setPlayerDataBaseEventQueueItem.RoundNumber, setPlayerDataBaseEventQueueItem.Moment, setPlayerDataBaseEventQueueItem.PlayerNumber, setPlayerDataBaseEventQueueItem.Position)
        {
        }

        public override EventQueueItemType Type => EventQueueItemType.SetPlayerNumber;

        public override string Remarks { get => ""; set { } }

        public override string ToString()
        {
            // Same layout as the player-data item: table and position padded to five, round to
            // two, and the quoted number to twelve.
            return $"T: {SectionLetters}{TableNumber,-5}-{Position,-5} R:{RoundNumber,-2} ID: '{PlayerNumber,-12}'";
        }
    }
}
