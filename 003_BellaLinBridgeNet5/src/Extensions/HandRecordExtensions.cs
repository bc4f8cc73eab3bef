using BellaLin.Bridge.Net5.EnumDescriptions;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace BellaLin.Bridge.Net5.Extensions
{
    /// <summary>
    /// Extension helpers for hand records: board vulnerability and dealer, suit text to and from
    /// CardFlags, and honour point counts.
    /// </summary>
    public static class HandRecordExtensions
    {

        /// <summary>
        /// Filled once by the static constructor and only read afterwards; the Ten is listed with 0
        /// points so it adds nothing to a count.
        /// </summary>
        private static Dictionary<CardFlags, int> HonourCountingPoints;

        static HandRecordExtensions()
        {
            HonourCountingPoints = new Dictionary<CardFlags, int>();
            HonourCountingPoints.Add(CardFlags.Ace, BridgeHandrecord.AceHCP);
            HonourCountingPoints.Add(CardFlags.King, BridgeHandrecord.KingHCP);
            HonourCountingPoints.Add(CardFlags.Queen, BridgeHandrecord.QueenHCP);
            HonourCountingPoints.Add(CardFlags.Jack, BridgeHandrecord.JackHCP);
            HonourCountingPoints.Add(CardFlags.Ten, BridgeHandrecord.TenHCP);
        }


        /// <summary>
        /// Gets the correct set of card symbols.
        /// Can be used for tests etc.
        /// </summary>
        public static CardSymbols CorrectCards()
        {
            return new CardSymbols(Properties.Resources.CorrectCards);
        }



        /// <summary>
        /// Returns vulnerability flags based on whether the board number
        /// given (mathematically reduced to 1-16) is associated with
        /// a particular vulnerable state.
        /// </summary>
        public static VulnerabilityFlags Vulnerability(this int? boardNumber)
        {
            if (! boardNumber.HasValue)
            {
                return VulnerabilityFlags.NotSet;
            }
            return boardNumber.Value.Vulnerability();
        }

        /// <summary>
        /// Returns vulnerability flags based on whether the board number
        /// given (mathematically reduced to 1-16) is associated with
        /// a particular vulnerable state.
        /// </summary>
        public static VulnerabilityFlags Vulnerability(this int boardNumber)
        {

            // Zero and negative boards have no vulnerability; only positive numbers reach the
            // reduction below.
            if (boardNumber <= 0)
            {
                return VulnerabilityFlags.NotSet;
            }

            // Reduces to 1-16 so the pattern repeats every 16 boards; a remainder of 0 stands for
            // board 16, e.g. 32 -> 16 and 17 -> 1.
            boardNumber %= 16;
            if (boardNumber == 0)
            {
                boardNumber = 16;
            }

            switch (boardNumber)
            {
                case 1:
                case 8:
                case 11:
                case 14:
                    return VulnerabilityFlags.None;
                case 2:
                case 5:
                case 12:
                case 15:
                    return VulnerabilityFlags.NorthSouth;
                case 3:
                case 6:
                case 9:
                case 16:
                    return VulnerabilityFlags.EastWest;
                case 4:
                case 7:
                case 10:
                case 13:
                    return VulnerabilityFlags.All;
                // Not reachable after the reduction above, since every value from 1 to 16 has a
                // case.
                default:
                    return VulnerabilityFlags.NotSet;
            }
        }


        /// <summary>
        /// Take enum CardFlag and convert to string 
        /// e.g "AQTxx"
        /// </summary>
        public static string ToSuitString(this CardFlags suit, CardSymbols cardSymbols)
        {
            var result = string.Empty;
            // Relies on the enum's declaration order: the loop walks from the last value down and
            // stops before index 0, so the first declared value is never written and the highest
            // card comes out first.
            var cardFlags = Enum.GetValues(typeof(CardFlags)).Cast<CardFlags>().ToList();
            for (int index = cardFlags.Count - 1; index >= 1; index += -1)
            {
                if (suit.HasFlag(cardFlags[index]))
                {
                    // Each card present in the suit adds its symbol, so a void suit gives an empty
                    // string.
                    result += cardSymbols[cardFlags[index]];
                }
            }

            return result;
        }

        /// <summary>
        /// Take enum CardFlag and convert to string 
        /// e.g "AQTxx
        /// </summary>
        public static string ToSuitString(this CardFlags? suit, CardSymbols cardSymbols)
        {

            if (!suit.HasValue)
            {
                return string.Empty;
            }
            return suit.Value.ToSuitString(cardSymbols);
        }


        /// <summary>
        /// Take enum CardFlag and convert to string 
        /// e.g "AQTxx"
        /// </summary>
        public static string ToSuitString(this CardFlags suit, string cardSymbols)
        {
            return suit.ToSuitString(new CardSymbols(cardSymbols));
        }


        /// <summary>
        /// Take enum CardFlag and convert to string 
        /// e.g "AQT"
        ///  When the suit holds no cards the given
        ///  void representation is returned.
        /// </summary>
        public static string ToSuitString(this CardFlags? suitValue, string cardSymbols,string voidRepresentation = "")
        {
            if (!suitValue.HasValue)
            {
                return string.Empty;
            }
            var result = suitValue.Value.ToSuitString(new CardSymbols(cardSymbols));
            // An empty result means no card was matched, and the caller's void text is shown in
            // its place.
            if (result == string.Empty)
            {
                return voidRepresentation;
            }
            return result;
        }

        /// <summary>
        /// Takes a string array that represents a single suit
        /// of a hand and return it as a CardFlag.
        /// </summary>
        public static CardFlags ToCardEnum(this string[] suit, CardSymbols cardSymbols)
        {
            var cardFlags = Enum.GetValues(typeof(CardFlags)).Cast<CardFlags>().ToList();
            var result = CardFlags.Void;
            // Checks every symbol before any lookup, so an unknown card raises "Wrong card" rather
            // than a dictionary key error.
            ThrowOnInvalidSuitString(suit, cardSymbols);
            foreach (var card in suit)
            {
                // Duplicate symbols OR to the same flag, so repeats collapse into one card.
                result |= cardSymbols.SymbolToCardMappings[card];
            }

            return result;
        }


        /// <summary>
        /// Takes a string[] that represents a single suit
        /// of a hand and return it as a CardFlag.
        /// </summary>
        public static CardFlags ToCardEnum(this string[] suit, string cardSymbols)
        {
            return suit.ToCardEnum(new CardSymbols(cardSymbols));
        }

        /// <summary>
        /// For a handrecord with a one letter per suit 
        /// representation returns a flag that reflects this.
        /// e.g. "AT2" is appropriately converted to a CardFlag
        /// </summary>
        public static CardFlags ToCardEnum(this string suit, CardSymbols cardSymbols)
        {
            var bridgeCards = new List<string>();

            // Blank text and "-" both mean a void suit.
            if (string.IsNullOrWhiteSpace(suit) || suit == "-")
            {
                return CardFlags.Void;
            }

            foreach (var bridgeCardSymbol in cardSymbols)
            {
                // Each symbol is matched without regard to case and then removed from the text, so
                // whatever is left after the loop could not be matched.
                if (suit.IndexOf(bridgeCardSymbol, StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    bridgeCards.Add(bridgeCardSymbol);
                    // The symbol is used as a regex pattern, so a symbol with regex meaning would
                    // match more than itself.
                    suit = Regex.Replace(suit, bridgeCardSymbol, string.Empty, RegexOptions.IgnoreCase);
                }
            }

            // Leftover characters make the whole suit invalid, and the exception message is just
            // those leftovers.
            if (suit.Length > 0)
            {
                throw new System.ArgumentException(suit);
            }

            return bridgeCards.ToArray().ToCardEnum(cardSymbols);
        }


        /// <summary>
        /// For a handrecord with a one letter per suit 
        /// representation returns a flag that reflects this.
        /// e.g. "AT2" is appropriately converted to a CardFlag
        /// </summary>
        public static CardFlags ToCardEnum(this string suit, string cardSymbols) 
        {
            return suit.ToCardEnum(new CardSymbols(cardSymbols));
        }

        /// <summary>
        /// Returns the suit as an enumerable of
        /// CardFlags with one CardFlag per card in the
        /// suit.
        /// Particularly suited to string HandRecordStrings like
        /// "j98"
        /// </summary>
        public static IEnumerable<CardFlags> ToIndividualCards(this string suit, CardSymbols cardSymbols)
        {
            var bridgeCards = new List<string>();

            if (string.IsNullOrWhiteSpace(suit) || suit == "-")
            {
                return new List<CardFlags>();
            }

            // Cards come out in the order the symbols are enumerated, not the order they were
            // typed, and a repeated card appears only once.
            foreach (var bridgeCardSymbol in cardSymbols)
            {
                if (suit.IndexOf(bridgeCardSymbol, StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    bridgeCards.Add(bridgeCardSymbol);
                    suit = Regex.Replace(suit, bridgeCardSymbol, string.Empty, RegexOptions.IgnoreCase);
                }
            }

            if (suit.Length > 0)
            {
                throw new System.ArgumentException(suit);
            }

            ThrowOnInvalidSuitString(bridgeCards.ToArray(), cardSymbols);
            var result = new List<CardFlags>();
            foreach (var card in bridgeCards)
            {
                result.Add(cardSymbols.SymbolToCardMappings[card]);
            }

            return result;
        }

        private static void ThrowOnInvalidSuitString(string[] suit, CardSymbols correctSymbols)
        {
            var incorrectString =
                suit.FirstOrDefault(
                    card =>
                    !correctSymbols.Contains(card));

            if (incorrectString != default(string))
            {
                throw new ArgumentException(string.Format("Wrong card {0}", incorrectString));
            }
        }

        /// <summary>
        /// For a CardFlag with more than one card will get the individual CardFlag instances
        /// and return as an IEnumerable
        /// </summary>
        public static List<CardFlags> ToIndividualCards(this CardFlags suit)
        {
            var result = new List<CardFlags>();

            foreach (CardFlags card in suit.GetSetFlags())
            {
                result.Add(card);
            }
            return result;
        }

        /// <summary>
        /// Converts a IEnumerable of CardFlags to a whole suit
        /// CardFlags
        /// </summary>
        public static CardFlags ToSuit(this IEnumerable<CardFlags> cards)
        {
            if (cards == null)
            {
                return CardFlags.Void;
            }
            return cards.Condense();
        }

        public static CardFlags ToCardFlags(this int? value)
        {
            // Converts through ToInteger, so the flags hold whatever integer that gives for null.
            return (CardFlags)(value.ToInteger());
        }

        public static CardFlags ToCardFlags(this CardFlags? value)
        {
            return value.GetValueOrDefault();
        }

        /// <summary>
        /// Counts 4-3-2-1 for A, K, Q, J; e.g. AQJ gives 4 + 2 + 1 = 7, and the Ten adds 0.
        /// </summary>
        public static int GetHonourCountPoints(this CardFlags suit)
        {
            int result = 0;
            if (suit.HasFlag(CardFlags.Ace))
            {
                result += HonourCountingPoints[CardFlags.Ace];
            }

            if (suit.HasFlag(CardFlags.King))
            {
                result += HonourCountingPoints[CardFlags.King];
            }

            if (suit.HasFlag(CardFlags.Queen))
            {
                result += HonourCountingPoints[CardFlags.Queen];
            }

            if (suit.HasFlag(CardFlags.Jack))
            {
                result += HonourCountingPoints[CardFlags.Jack];
            }

            if (suit.HasFlag(CardFlags.Ten))
            {
                result += HonourCountingPoints[CardFlags.Ten];
            }

            return result;
        }

        /// <summary>
        /// A dictionary of honour count points based on the PlayerDirection
        /// e.g. result[PlayerDirection.East] is the honour point count for the 
        /// East hand.
        /// </summary>
        public static Dictionary<PlayerDirection, int> GetHonourCountPointsDictionary(this BridgeHandrecord handrecord)
        {
            var result = new Dictionary<PlayerDirection, int>();
            foreach (var playerDirection in new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West })
            {
                var honourCountValue = 0;
                foreach (var suit in new[] { Suit.Clubs, Suit.Diamonds, Suit.Hearts, Suit.Spades })
                {
                    // A suit that is not set counts as a void and adds 0 points.
                    honourCountValue += handrecord.GetSuit(playerDirection, suit).GetValueOrDefault().GetHonourCountPoints();
                }

                result.Add(playerDirection,honourCountValue);
            }

            return result;
        }


        /// <summary>
        /// Converts a board number to a dealer position
        /// e.g. Board number 1 -> North (dealer), 2 -> East, 3 -> South, 4 -> West, 5 -> North, etc.
        /// </summary>
        public static PlayerDirection GetDealer(this int boardNumber)
        {
            // Board numbers start at 1, so zero or less cannot have a dealer.
            if (boardNumber <= 0)
            {
                throw new ArgumentOutOfRangeException("Board number must be greater than zero.");
            }
            // Dealer rotates every 4 boards: board 6 gives ((6-1)%4)+1 = 2, which is East.
            switch(((boardNumber-1)%4)+1)
            {
                case 1: return PlayerDirection.North;
                case 2: return PlayerDirection.East;
                case 3: return PlayerDirection.South;
                case 4: return PlayerDirection.West;
                default: throw new ArgumentException("This cannot happen.");
            }
        }


    }
}
