/*
 * Maps each PairDirection to the short resource texts Resources.NS and Resources.EW, with a dash
 * for NotSet. It works through one shared instance made in the static constructor. The constructor
 * is protected, so subclasses can exist and share the protected static field.
 */
namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    using Framework.Net5.Extensions;
    using Framework.Net5.SpecialTypes;
    using Interfaces;
    using Properties;

    public class CompactPairDirectionDescriptor : EnumDescriptor<PairDirection>
    {
        protected static CompactPairDirectionDescriptor _instance;

        static CompactPairDirectionDescriptor()
        {
            _instance = new CompactPairDirectionDescriptor();
        }

        /// <summary>
        /// Calls the inherited Initialize on the shared instance, first creating it through
        /// Instance if the field is null.
        /// </summary>
        public static void Reinitialize()
        {
            Instance.Initialize();
        }

        public static CompactPairDirectionDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new CompactPairDirectionDescriptor();
                }

                return _instance;
            }
        }

        protected CompactPairDirectionDescriptor()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(PairDirection.EastWest, Resources.EW);
            ItemDictionary.AddOrUpdate(PairDirection.NorthSouth, Resources.NS);
            ItemDictionary.AddOrUpdate(PairDirection.NotSet, "-");
        }
    }
}
