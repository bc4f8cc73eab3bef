/*
 * Queue item that sets a player's number and name for a seat in a round. It can be built from a
 * SetPlayerNumber item plus a name, from a ParticipationModel, or from every field directly. Both
 * names pass through ToNonNullable. FullName joins the names, and ToString shows the seat and the
 * number.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class SetPlayerDataEventQueueItem : SetPlayerDataBaseEventQueueItem
    {
        /// <summary>
        /// Copies every field of the number item, including its Id and session guid, so the new
        /// item sorts equal to it.
        /// </summary>
        public SetPlayerDataEventQueueItem(SetPlayerNumberEventQueueItem setPlayerNumberEventQueueItem, string firstName, string lastName) : this(setPlayerNumberEventQueueItem.SessionGuid, setPlayerNumberEventQueueItem.Id, setPlayerNumberEventQueueItem.Source, setPlayerNumberEventQueueItem.SectionLetters, setPlayerNumberEventQueueItem.TableNumber, setPlayerNumberEventQueueItem.BridgemateDirection, setPlayerNumberEventQueueItem.RoundNumber, setPlayerNumberEventQueueItem.Moment, setPlayerNumberEventQueueItem.PlayerNumber, setPlayerNumberEventQueueItem.Position, firstName, lastName)
        {
        }

        public SetPlayerDataEventQueueItem(string sessionGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction bridgemateDirection, int roundNumber, B3I_Moment moment, string playerNumber, B3I_Direction position, string firstName, string lastName) : base(sessionGuid, id, source, sectionLetters, tableNumber, bridgemateDirection, roundNumber, moment, playerNumber, position)
        {
            FirstName = firstName.ToNonNullable();
            LastName = lastName.ToNonNullable();
        }

        /// <summary>
        /// The Bridgemate direction is fixed to North, and the seat comes from the participation's
        /// Position.
        /// </summary>
        public SetPlayerDataEventQueueItem(string eventGuid, int id, B3I_Source source, ParticipationModel participation) : this(eventGuid, id, source, participation.SectionLetterId, participation.TableNumberId, B3I_Direction.North, participation.RoundId, participation.Moment, participation.PlayerNumberId, participation.Position, participation.PlayerFirstName, participation.PlayerLastName)
        {

        }
        public string FirstName { get; set; }
        public string LastName { get; set; }

        public override EventQueueItemType Type => EventQueueItemType.SetPlayerData;

        public override string Remarks { get => ""; set { } }
        /// <summary>
        /// Builds a separate item from the arguments alone, not from this instance. The player
        /// number is empty, the Bridgemate direction is North, and position is used as the seat.
        /// </summary>
        public SetPlayerDataEventQueueItem NewItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction position, int roundNumber, B3I_Moment moment, string firstName, string lastName)
        {
            var playerNumber = "";

            return new SetPlayerDataEventQueueItem(eventGuid, id, source, sectionLetters, tableNumber, B3I_Direction.North, roundNumber, moment, playerNumber, position, firstName, lastName);
        }

        /// <summary>
        /// Joins the first and last name with a single space through Concatenate.
        /// </summary>
        public string FullName()
        {
            return new[] { FirstName, LastName }.Concatenate(" ");
        }

        public override string ToString()
        {
            // The table and position are padded to five characters and the round to two, followed
            // by the quoted number padded to twelve.
            return $"T: {SectionLetters}{TableNumber,-5}-{Position,-5} R:{RoundNumber,-2} ID: '{PlayerNumber,-12}'";
        }

        public enum UpdateState
        {
            NotSet = 0,
            New,
            Updated
        }
    }
}
