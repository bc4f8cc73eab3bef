/*
 * Queue item for a Bridgemate disconnecting from a table seat. It adds only its Disconnect type
 * and empty Remarks, which ignore writes, to the base connection item.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class DisconnectEventQueueItem : ConnectionEventQueueItem
    {
        public DisconnectEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, string macAddress) : base(eventGuid, id, source, sectionLetters, tableNumber, direction, macAddress)
        {
        }

        public override EventQueueItemType Type => EventQueueItemType.Disconnect;

        public override string Remarks { get => ""; set { } }

    }
}
