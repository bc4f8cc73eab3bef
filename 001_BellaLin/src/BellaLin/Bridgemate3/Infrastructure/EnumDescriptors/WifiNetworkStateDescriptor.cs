/*
 * Maps each WifiNetworkState value to a fixed English label, using the same lazily created single
 * Instance and FillDescriptions pattern as the other descriptors.
 */
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Framework.Net5.Extensions;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.CurrentWifiNetworkInfo;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class WifiNetworkStateDescriptor : EnumDescriptor<WifiNetworkState>
    {
        private static WifiNetworkStateDescriptor _instance;

        public static WifiNetworkStateDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new WifiNetworkStateDescriptor();
                }

                return _instance;
            }
        }

        private WifiNetworkStateDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(WifiNetworkState.OffOrUnknown, "Off or unknown");
            ItemDictionary.AddOrUpdate(WifiNetworkState.Encrypted, "Encrypted connection");
            // Encrypted and ConnectedEncrypted share one label, so a label cannot be turned back
            // into a single state.
            ItemDictionary.AddOrUpdate(WifiNetworkState.ConnectedEncrypted, "Encrypted connection");
            ItemDictionary.AddOrUpdate(WifiNetworkState.Connected, "Connected");
            ItemDictionary.AddOrUpdate(WifiNetworkState.ConnectedNotEncrypted, "Unencrypted connection");
        }
    }
}
