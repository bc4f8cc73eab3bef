/*
 * Maps each card rank to a short label: digits for Two through Ten, resource strings for Jack,
 * Queen, King and Ace, and an empty string for NotSetOrDefault. Instance creates one descriptor on
 * first read and hands back that same object on every later read, and the private constructor
 * keeps other code from making more. FillDescriptions enters the labels into the inherited
 * ItemDictionary through AddOrUpdate.
 */
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class B3I_CardRankShortDescriptor : EnumDescriptor<B3I_CardRank>
    {
        protected static B3I_CardRankShortDescriptor _instance;

        public static B3I_CardRankShortDescriptor Instance
        {
            get
            {
                // Only the first read finds the field null and builds the descriptor; later reads
                // skip this branch and return the stored object.
                if (_instance == null)
                {
                    _instance = new B3I_CardRankShortDescriptor();
                }

                return _instance;
            }
        }

        private B3I_CardRankShortDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(B3I_CardRank.Two, "2");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Three, "3");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Four, "4");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Five, "5");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Six, "6");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Seven, "7");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Eight, "8");
            ItemDictionary.AddOrUpdate(B3I_CardRank.Nine, "9");
            // Ten is written with two digits, so these short labels are not all one character
            // wide.
            ItemDictionary.AddOrUpdate(B3I_CardRank.Ten, "10");
            // The court cards and Ace take their labels from the resources, so unlike the fixed
            // digits above they can change with the resource language.
            ItemDictionary.AddOrUpdate(B3I_CardRank.Jack, Resources.Logging_Jack_Short);
            ItemDictionary.AddOrUpdate(B3I_CardRank.Queen, Resources.Logging_Queen_Short);
            ItemDictionary.AddOrUpdate(B3I_CardRank.King, Resources.Logging_King_Short);
            ItemDictionary.AddOrUpdate(B3I_CardRank.Ace, Resources.Logging_Ace_Short);
            // An unset rank gets an empty label, so it adds no visible text where the label is
            // shown.
            ItemDictionary.AddOrUpdate(B3I_CardRank.NotSetOrDefault, "");
        }
    }
}
