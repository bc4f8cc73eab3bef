/*
 * Queue item for a Bridgemate connecting at a table seat. It carries the device MAC address from
 * the base, plus a flags option and a connection mode. Remarks are always empty and ignore writes.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    public class ConnectEventQueueItem : ConnectionEventQueueItem
    {
        /// <summary>
        /// Force is 1 and Erase is 4, so setting both gives 5. ForceConnect and
        /// EraseOtherBridgemateResult are aliases for the same bits, so they test identically with
        /// HasFlag.
        /// </summary>
        [Flags]
        public enum ConnectOption
        {
            None = 0,
            Force = 1,
            Erase = 4,
            ForceConnect = Force,
            EraseOtherBridgemateResult = Erase
        }

        public ConnectEventQueueItem(string eventGuid, int id, B3I_Source source, string sectionLetters, int tableNumber, B3I_Direction direction, ConnectOption option, BridgemateModel.ConnectionMode mode, string macAddress) : base(eventGuid, id, source, sectionLetters, tableNumber, direction, macAddress)
        {
            Option = option;
            ConnectionMode = mode;
        }

        public ConnectOption Option { get; protected set; }
        public BridgemateModel.ConnectionMode ConnectionMode { get; protected set; }

        public override EventQueueItemType Type => EventQueueItemType.Connect;

        public override string Remarks { get => ""; set { } }

    }
}
