/*
 * Abstract base for queue items that assign a player to a seat in a round. It holds the player
 * number, seat position, round, moment and a correction scope that stays settable.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public abstract class SetPlayerDataBaseEventQueueItem : EventQueueItem
    {
        private string _playerNumber;
        public SetPlayerDataBaseEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction bridgemateDirection, int roundNumber, B3I_Moment moment, string playerNumber, B3I_Direction position) : base(eventGuid, id, source, sectionLetters, tableNumber, bridgemateDirection)
        {
            RoundNumber = roundNumber;
            // A NotSet moment is stored as DuringPlay, so items built with NotSet read as
            // DuringPlay.
            Moment = moment == B3I_Moment.NotSet ? B3I_Moment.DuringPlay : moment;
            PlayerNumber = playerNumber;
            Position = position;
        }

        public string PlayerNumber
        {
            get => _playerNumber;
            // Null becomes an empty string and surrounding whitespace is removed, so " 123 " is
            // stored as "123".
            set
            {
                _playerNumber = (value ?? "").Trim();
            }
        }
        public B3I_Direction Position { get; protected set; }
        public int RoundNumber { get; protected set; }
        public B3I_Moment Moment { get; protected set; }
        /// <summary>
        /// Evaluated on every read against the trimmed player number.
        /// </summary>
        public bool HasGeneratedKey => PlayerNumberRules.IsSeatGenerated(PlayerNumber);
        public PlayerCorrectionScope Scope { get; set; }
    }
}
