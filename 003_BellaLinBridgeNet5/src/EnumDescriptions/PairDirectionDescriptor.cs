/*
 * Maps each PairDirection to the long resource texts Resources.EastWest and Resources.NorthSouth,
 * with a dash for NotSet. It matches the compact descriptor except for which resource entries it
 * reads. A single instance is made by the static constructor, the private constructor blocks other
 * instances, and Instance creates one again only if the field is null.
 */
namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    using BellaLin.Framework.Net5.Extensions;
    using BellaLin.Framework.Net5.SpecialTypes;
    using Interfaces;
    using Properties;

    public class PairDirectionDescriptor : EnumDescriptor<PairDirection>
    {
        protected static PairDirectionDescriptor _instance;

        static PairDirectionDescriptor()
        {
            _instance = new PairDirectionDescriptor();
        }

        public static PairDirectionDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PairDirectionDescriptor();
                }

                return _instance;
            }
        }

        private PairDirectionDescriptor()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(PairDirection.EastWest, Resources.EastWest);
            ItemDictionary.AddOrUpdate(PairDirection.NorthSouth, Resources.NorthSouth);
            ItemDictionary.AddOrUpdate(PairDirection.NotSet, "-");
        }
    }
}
