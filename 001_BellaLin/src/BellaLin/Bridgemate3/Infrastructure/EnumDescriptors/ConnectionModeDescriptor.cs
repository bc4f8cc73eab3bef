/*
 * Maps each DataConnectorConnectionMode value to a fixed English label, using the same lazily
 * created single Instance and FillDescriptions pattern as the other descriptors.
 */
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class ConnectionModeDescriptor : EnumDescriptor<DataConnectorConnectionMode>
    {
        private static ConnectionModeDescriptor _instance;

        public static ConnectionModeDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new ConnectionModeDescriptor();
                }

                return _instance;
            }
        }

        private ConnectionModeDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            // None is labelled "Bws mode" rather than by its own name, so wherever this label is
            // shown the text "None" never appears.
            ItemDictionary.AddOrUpdate(DataConnectorConnectionMode.None, "Bws mode");
            ItemDictionary.AddOrUpdate(DataConnectorConnectionMode.NamedPipes, "Named pipes");
            ItemDictionary.AddOrUpdate(DataConnectorConnectionMode.Http, "Http");
            // The two Http modes differ only by the "-localhost" suffix, which keeps their labels
            // apart.
            ItemDictionary.AddOrUpdate(DataConnectorConnectionMode.HttpLocalHost, "Http-localhost");
        }
    }

}
