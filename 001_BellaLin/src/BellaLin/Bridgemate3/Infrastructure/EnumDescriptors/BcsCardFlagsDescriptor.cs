/*
 * Maps each CardFlags value, from Two through Ace plus Void, to a short label for display. Unlike
 * B3I_CardRankShortDescriptor, every label here is a fixed literal, so J, Q, K and A stay the same
 * whatever resource language is in use. The descriptor is reached through the lazily created
 * Instance, and FillDescriptions enters the labels into ItemDictionary.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class BcsCardFlagsDescriptor : EnumDescriptor<CardFlags>
    {
        protected static BcsCardFlagsDescriptor _instance;

        /// <summary>
        /// The first read builds the descriptor and stores it in _instance; each later read returns
        /// that same object.
        /// </summary>
        public static BcsCardFlagsDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new BcsCardFlagsDescriptor();
                }

                return _instance;
            }
        }

        private BcsCardFlagsDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(CardFlags.Two, "2");
            ItemDictionary.AddOrUpdate(CardFlags.Three, "3");
            ItemDictionary.AddOrUpdate(CardFlags.Four, "4");
            ItemDictionary.AddOrUpdate(CardFlags.Five, "5");
            ItemDictionary.AddOrUpdate(CardFlags.Six, "6");
            ItemDictionary.AddOrUpdate(CardFlags.Seven, "7");
            ItemDictionary.AddOrUpdate(CardFlags.Eight, "8");
            ItemDictionary.AddOrUpdate(CardFlags.Nine, "9");
            ItemDictionary.AddOrUpdate(CardFlags.Ten, "10");
            // Fixed letters are used here rather than resources, so this output can differ from
            // the rank descriptor's labels for the same cards.
            ItemDictionary.AddOrUpdate(CardFlags.Jack, "J");
            ItemDictionary.AddOrUpdate(CardFlags.Queen, "Q");
            ItemDictionary.AddOrUpdate(CardFlags.King, "K");
            ItemDictionary.AddOrUpdate(CardFlags.Ace, "A");
            // Void maps to an empty label, in the same way as NotSetOrDefault in the rank
            // descriptor.
            ItemDictionary.AddOrUpdate(CardFlags.Void, "");
        }
    }
}
