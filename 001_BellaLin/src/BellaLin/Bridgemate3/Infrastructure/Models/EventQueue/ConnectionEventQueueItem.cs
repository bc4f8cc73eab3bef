/*
 * Abstract base for the connect and disconnect queue items. It adds the device's MAC address,
 * stored exactly as given, to the base item's table and seat data.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using static BellaLin.Bridgemate3.Infrastructure.Models.BridgemateModel;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public abstract class ConnectionEventQueueItem : EventQueueItem
    {

        public ConnectionEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, string macAddress) : base(eventGuid, id, source, sectionLetters, tableNumber, direction)
        {
            MacAddress = macAddress;
        }

        public string MacAddress { get; protected set; }
    }
}
