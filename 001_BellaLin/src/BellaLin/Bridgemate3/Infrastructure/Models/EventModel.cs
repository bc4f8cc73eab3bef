/*
 * Describes an event by its guid key, date and sessions, with a name that falls back to the
 * session names.
 */
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class EventModel : Model
    {
        public static readonly DateTime MinEventDate = new DateTime(2000, 6, 21);
        private string? _eventName;

        public EventModel()
        {
            Sessions = new SessionListModel();
        }

        public string? EventGuid { get; set; }
        
        public string EventName
        {
            // With no name set and sessions "Evening" and "Afternoon", this returns "Afternoon,
            // Evening".
            get => _eventName.IsNullOrEmpty() ? string.Join(", ", Sessions.OrderBy(ses => ses.Name).Select(ses => ses.Name)) : _eventName;
            set => _eventName = value;
        }
        
        public DateTime EventDate { get; set; }
        public SessionListModel Sessions { get; set; }
        public override object? Key => EventGuid;
    }
}
