/*
 * Builds enum-to-text tables for bridge values: card ranks, contract levels, denominations and
 * suits, plus a lookup for pair-or-player directions. Each table class derives from
 * EnumDescriptor<T> and overrides FillDescriptions to register its pairs. CardFlagsTextDescriptor
 * appends to Items, and the others use ItemDictionary.AddOrUpdate. The same enum often has several
 * descriptors with different output text (symbols, PBN letters, other letters, BCS export codes),
 * so a caller picks the class that matches the target format. Most classes expose a shared
 * instance that is created when first requested, and some also offer NewInstance for a separate
 * object. CompactPairOrPlayerDescriptor holds no table of its own and forwards to the compact pair
 * or player descriptors.
 */
using System;

using SpecialTypes = BellaLin.Framework.Net5.SpecialTypes;

using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Bridge;
using BellaLin.Bridge.Net5;
using BellaLin.Bridge.Net5.Properties;
using BellaLin.Bridge.Net5.Interfaces;


namespace BellaLin.Bridge.Net5.EnumDescriptions
{
    /// <summary>
    /// Maps each CardFlags rank to its long name, taken from resources.
    /// </summary>
    public class CardFlagsTextDescriptor : EnumDescriptor<CardFlags>
    {
        /// <summary>
        /// Backing field for Intance; it stays null until the property is first read.
        /// </summary>
        protected static CardFlagsTextDescriptor _instance;
        /// <summary>
        /// Creates the shared descriptor on first read and returns that same object afterwards. The
        /// property is spelled Intance, and callers must use that spelling.
        /// </summary>
        public static CardFlagsTextDescriptor Intance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new CardFlagsTextDescriptor();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Returns a new descriptor that is separate from the shared one returned by Intance.
        /// </summary>
        public static CardFlagsTextDescriptor NewInstance()
        {
            return new CardFlagsTextDescriptor();
        }

        /// <summary>
        /// The constructor is private, so instances come only from Intance or NewInstance.
        /// </summary>
        private CardFlagsTextDescriptor() : base()
        { }

