/*
 * Carries a snapshot of the current Wi-Fi connection: its state flags and network identifiers as
 * strings.
 */
using System;

namespace BellaLin.Bridgemate3.Infrastructure.ValueTypes
{
    public class CurrentWifiNetworkInfo
    {
        /// <summary>
        /// Every string starts empty rather than null, so readers can use them without null checks.
        /// </summary>
        public CurrentWifiNetworkInfo()
        {
            SSID = string.Empty;
            BSSID = string.Empty;
            IpAddress = string.Empty;
            Gateway = string.Empty;
            MacAddress = string.Empty;
            NetMask = string.Empty;
        }
        /// <summary>
        /// Combined states are unions of bits: ConnectedNotEncrypted is 3 and ConnectedEncrypted is
        /// 7, so a Connected flag check holds for both.
        /// </summary>
        [Flags]
        public enum WifiNetworkState
        {
            OffOrUnknown = 0,
            OnNotConnected = 1,
            Connected = 2,
            Encrypted = 4,
            ConnectedNotEncrypted = OnNotConnected | Connected,
            ConnectedEncrypted = OnNotConnected | Connected | Encrypted
        }

        public WifiNetworkState State { get; set; }
        public string SSID { get; set; }
        public string MacAddress { get; set; }
        public string BSSID { get; set; }
        public string IpAddress { get; set; }

        public string NetMask { get; set; }

        public string Gateway { get; set; }
    }
}
