/*
 * Maps each CardFlags rank to its display text: the numerals "2" to "10" for the spot cards, short
 * names from the project resources for Jack, Queen, King and Ace, and an empty string for Void.
 * One shared instance is reached through Instance; the private constructor leaves no other way to
 * create one.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using Res = BellaLin.Bridge.Net5.Properties.Resources;


namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    public class CardFlagsDescriptor : EnumDescriptor<CardFlags>
    {
        /// <summary>
        /// Holds the shared instance; it stays null until Instance is first read.
        /// </summary>
        protected static CardFlagsDescriptor _instance;
        public static CardFlagsDescriptor Instance
        {
            get
            {
                // Creates the descriptor on first access, and every later read returns that same
                // object.
                if (_instance == null)
                {
                    _instance = new CardFlagsDescriptor();
                }
                return _instance;
            }
        }

        #region constructors
        /// <summary>
        /// Private, so Instance is the only way to get a descriptor.
        /// </summary>
        private CardFlagsDescriptor()
            : base()
        {
        }
        #endregion

        #region protected methods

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
            // The honour symbols come from the project resources rather than literals, unlike
            // NeutralCardFlagsDescriptor.
            ItemDictionary.AddOrUpdate(CardFlags.Jack, Res.CardFlag_JackShort);
            ItemDictionary.AddOrUpdate(CardFlags.Queen, Res.CardFlag_QueenShort);
            ItemDictionary.AddOrUpdate(CardFlags.King, Res.CardFlag_KingShort);
            ItemDictionary.AddOrUpdate(CardFlags.Ace, Res.CardFlag_AceShort);
            ItemDictionary.AddOrUpdate(CardFlags.Void, "");
        }
        #endregion
    }
}