        /// <summary>
        /// Adds entries in rank order from Ace down to Two, so anything that walks Items sees them
        /// in that order.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Ace, Resources.CardFlag_AceLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.King, Resources.CardFlag_KingLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Queen, Resources.CardFlag_QueenLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Jack, Resources.CardFlag_JackLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Ten, Resources.CardFlag_TenLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Nine, Resources.CardFlag_NineLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Eight, Resources.CardFlag_EightLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Seven, Resources.CardFlag_SevenLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Six, Resources.CardFlag_SixLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Five, Resources.CardFlag_FiveLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Four, Resources.CardFlag_FourLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Three, Resources.CardFlag_ThreeLong));
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Two, Resources.CardFlag_TwoLong));
            // Void has no resource text and is shown as a literal question mark.
            this.Items.Add(new SpecialTypes.EnumDescriptionItem<CardFlags>(Interfaces.CardFlags.Void, "?"));
        }


    }

    /// <summary>
    /// A singleton to retrieve compact descriptions of pair or player directions.
    /// </summary>
    public class CompactPairOrPlayerDescriptor
    {
        /// <summary>
        /// Backing field for Instance(), created on the first call.
        /// </summary>
        static CompactPairOrPlayerDescriptor _instance;
        /// <summary>
        /// Unlike the other classes here, the shared object is returned by a method, not a
        /// property, so callers must write Instance().
        /// </summary>
        public static CompactPairOrPlayerDescriptor Instance()
        {
            if (_instance == null)
            {
                _instance = new CompactPairOrPlayerDescriptor();
            }
            return _instance;
        }
		
		/// <summary>
		/// The constructor is private and there is no NewInstance, so Instance() is the only way to
		/// get this descriptor.
		/// </summary>
		private CompactPairOrPlayerDescriptor() {	}
		/// <summary>
        /// Gets the text.
        /// </summary>
        public string GetDescription(PairOrPlayerDirection direction)
        {
            // A null direction gives an empty string. If PlayerDirection is NotSet, the value is
            // treated as a pair and described by PairDirection. Otherwise the player direction is
            // used and PairDirection is ignored, whatever its value.
            string result;

            if (direction == null)
            {
                result = string.Empty;
            }
            else if (direction.PlayerDirection == PlayerDirection.NotSet)
            {
                // Pair case: uses the shared compact pair descriptor and passes "" as its second
                // argument.
                result = CompactPairDirectionDescriptor.Instance.GetDescription(direction.PairDirection,"");
            }
            else
            {
                // Player case: uses the shared compact player descriptor with the same "" second
                // argument.
                result = CompactPlayerDirectionDescriptor.Instance.GetDescription(direction.PlayerDirection, "");
            }

            return result;
        }

    }

    /// <summary>
    /// Gives display text for contract levels: digits for levels One to Seven, resource strings for
    /// special results, and short placeholders for boards that were not played.
    /// </summary>
    public class ContractLevelDescriptor : EnumDescriptor<ContractLevel>
    {

        /// <summary>
        /// This static field is declared in this class, so its shared instance is separate from the
        /// one in BCSContractLevelDescriptor.
        /// </summary>
        protected static ContractLevelDescriptor _instance;
        public static ContractLevelDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new ContractLevelDescriptor();
                }
                return _instance;
            }
        }

        /// <summary>
        /// The constructor is public, unlike most descriptors here, so callers can also create
        /// instances that are independent of Instance.
        /// </summary>
        public ContractLevelDescriptor(): base()
        {
        }
        
        /// <summary>
        /// AssignedMatchScore and Artificial get the same resource text, so the output cannot tell
        /// them apart. NotSet gives an empty string, ToBePlayed "?" and UnKnown "???".
        /// </summary>
        protected override void FillDescriptions()
        {
            #region fixed texts
            this.ItemDictionary.AddOrUpdate(ContractLevel.AssignedMatchScore, Resources.Contract_Level_Artificial);
            this.ItemDictionary.AddOrUpdate(ContractLevel.Artificial, Resources.Contract_Level_Artificial);
            this.ItemDictionary.AddOrUpdate(ContractLevel.Five, "5");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Four, "4");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotPlayed, Resources.Contract_Level_NoPlay);
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotSet, "");
            this.ItemDictionary.AddOrUpdate(ContractLevel.One, "1");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Pass, Resources.Contract_Level_Pass);
            this.ItemDictionary.AddOrUpdate(ContractLevel.Seven, "7");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Six, "6");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Three, "3");
            this.ItemDictionary.AddOrUpdate(ContractLevel.ToBePlayed, "?");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Two, "2");
            this.ItemDictionary.AddOrUpdate(ContractLevel.UnKnown, "???");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Weighted, Resources.Contract_Level_Weighted);
            // NoOpponent, AbsentPair and NotScheduled all give the same " - ", including its
            // surrounding spaces, so column widths in the output stay the same.
            this.ItemDictionary.AddOrUpdate(ContractLevel.NoOpponent, " - ");
            this.ItemDictionary.AddOrUpdate(ContractLevel.AbsentPair, " - ");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotScheduled, " - ");
            #endregion
        }
    }


    /// <summary>
    /// For BCS specials (made for export output)
    /// </summary>
    public class BCSContractLevelDescriptor : EnumDescriptor<ContractLevel>
    {

        /// <summary>
        /// Backing field for Instance, separate from the display descriptor's shared field.
        /// </summary>
        protected static BCSContractLevelDescriptor _instance;
        public static BCSContractLevelDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new BCSContractLevelDescriptor();
                }
                return _instance;
            }
        }
 
        /// <summary>
        /// The constructor is private and there is no NewInstance, so only the shared Instance
        /// exists.
        /// </summary>
        private BCSContractLevelDescriptor() : base() { }

        /// <summary>
        /// Uses the same keys as ContractLevelDescriptor but returns fixed literal codes instead of
        /// resource strings. Example: Weighted gives "GEW", NotPlayed gives "NG", both arbitrary
        /// kinds give "ARB" and Pass gives "PASS". The level digits and placeholders match the
        /// display descriptor.
        /// </summary>
        protected override void FillDescriptions()
        {
            #region fixed texts
            this.ItemDictionary.AddOrUpdate(ContractLevel.AssignedMatchScore, "ARB");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Artificial, "ARB");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Five, "5");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Four, "4");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotPlayed, "NG");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotSet, "");
            this.ItemDictionary.AddOrUpdate(ContractLevel.One, "1");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Pass, "PASS");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Seven, "7");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Six, "6");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Three, "3");
            this.ItemDictionary.AddOrUpdate(ContractLevel.ToBePlayed, "?");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Two, "2");
            this.ItemDictionary.AddOrUpdate(ContractLevel.UnKnown, "???");
            this.ItemDictionary.AddOrUpdate(ContractLevel.Weighted, "GEW");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NoOpponent, " - ");
            this.ItemDictionary.AddOrUpdate(ContractLevel.AbsentPair, " - ");
            this.ItemDictionary.AddOrUpdate(ContractLevel.NotScheduled, " - ");
            #endregion
        }
    }


    /// <summary>
    /// Shows a denomination as a suit symbol. NoTrump uses the short resource text, and NotSet
    /// gives an empty string.
    /// </summary>
    public class DenominationDescriptor : EnumDescriptor<Denomination>
    {
        protected static DenominationDescriptor _instance;
        public static DenominationDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new DenominationDescriptor();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Returns a new descriptor that does not share state with Instance.
        /// </summary>
        public static DenominationDescriptor NewInstance()
        {
            return new DenominationDescriptor();
        }

        private DenominationDescriptor() : base()
        {
        }
        /// <summary>
        /// The suit symbols are non-ASCII characters, so any output that uses these strings needs
        /// an encoding that can represent them.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Denomination.Clubs, "♣");
            this.ItemDictionary.AddOrUpdate(Denomination.Diamonds, "♦");
            this.ItemDictionary.AddOrUpdate(Denomination.Hearts, "♥");
            this.ItemDictionary.AddOrUpdate(Denomination.NoTrump, Resources.NoTrumpShortDescription);
            this.ItemDictionary.AddOrUpdate(Denomination.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Denomination.Spades, "♠");
        }
    }

    /// <summary>
    /// Denomination letters as used in PBN: C, D, H, S and N.
    /// </summary>
    public class PbnDenominationDescriptor : EnumDescriptor<Denomination>
    {
        /// <summary>
        /// Backing field for the shared PBN denomination descriptor.
        /// </summary>
        protected static PbnDenominationDescriptor _instance;
        public static PbnDenominationDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PbnDenominationDescriptor();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Returns a separate instance outside the shared one.
        /// </summary>
        public static PbnDenominationDescriptor NewInstance()
        {
            return new PbnDenominationDescriptor();
        }

        private PbnDenominationDescriptor() : base()
        {
        }
        /// <summary>
        /// NoTrump is the single letter "N" here, so every non-empty value is exactly one character
        /// long.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Denomination.Clubs, "C");
            this.ItemDictionary.AddOrUpdate(Denomination.Diamonds, "D");
            this.ItemDictionary.AddOrUpdate(Denomination.Hearts, "H");
            this.ItemDictionary.AddOrUpdate(Denomination.NoTrump, "N");
            this.ItemDictionary.AddOrUpdate(Denomination.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Denomination.Spades, "S");
        }
    }

    /// <summary>
    /// Denomination letters: K, R, H, S and SA.
    /// </summary>
    public class DenominationLetterDescriptor : EnumDescriptor<Denomination>
    {
        /// <summary>
        /// Backing field for the shared letter descriptor.
        /// </summary>
        protected static DenominationLetterDescriptor _instance;
        public static DenominationLetterDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new DenominationLetterDescriptor();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Returns a separate instance outside the shared one.
        /// </summary>
        public static DenominationLetterDescriptor NewInstance()
        {
            return new DenominationLetterDescriptor();
        }

        private DenominationLetterDescriptor() : base()
        {
        }
        /// <summary>
        /// Hearts and Spades use the same letters as PBN, but Clubs is "K" and Diamonds is "R".
        /// Text written with this table therefore cannot be read back with the PBN letters. NoTrump
        /// takes two letters, "SA".
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Denomination.Clubs, "K");
            this.ItemDictionary.AddOrUpdate(Denomination.Diamonds, "R");
            this.ItemDictionary.AddOrUpdate(Denomination.Hearts, "H");
            this.ItemDictionary.AddOrUpdate(Denomination.NoTrump, "SA");
            this.ItemDictionary.AddOrUpdate(Denomination.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Denomination.Spades, "S");
        }
    }

    /// <summary>
    /// Gives denomination codes for BCS output. These are the same letters as PBN, except that
    /// NoTrump is written "NT".
    /// </summary>
    public class BcsDenominationDescriptor : EnumDescriptor<Denomination>
    {
        /// <summary>
        /// Backing field for the shared BCS denomination descriptor.
        /// </summary>
        protected static BcsDenominationDescriptor _instance;
        public static BcsDenominationDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new BcsDenominationDescriptor();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Returns a separate instance outside the shared one.
        /// </summary>
        public static BcsDenominationDescriptor NewInstance()
        {
            return new BcsDenominationDescriptor();
        }

        private BcsDenominationDescriptor() : base()
        {
        }
        /// <summary>
        /// Only NoTrump differs from the PBN table: "NT" instead of "N". A reader of this output
        /// must accept a two-letter code as well as single letters.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Denomination.Clubs, "C");
            this.ItemDictionary.AddOrUpdate(Denomination.Diamonds, "D");
            this.ItemDictionary.AddOrUpdate(Denomination.Hearts, "H");
            this.ItemDictionary.AddOrUpdate(Denomination.NoTrump, "NT");
            this.ItemDictionary.AddOrUpdate(Denomination.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Denomination.Spades, "S");
        }
    }

    /// <summary>
    /// Shows a suit as its symbol, using the same symbols as DenominationDescriptor. The Suit enum
    /// has no NoTrump, so that entry is absent here.
    /// </summary>
    public class SuitDescriptor : EnumDescriptor<Suit>
    {
        /// <summary>
        /// Backing field for the shared suit descriptor.
        /// </summary>
        protected static SuitDescriptor _instance;
        public static SuitDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SuitDescriptor();
                }
                return _instance;
            }

        }
        /// <summary>
        /// Returns a separate instance outside the shared one.
        /// </summary>
        public static SuitDescriptor NewInstance()
        {
            return new SuitDescriptor();
        }

        private SuitDescriptor() : base()
        {
        }
        /// <summary>
        /// NotSet gives an empty string, so a missing suit adds no text when the description is
        /// concatenated into other output.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Suit.Clubs, "♣");
            this.ItemDictionary.AddOrUpdate(Suit.Diamonds, "♦");
            this.ItemDictionary.AddOrUpdate(Suit.Hearts, "♥");
            this.ItemDictionary.AddOrUpdate(Suit.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Suit.Spades, "♠");
        }

    }

    /// <summary>
    /// Gives PBN suit letters, which match PbnDenominationDescriptor for the four suits.
    /// </summary>
    public class PbnSuitDescriptor : EnumDescriptor<Suit>
    {
        /// <summary>
        /// Backing field for the shared PBN suit descriptor.
        /// </summary>
        protected static PbnSuitDescriptor _instance;
        public static PbnSuitDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PbnSuitDescriptor();
                }
                return _instance;
            }

        }
        /// <summary>
        /// Returns a separate instance outside the shared one.
        /// </summary>
        public static PbnSuitDescriptor NewInstance()
        {
            return new PbnSuitDescriptor();
        }

        private PbnSuitDescriptor() : base()
        {
        }
        /// <summary>
        /// Each suit maps to one capital letter, and NotSet maps to an empty string.
        /// </summary>
        protected override void FillDescriptions()
        {
            this.ItemDictionary.AddOrUpdate(Suit.Clubs, "C");
            this.ItemDictionary.AddOrUpdate(Suit.Diamonds, "D");
            this.ItemDictionary.AddOrUpdate(Suit.Hearts, "H");
            this.ItemDictionary.AddOrUpdate(Suit.NotSet, "");
            this.ItemDictionary.AddOrUpdate(Suit.Spades, "S");
        }

    }
}
