/*
 * Maps card ranks to text symbols for several file formats and back again. Each factory passes a
 * comma-separated string, written from A down to 2, where one element may hold several
 * semicolon-separated aliases. The constructor builds three views of that string: a forward map
 * giving one symbol per card, a case-insensitive reverse map from every alias to its card, and a
 * flat alias list that Contains and enumeration read.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using BellaLin.Bridge.Net5.Interfaces;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// Manages the symbol lookup for each software package.
    /// </summary>
    public class CardSymbols : IEnumerable<string>
    {
        private readonly string[] _symbols;
        private Dictionary<CardFlags, string> _symbolDictionary;
        private ReadOnlyDictionary<string, CardFlags> _symbolToEnumDictionary;

        private static CardSymbols StandardSingleCharacterSymbols()
        {
            return new CardSymbols("A,K,Q,J,T,9,8,7,6,5,4,3,2");
        }

        /// <summary>
        /// Provides the symbols used for PBN files.
        /// </summary>
        public static CardSymbols PbnSymbols()
        {
            return StandardSingleCharacterSymbols();
        }

        /// <summary>
        /// Provides the symbols used for CSV exports.
        /// </summary>
        public static CardSymbols CsvSymbols()
        {
            return new CardSymbols("A,K;H,Q;V,J;B,T;10,9,8,7,6,5,4,3,2");
        }

        /// <summary>
        /// Provides the symbols used for Bridgemate 3 CSV exports.
        /// </summary>
        public static CardSymbols Bridgemate3Symbols()
        {
            return new CardSymbols("A,K,Q,J,10,9,8,7,6,5,4,3,2");
        }

        public static CardSymbols BwsSymbols()
        {
            return StandardSingleCharacterSymbols();
        }

        public static CardSymbols DupSymbols()
        {
            return StandardSingleCharacterSymbols();
        }

        public CardSymbols(string cards)
        {
            // The string is split on commas before aliases are split on semicolons, so an element
            // such as "K;H" counts as one of the thirteen.
            var symbolArray = cards.Split(',');
            if (symbolArray.Length != 13)
                throw new ArgumentException("The cards string must contain exactly thirteen elements, separated by a comma", nameof(cards));

            if (symbolArray.Any(symbol => string.IsNullOrWhiteSpace(symbol)))
                throw new ArgumentException("All elements of the cards string must have a non white space value",
                    nameof(cards));

            // Enum.GetValues returns the values sorted by magnitude; the loop below skips index 0
            // and pairs flag i with the element i places from the end, so if CardFlags held 14
            // values, flag 1 would get "2" (element 12) and flag 13 would get "A" (element 0).
            var cardFlags = Enum.GetValues(typeof(CardFlags)).Cast<CardFlags>().ToList();

            var dictionary = new Dictionary<CardFlags, string>();
            var symbolMappings = new Dictionary<string, CardFlags>(StringComparer.OrdinalIgnoreCase);

            for (var i = 1; i <= cardFlags.Count() - 1; i++)
            {
                var symbols = symbolArray[symbolArray.Length - i].Split(';');
                // Only the first alias goes into the forward map, so the indexer gives "K" for the
                // CSV element "K;H".
                dictionary.Add(cardFlags[i], symbols.First());
                foreach (var symbol in symbols)
                {
                    // Add throws ArgumentException when an alias repeats anywhere in the string,
                    // compared ignoring case.
                    symbolMappings.Add(symbol, cardFlags[i]);
                }
            }

            // The flat list keeps every alias in string order, so the CSV set holds 17 entries for
            // its 13 cards.
            _symbols = symbolArray.SelectMany(symbol => symbol.Split(';')).ToArray();
            _symbolDictionary = dictionary;
            _symbolToEnumDictionary = new ReadOnlyDictionary<string, CardFlags>(symbolMappings);
        }

        /// <summary>
        /// Throws KeyNotFoundException for a flag that received no element, such as the one the
        /// constructor skips at index 0.
        /// </summary>
        public string this[CardFlags card] => _symbolDictionary[card];

        public ReadOnlyDictionary<string, CardFlags> SymbolToCardMappings => _symbolToEnumDictionary;

        public bool Contains(string symbol)
        {
            return _symbols.Contains(symbol, StringComparer.OrdinalIgnoreCase);
        }

        IEnumerator<string> IEnumerable<string>.GetEnumerator()
        {
            return _symbols.ToList().GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return _symbols.ToList().GetEnumerator();
        }
    }
}
