/*
 * Supplies fixed two-letter codes for each PairDirection, NS and EW, with an empty string for
 * NotSet, without reading resources. One shared instance is made by the static constructor, and
 * the Instance getter creates it again only if the field is null. FillDescriptions writes the
 * three entries into the inherited ItemDictionary.
 */
namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    using Framework.Net5.Extensions;
    using Framework.Net5.SpecialTypes;
    using Interfaces;

    public class BcsPairDirectionDescriptor : EnumDescriptor<PairDirection>
    {
        protected static BcsPairDirectionDescriptor _instance;

        static BcsPairDirectionDescriptor()
        {
            _instance = new BcsPairDirectionDescriptor();
        }

        public static BcsPairDirectionDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new BcsPairDirectionDescriptor();
                }

                return _instance;
            }
        }

        private BcsPairDirectionDescriptor()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(PairDirection.EastWest, "EW");
            ItemDictionary.AddOrUpdate(PairDirection.NorthSouth, "NS");
            ItemDictionary.AddOrUpdate(PairDirection.NotSet, "");
        }
    }
}
