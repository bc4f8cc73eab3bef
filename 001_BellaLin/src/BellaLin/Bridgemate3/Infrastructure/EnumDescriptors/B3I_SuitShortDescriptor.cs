/*
 * Maps the four suits to short labels taken from the resources. Like the other descriptors it has
 * a lazily created single Instance and a private constructor, and FillDescriptions enters the
 * labels into ItemDictionary.
 */
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class B3I_SuitShortDescriptor : EnumDescriptor<B3I_Suit>
    {
        protected static B3I_SuitShortDescriptor _instance;

        public static B3I_SuitShortDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new B3I_SuitShortDescriptor();
                }

                return _instance;
            }
        }

        private B3I_SuitShortDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(B3I_Suit.Spades, Resources.Logging_SpadesShort);
            ItemDictionary.AddOrUpdate(B3I_Suit.Hearts, Resources.Logging_Hearts_Short);
            ItemDictionary.AddOrUpdate(B3I_Suit.Diamonds, Resources.Logging_Diamonds_Short);
            // Only these four suits get a label here, with no entry for an unset or default suit,
            // unlike the rank descriptor's NotSetOrDefault.
            ItemDictionary.AddOrUpdate(B3I_Suit.Clubs, Resources.Logging_Clubs_Short);
        }
    }
}
