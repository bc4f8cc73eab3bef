/*
 * Decodes the event list reply. Read takes a big-endian 16-bit count, then for each event a
 * ReadString8 GUID, a ReadString8 name and an eight-byte big-endian Unix timestamp in seconds. It
 * builds one SessionModel per event and appends it to EventList.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetEventsResponse : DataPayload
    {
        #region Properties
        public short NumberOfEvents { get; set; }

        public List<SessionModel> EventList { get; set; }

        #endregion Properties

        public GetEventsResponse()
        {
            EventList = new List<SessionModel>();
        }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // A count of zero or below leaves EventList empty.
            NumberOfEvents = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfEvents; i > 0; i--)
            {
                string eventGuid = inputStream.ReadString8();
                string eventName = inputStream.ReadString8();
                // Seconds since the Unix epoch become this machine's local time; for example, 3600
                // becomes one hour past the epoch, shifted by the local UTC offset.
                DateTime eventDate = DateTimeOffset.FromUnixTimeSeconds(
                    BigEndian.GetInt64(inputStream.ReadBytes(8))
                    ).LocalDateTime;
                EventList.Add(new SessionModel(eventGuid, eventName)
                {
                    EventDate = eventDate,
                });
            }
        }
    }
}
