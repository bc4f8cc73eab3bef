/*
 * Abstract base of every queue item. It holds the session guid, queue id, source and table
 * location, while subclasses supply Type and Remarks. Items are ordered by Id through CompareTo.
 * Clone makes a shallow copy that can be moved to another section, table or seat.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public abstract class EventQueueItem : IComparable<EventQueueItem>
    {
        public abstract EventQueueItemType Type { get; }
        public abstract string Remarks { get; set; }

        /// <summary>
        /// TimeStamp is not assigned here, so it stays default(DateTime) unless a subclass sets it.
        /// </summary>
        protected EventQueueItem(string sessionGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction bridgemateDirection)
        {
            SessionGuid = sessionGuid;
            Id = id;
            SectionLetters = sectionLetters;
            TableNumber = tableNumber;
            BridgemateDirection = bridgemateDirection;
            Source = source;
        }

        public string SessionGuid { get; set; }
        public int Id { get; set; }
        public B3I_Source Source { get; }
        public string SectionLetters { get; protected set; }
        public int TableNumber { get; protected set; }
        public virtual B3I_Direction BridgemateDirection { get; protected set; }
        public DateTime TimeStamp { get; protected set; }

        /// <summary>
        /// MemberwiseClone copies fields shallowly, so reference members such as a contract or a
        /// hand record are shared with the original. Null arguments keep the original values.
        /// </summary>
        public EventQueueItem Clone(string? sectionLetters = null, int? tableNumber = null, B3I_Direction? bridgemateDirection = null)
        {
            var clone = (EventQueueItem)MemberwiseClone();

            if (sectionLetters != null)
            {
                clone.SectionLetters = sectionLetters;
            }

            clone.TableNumber = tableNumber ?? TableNumber;
            clone.BridgemateDirection = bridgemateDirection ?? BridgemateDirection;

            return clone;
        }


        public override string ToString()
        {
            return $"id:{Id}, type: {Type}";
        }


        public int CompareTo(EventQueueItem? other)
        {
            // A null other sorts before this item.
            if (other is null) return this is null ? 0 : 1;

            // Ordering uses only Id, so two items with the same Id compare equal whatever their
            // type.
            return Id.CompareTo(other.Id);
        }
    }
}
