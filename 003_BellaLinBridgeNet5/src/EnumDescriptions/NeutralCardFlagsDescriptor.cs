/*
 * Maps each CardFlags rank to fixed text that never depends on project resources: the numerals "2"
 * to "10", the letters J, Q, K and A for the honours, and an empty string for Void. As with
 * CardFlagsDescriptor, one shared instance is reached through Instance, and the private
 * constructor stops other instances from being made.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using Res = BellaLin.Bridge.Net5.Properties.Resources;


namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    /// <summary>
    /// Used for hand-records with letters format
    /// as opposed to Swedish.
    /// </summary>
    public class NeutralCardFlagsDescriptor : EnumDescriptor<CardFlags>
    {
        /// <summary>
        /// Holds the shared instance; it stays null until Instance is first read.
        /// </summary>
        protected static NeutralCardFlagsDescriptor _instance;
        public static NeutralCardFlagsDescriptor Instance
        {
            get
            {
                // Builds the descriptor on first access, and later reads reuse it.
                if (_instance == null)
                {
                    _instance = new NeutralCardFlagsDescriptor();
                }
                return _instance;
            }
        }

        #region constructors
        /// <summary>
        /// Private, so Instance is the only source of a descriptor.
        /// </summary>
        private NeutralCardFlagsDescriptor()
            : base()
        {
        }
        #endregion

        #region protected methods

        protected override void FillDescriptions()
        {
            // Only the honour entries differ from CardFlagsDescriptor; the spot cards and Void get
            // the same strings in both.
            ItemDictionary.AddOrUpdate(CardFlags.Two, "2");
            ItemDictionary.AddOrUpdate(CardFlags.Three, "3");
            ItemDictionary.AddOrUpdate(CardFlags.Four, "4");
            ItemDictionary.AddOrUpdate(CardFlags.Five, "5");
            ItemDictionary.AddOrUpdate(CardFlags.Six, "6");
            ItemDictionary.AddOrUpdate(CardFlags.Seven, "7");
            ItemDictionary.AddOrUpdate(CardFlags.Eight, "8");
            ItemDictionary.AddOrUpdate(CardFlags.Nine, "9");
            // Ten is written as the two characters "10", so its text is longer than the single
            // letter used for each honour.
            ItemDictionary.AddOrUpdate(CardFlags.Ten, "10");
            ItemDictionary.AddOrUpdate(CardFlags.Jack, "J");
            ItemDictionary.AddOrUpdate(CardFlags.Queen, "Q");
            ItemDictionary.AddOrUpdate(CardFlags.King, "K");
            ItemDictionary.AddOrUpdate(CardFlags.Ace, "A");
            ItemDictionary.AddOrUpdate(CardFlags.Void, "");
        }
        #endregion
    }
}
