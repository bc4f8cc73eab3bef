using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using DomainTypes;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// One dealt board: sixteen suit holdings (four players by four suits), dealer, vulnerability,
    /// board and section numbers, twenty solver trick counts, par score and optimal contracts.
    /// Equality and hashing look only at the cards, dealer and vulnerability.
    /// </summary>
    public class BridgeHandrecord : IEquatable<BridgeHandrecord>
    {
        /// <summary>
        /// The ace hcp.
        /// </summary>
        public const int AceHCP = 4;

        /// <summary>
        /// The king hcp.
        /// </summary>
        public const int KingHCP = 3;

        /// <summary>
        /// The queen hcp.
        /// </summary>
        public const int QueenHCP = 2;

        /// <summary>
        /// The jack hcp.
        /// </summary>
        public const int JackHCP = 1;

        /// <summary>
        /// The ten hcp.
        /// </summary>
        public const int TenHCP = 0;


        /// <summary>
        ///   Gets or sets the dealer.
        /// </summary>
        public PlayerDirection Dealer { get; set; }

        /// <summary>
        ///   Gets or sets the vulnerability.
        /// </summary>
        public VulnerabilityFlags Vulnerability { get; set; }

        /// <summary>
        ///   Gets or sets the board number.
        /// </summary>
        public int? BoardNumber { get; set; }

        /// <summary>
        ///   Gets or sets the handrecord number.
        /// </summary>
        public int? HandrecordNumber { get; set; }

        /// <summary>
        ///  Gets or sets North's spades.
        /// </summary>
        public CardFlags? NorthSpades { get; set; }

        /// <summary>
        ///   Gets or sets North's hearts.
        /// </summary>
        public CardFlags? NorthHearts { get; set; }

        /// <summary>
        ///   Gets or sets North's diamonds.
        /// </summary>
        public CardFlags? NorthDiamonds { get; set; }

        /// <summary>
        ///   Gets or sets North's clubs.
        /// </summary>
        public CardFlags? NorthClubs { get; set; }

        /// <summary>
        /// Gets or sets East's spades.
        /// </summary>
        public CardFlags? EastSpades { get; set; }

        /// <summary>
        /// Gets or sets East's hearts.
        /// </summary>
        public CardFlags? EastHearts { get; set; }

        /// <summary>
        /// Gets or sets East's diamonds.
        /// </summary>
        public CardFlags? EastDiamonds { get; set; }

        /// <summary>
        /// Gets or sets East's clubs.
        /// </summary>
        public CardFlags? EastClubs { get; set; }


        /// <summary>
        ///   Gets or sets South's spades.
        /// </summary>
        public CardFlags? SouthSpades { get; set; }

        /// <summary>
        ///   Gets or sets South's hearts.
        /// </summary>
        public CardFlags? SouthHearts { get; set; }

        /// <summary>
        ///   Gets or sets South's diamonds.
        /// </summary>
        public CardFlags? SouthDiamonds { get; set; }

        /// <summary>
        ///   Gets or sets South's clubs.
        /// </summary>
        public CardFlags? SouthClubs { get; set; }

        /// <summary>
        /// Gets or sets West's spades.
        /// </summary>
        public CardFlags? WestSpades { get; set; }

        /// <summary>
        /// Gets or sets West's hearts.
        /// </summary>
        public CardFlags? WestHearts { get; set; }

        /// <summary>
        /// Gets or sets West's diamonds.
        /// </summary>
        public CardFlags? WestDiamonds { get; set; }

        /// <summary>
        /// Gets or sets West's clubs.
        /// </summary>
        public CardFlags? WestClubs { get; set; }

        /// <summary>
        ///   The optimal tricks north no trump.
        /// </summary>
        public int? OptimalTricksNorthNoTrump { get; set; }

        /// <summary>
        ///   The optimal tricks north spades.
        /// </summary>
        public int? OptimalTricksNorthSpades { get; set; }

        /// <summary>
        ///   The optimal tricks north hearts.
        /// </summary>
        public int? OptimalTricksNorthHearts { get; set; }

        /// <summary>
        ///   The optimal tricks north diamonds.
        /// </summary>
        public int? OptimalTricksNorthDiamonds { get; set; }

        /// <summary>
        ///   The optimal clubs north.
        /// </summary>
        public int? OptimalTricksNorthClubs { get; set; }

        /// <summary>
        ///   The optimal tricks east no trump.
        /// </summary>
        public int? OptimalTricksEastNoTrump { get; set; }

        /// <summary>
        ///   The optimal tricks east spades.
        /// </summary>
        public int? OptimalTricksEastSpades { get; set; }

        /// <summary>
        ///   The optimal tricks east hearts.
        /// </summary>
        public int? OptimalTricksEastHearts { get; set; }

        /// <summary>
        ///   The optimal tricks east diamonds.
        /// </summary>
        public int? OptimalTricksEastDiamonds { get; set; }

        /// <summary>
        ///   The optimal clubs east.
        /// </summary>
        public int? OptimalTricksEastClubs { get; set; }

        /// <summary>
        ///   The optimal tricks south no trump.
        /// </summary>
        public int? OptimalTricksSouthNoTrump { get; set; }

        /// <summary>
        ///   The optimal tricks south spades.
        /// </summary>
        public int? OptimalTricksSouthSpades { get; set; }

        /// <summary>
        ///   The optimal tricks south hearts.
        /// </summary>
        public int? OptimalTricksSouthHearts { get; set; }

        /// <summary>
        ///   The optimal tricks south diamonds.
        /// </summary>
        public int? OptimalTricksSouthDiamonds { get; set; }

        /// <summary>
        ///   The optimal clubs south.
        /// </summary>
        public int? OptimalTricksSouthClubs { get; set; }


        /// <summary>
        ///   The optimal tricks west no trump.
        /// </summary>
        public int? OptimalTricksWestNoTrump { get; set; }

        /// <summary>
        ///   The optimal tricks west spades.
        /// </summary>
        public int? OptimalTricksWestSpades { get; set; }

        /// <summary>
        ///   The optimal tricks west hearts.
        /// </summary>
        public int? OptimalTricksWestHearts { get; set; }

        /// <summary>
        ///   The optimal tricks west diamonds.
        /// </summary>
        public int? OptimalTricksWestDiamonds { get; set; }

        /// <summary>
        ///   The optimal clubs west.
        /// </summary>
        public int? OptimalTricksWestClubs { get; set; }

        /// <summary>
        /// The optimal tricks as an array
        /// </summary>
        /// <returns>
        /// The <see name="IEnumerable"/>.
        /// </returns>
        public IEnumerable<int?> OptimalTricks()
        {
            // The order is East, South, West, North, and within each player clubs, diamonds,
            // hearts, spades, no trump: twenty entries.
            return new int?[]
                       {
                           this.OptimalTricksEastClubs,
                           this.OptimalTricksEastDiamonds,
                           this.OptimalTricksEastHearts,
                           this.OptimalTricksEastSpades,
                           this.OptimalTricksEastNoTrump,

                           this.OptimalTricksSouthClubs,
                           this.OptimalTricksSouthDiamonds,
                           this.OptimalTricksSouthHearts,
                           this.OptimalTricksSouthSpades,
                           this.OptimalTricksSouthNoTrump,

                           this.OptimalTricksWestClubs,
                           this.OptimalTricksWestDiamonds,
                           this.OptimalTricksWestHearts,
                           this.OptimalTricksWestSpades,
                           this.OptimalTricksWestNoTrump,

                           this.OptimalTricksNorthClubs,
                           this.OptimalTricksNorthDiamonds,
                           this.OptimalTricksNorthHearts,
                           this.OptimalTricksNorthSpades,
                           this.OptimalTricksNorthNoTrump
                       };
        }

        /// <summary>
        /// Collection of optimal tricks keyed by people players x denominations
        /// </summary>
        /// <returns>
        /// The <see name="Dictionary"/>.
        /// </returns>
        public Dictionary<(PlayerDirection, Denomination), int?> GetOptimalTricksDictionary()
        {
            // There are twenty keys, one per player and denomination.
            return new Dictionary<(PlayerDirection, Denomination), int?>
                   {
                       { (PlayerDirection.North, Denomination.Clubs), OptimalTricksNorthClubs },
                       { (PlayerDirection.North, Denomination.Diamonds), OptimalTricksNorthDiamonds },
                       { (PlayerDirection.North, Denomination.Hearts), OptimalTricksNorthHearts },
                       { (PlayerDirection.North, Denomination.Spades), OptimalTricksNorthSpades },
                       { (PlayerDirection.North, Denomination.NoTrump), OptimalTricksNorthNoTrump },
                       { (PlayerDirection.East, Denomination.Clubs), OptimalTricksEastClubs },
                       { (PlayerDirection.East, Denomination.Diamonds), OptimalTricksEastDiamonds },
                       { (PlayerDirection.East, Denomination.Hearts), OptimalTricksEastHearts },
                       { (PlayerDirection.East, Denomination.Spades), OptimalTricksEastSpades },
                       { (PlayerDirection.East, Denomination.NoTrump), OptimalTricksEastNoTrump },
                       { (PlayerDirection.South, Denomination.Clubs), OptimalTricksSouthClubs },
                       { (PlayerDirection.South, Denomination.Diamonds), OptimalTricksSouthDiamonds },
                       { (PlayerDirection.South, Denomination.Hearts), OptimalTricksSouthHearts },
                       { (PlayerDirection.South, Denomination.Spades), OptimalTricksSouthSpades },
                       { (PlayerDirection.South, Denomination.NoTrump), OptimalTricksSouthNoTrump },
                       { (PlayerDirection.West, Denomination.Clubs), OptimalTricksWestClubs },
                       { (PlayerDirection.West, Denomination.Diamonds), OptimalTricksWestDiamonds },
                       { (PlayerDirection.West, Denomination.Hearts), OptimalTricksWestHearts },
                       { (PlayerDirection.West, Denomination.Spades), OptimalTricksWestSpades },
                       { (PlayerDirection.West, Denomination.NoTrump), OptimalTricksWestNoTrump }
                   };
        }

        /// <summary>
        /// Validate that each player-denomination combination has one number of tricks.
        /// </summary>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool HasCalculatedOptimalTricks()
        {
            // A single null among the twenty counts makes this false.
            return this.OptimalTricks().All(ot => ot.HasValue);
        }

        /// <summary>
        ///   The parscore.
        /// </summary>
        public int? ParScore { get; set; }

        /// <summary>
        ///   The hand's optimal contracts in a string format as WE-DDS defines them.
        /// </summary>
        public string OptimalContracts { get; set; }

        /// <summary>
        /// Gets or sets which section this hand was played in.
        /// </summary>
        public int SectionNumber { get; set; }

        #region GetSuit and SetSuit
        /// <summary>
        /// Index into player+suit composites held as properties
        /// </summary>
        /// <param name="player">
        /// The player.
        /// </param>
        /// <param name="suit">
        /// The suit.
        /// </param>
        /// <returns>
        /// The <see cref="CardFlags"/>.
        /// </returns>
        public CardFlags? GetSuit(PlayerDirection player, Suit suit)
        {
            // An unrecognised player or suit returns null, which cannot be told apart from an
            // unassigned holding.
            switch (player)
            {
                case PlayerDirection.North:
                    switch (suit)
                    {
                        case Suit.Spades:
                            return this.NorthSpades;
                        case Suit.Hearts:
                            return this.NorthHearts;
                        case Suit.Diamonds:
                            return this.NorthDiamonds;
                        case Suit.Clubs:
                            return this.NorthClubs;
                        default:
                            return null;
                    }
                case PlayerDirection.East:
                    switch (suit)
                    {
                        case Suit.Spades:
                            return this.EastSpades;
                        case Suit.Hearts:
                            return this.EastHearts;
                        case Suit.Diamonds:
                            return this.EastDiamonds;
                        case Suit.Clubs:
                            return this.EastClubs;
                        default:
                            return null;
                    }
                case PlayerDirection.South:
                    switch (suit)
                    {
                        case Suit.Spades:
                            return this.SouthSpades;
                        case Suit.Hearts:
                            return this.SouthHearts;
                        case Suit.Diamonds:
                            return this.SouthDiamonds;
                        case Suit.Clubs:
                            return this.SouthClubs;
                        default:
                            return null;
                    }
                case PlayerDirection.West:
                    switch (suit)
                    {
                        case Suit.Spades:
                            return this.WestSpades;
                        case Suit.Hearts:
                            return this.WestHearts;
                        case Suit.Diamonds:
                            return this.WestDiamonds;
                        case Suit.Clubs:
                            return this.WestClubs;
                        default:
                            return null;
                    }
                default:
                    return null;
            }
        }

        /// <summary>
        /// Setter for one suit of one player's cards to an integer value
        /// </summary>
        /// <param name="player">
        /// The player.
        /// </param>
        /// <param name="suit">
        /// The suit.
        /// </param>
        /// <param name="value">
        /// The value.
        /// </param>
        public void SetSuit(PlayerDirection player, Suit suit, CardFlags? value)
        {
            // An unrecognised player or suit is ignored, and nothing is assigned.
            switch (player)
            {
                case PlayerDirection.North:
                    switch (suit)
                    {
                        case Suit.Spades:
                            this.NorthSpades = value;
                            break;
                        case Suit.Hearts:
                            this.NorthHearts = value;
                            break;
                        case Suit.Diamonds:
                            this.NorthDiamonds = value;
                            break;
                        case Suit.Clubs:
                            this.NorthClubs = value;
                            break;
                    }
                    break;
                case PlayerDirection.East:
                    switch (suit)
                    {
                        case Suit.Spades:
                            this.EastSpades = value;
                            break;
                        case Suit.Hearts:
                            this.EastHearts = value;
                            break;
                        case Suit.Diamonds:
                            this.EastDiamonds = value;
                            break;
                        case Suit.Clubs:
                            this.EastClubs = value;
                            break;
                    }
                    break;
                case PlayerDirection.South:
                    switch (suit)
                    {
                        case Suit.Spades:
                            this.SouthSpades = value;
                            break;
                        case Suit.Hearts:
                            this.SouthHearts = value;
                            break;
                        case Suit.Diamonds:
                            this.SouthDiamonds = value;
                            break;
                        case Suit.Clubs:
                            this.SouthClubs = value;
                            break;
                    }
                    break;
                case PlayerDirection.West:
                    switch (suit)
                    {
                        case Suit.Spades:
                            this.WestSpades = value;
                            break;
                        case Suit.Hearts:
                            this.WestHearts = value;
                            break;
                        case Suit.Diamonds:
                            this.WestDiamonds = value;
                            break;
                        case Suit.Clubs:
                            this.WestClubs = value;
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Getter for the next suit or cards of all four players' cards
        /// </summary>
        /// <example>
        /// The example below shows how the original enumerators are combined into a single suit of cards.
        /// <code>
        /// foreach (BridgeCards value in handRecord.NextSuitOfCards())
        /// {
        ///     var owner = value.Owner;
        /// var suit = value.Suit; // only one player at a time
        /// var cardValue = value.Value; // either null or a CardFlags enumeration
        /// }
        /// </code>
        /// </example>
        /// <returns>
        /// The <see cref="IEnumerable"/>.
        /// </returns>
        public IEnumerable<BridgeCards> NextSuitOfCards()
        {
            // The order is North, East, South, West, and within each player spades, hearts,
            // diamonds, clubs. This matches NextSuitOfValues and CreateCardsArray.
            foreach (PlayerDirection player in new[]
                                               {
                                                   PlayerDirection.North,
                                                   PlayerDirection.East,
                                                   PlayerDirection.South,
                                                   PlayerDirection.West
                                               })
            {
                foreach (
                    Suit suit in new[]
                                   {
                                       Suit.Spades,
                                       Suit.Hearts,
                                       Suit.Diamonds,
                                       Suit.Clubs
                                   })
                {
                    // Null holdings are skipped, so they yield no cards.
                    var holding = this.GetSuit(player, suit);
                    if (holding.HasValue)
                    {
                        foreach (CardFlags value in holding.Value.ToIndividualCards())
                        {
                            yield return new BridgeCards(suit, value, player);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Getter for the next suit or cards of all four players cards
        /// </summary>
        /// <example>
        /// The sample below shows how each player's held was converted into values
        /// <code>
        /// foreach (CardFlags? value in hr.NextSuitOfValues())
        ///     {
        ///         switch (++counter)
        ///         {
        ///             case 1:
        ///                 Assert.AreEqual(value, hr.NorthSpades);
        ///                 break;
        ///             case 2:
        ///                 Assert.AreEqual(value, hr.NorthHearts);
        ///                 break;
        ///             case 3:
        ///                 Assert.AreEqual(value, hr.NorthDiamonds);
        ///                 break;
        ///             case 4:
        ///                 Assert.AreEqual(value, hr.NorthClubs);
        ///                 break;
        ///             case 5:
        ///                 Assert.AreEqual(value, hr.EastSpades);
        ///                 break;
        ///             case 6:
        ///                 Assert.AreEqual(value, hr.EastHearts);
        ///                 break;
        ///             case 7:
        ///                 Assert.AreEqual(value, hr.EastDiamonds);
        ///                 break;
        ///             case 8:
        ///                 Assert.AreEqual(value, hr.EastClubs);
        ///                 break;
        ///             case 9:
        ///                 Assert.AreEqual(value, hr.SouthSpades);
        ///                 break;
        ///             case 10:
        ///                 Assert.AreEqual(value, hr.SouthHearts);
        ///                 break;
        ///             case 11:
        ///                 Assert.AreEqual(value, hr.SouthDiamonds);
        ///                 break;
        ///             case 12:
        ///                 Assert.AreEqual(value, hr.SouthClubs);
        ///                 break;
        ///             case 13:
        ///                 Assert.AreEqual(value, hr.WestSpades);
        ///                 break;
        ///             case 14:
        ///                 Assert.AreEqual(value, hr.WestHearts);
        ///                 break;
        ///             case 15:
        ///                 Assert.AreEqual(value, hr.WestDiamonds);
        ///                 break;
        ///             case 16:
        ///                 Assert.AreEqual(value, hr.WestClubs);
        ///                 break;
        ///         }
        ///     }
        ///     Assert.AreEqual(16, counter);
        /// </code>
        /// </example>
        /// <returns>
        /// The <see cref="IEnumerable"/>.
        /// </returns>
        public IEnumerable<CardFlags?> NextSuitOfValues()
        {
            // This always yields sixteen values, nulls included, in the same player and suit order
            // as NextSuitOfCards.
            foreach (PlayerDirection player in new[]
                                               {
                                                   PlayerDirection.North,
                                                   PlayerDirection.East,
                                                   PlayerDirection.South,
                                                   PlayerDirection.West
                                               })
            {
                foreach (
                    Suit s in new[]
                                  {
                                      Suit.Spades,
                                      Suit.Hearts,
                                      Suit.Diamonds,
                                      Suit.Clubs
                                  })
                {
                    yield return this.GetSuit(player, s);
                }
            }
        }

        /// <summary>
        /// Compute a dictionary of the owners by suit and card value.
        /// </summary>
        /// <returns>
        /// The <see cref="Dictionary"/>.
        /// </returns>
        public Dictionary<(Suit, CardFlags?), PlayerDirection> GetOwnerForCards()
        {
            // The key pairs suit with card, so the same rank in different suits is fine.
            // ToDictionary throws ArgumentException if one card of one suit is listed under two
            // players.
            return this.NextSuitOfCards().ToDictionary(c => (c.Suit, c.Value), c => c.Owner);
        }

        /// <summary>
        /// Is the hand record populated with cards?
        /// </summary>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool IsNotEmptyAndValid()
        {
            // valid if 13 cards
            // of each suit
            // each owned by a different player

            const CardFlags AllCards = CardFlags.Ace | CardFlags.King | CardFlags.Queen | CardFlags.Jack | CardFlags.Ten | CardFlags.Nine | CardFlags.Eight | CardFlags.Seven | CardFlags.Six | CardFlags.Five | CardFlags.Four | CardFlags.Three | CardFlags.Two;

            // These are lifted nullable ORs. If any one hand's holding is null, the whole result
            // is null and fails the comparison below, so an unassigned suit makes the deal
            // invalid.
            var spadesSuit = this.NorthSpades | this.EastSpades | this.SouthSpades | this.WestSpades;
            var heartsSuit = this.NorthHearts | this.EastHearts | this.SouthHearts | this.WestHearts;
            var diamondsSuit = this.NorthDiamonds | this.EastDiamonds | this.SouthDiamonds | this.WestDiamonds;
            var clubsSuit = this.NorthClubs | this.EastClubs | this.SouthClubs | this.WestClubs;

            // Each suit's union must hold all thirteen cards. Together with the thirteen-card
            // check per hand below, that gives 52 cards over 52 places, so no card can sit in two
            // hands.
            if (spadesSuit != AllCards || heartsSuit != AllCards || diamondsSuit != AllCards || clubsSuit != AllCards)
            {
                return false;
            }

            // Each hand must hold exactly thirteen cards across its four suits.
            if (EnumExtensions.NumberOfCards(this.NorthSpades) + EnumExtensions.NumberOfCards(this.NorthHearts) + EnumExtensions.NumberOfCards(this.NorthDiamonds) + EnumExtensions.NumberOfCards(this.NorthClubs) != 13)
            {
                return false;
            }

            if (EnumExtensions.NumberOfCards(this.EastSpades) + EnumExtensions.NumberOfCards(this.EastHearts) + EnumExtensions.NumberOfCards(this.EastDiamonds) + EnumExtensions.NumberOfCards(this.EastClubs) != 13)
            {
                return false;
            }


            if (EnumExtensions.NumberOfCards(this.SouthSpades) + EnumExtensions.NumberOfCards(this.SouthHearts) + EnumExtensions.NumberOfCards(this.SouthDiamonds) + EnumExtensions.NumberOfCards(this.SouthClubs) != 13)
            {
                return false;
            }

            if (EnumExtensions.NumberOfCards(this.WestSpades) + EnumExtensions.NumberOfCards(this.WestHearts) + EnumExtensions.NumberOfCards(this.WestDiamonds) + EnumExtensions.NumberOfCards(this.WestClubs) != 13)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region GetOptimalTricks and SetOptimalTricks

        /// <summary>
        /// The optimal tricks.
        /// </summary>
        /// <param name="player">
        /// The player.
        /// </param>
        /// <param name="denomination">
        /// The denomination.
        /// </param>
        /// <returns>
        /// The <see cref="int"/>.
        /// </returns>
        public int? GetOptimalTricks(PlayerDirection player, Denomination denomination)
        {
            // An unrecognised player or denomination returns null, the same as a count not yet
            // calculated.
            switch (player)
            {
                case PlayerDirection.North:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            return this.OptimalTricksNorthSpades;
                        case Denomination.Hearts:
                            return this.OptimalTricksNorthHearts;
                        case Denomination.Diamonds:
                            return this.OptimalTricksNorthDiamonds;
                        case Denomination.Clubs:
                            return this.OptimalTricksNorthClubs;
                        case Denomination.NoTrump:
                            return this.OptimalTricksNorthNoTrump;
                        default:
                            return null;
                    }
                case PlayerDirection.East:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            return this.OptimalTricksEastSpades;
                        case Denomination.Hearts:
                            return this.OptimalTricksEastHearts;
                        case Denomination.Diamonds:
                            return this.OptimalTricksEastDiamonds;
                        case Denomination.Clubs:
                            return this.OptimalTricksEastClubs;
                        case Denomination.NoTrump:
                            return this.OptimalTricksEastNoTrump;
                        default:
                            return null;
                    }
                case PlayerDirection.South:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            return this.OptimalTricksSouthSpades;
                        case Denomination.Hearts:
                            return this.OptimalTricksSouthHearts;
                        case Denomination.Diamonds:
                            return this.OptimalTricksSouthDiamonds;
                        case Denomination.Clubs:
                            return this.OptimalTricksSouthClubs;
                        case Denomination.NoTrump:
                            return this.OptimalTricksSouthNoTrump;
                        default:
                            return null;
                    }
                case PlayerDirection.West:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            return this.OptimalTricksWestSpades;
                        case Denomination.Hearts:
                            return this.OptimalTricksWestHearts;
                        case Denomination.Diamonds:
                            return this.OptimalTricksWestDiamonds;
                        case Denomination.Clubs:
                            return this.OptimalTricksWestClubs;
                        case Denomination.NoTrump:
                            return this.OptimalTricksWestNoTrump;
                        default:
                            return null;
                    }
                default:
                    return null;
            }
        }

        /// <summary>
        /// The set optimal tricks.
        /// </summary>
        /// <param name="player">
        /// The player.
        /// </param>
        /// <param name="denomination">
        /// The denomination.
        /// </param>
        /// <param name="value">
        /// The value.
        /// </param>
        public void SetOptimalTricks(PlayerDirection player, Denomination denomination, int? value)
        {
            // An unrecognised player or denomination is ignored, and nothing is assigned.
            switch (player)
            {
                case PlayerDirection.North:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            this.OptimalTricksNorthSpades = value;
                            break;
                        case Denomination.Hearts:
                            this.OptimalTricksNorthHearts = value;
                            break;
                        case Denomination.Diamonds:
                            this.OptimalTricksNorthDiamonds = value;
                            break;
                        case Denomination.Clubs:
                            this.OptimalTricksNorthClubs = value;
                            break;
                        case Denomination.NoTrump:
                            this.OptimalTricksNorthNoTrump = value;
                            break;
                    }
                    break;
                case PlayerDirection.East:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            this.OptimalTricksEastSpades = value;
                            break;
                        case Denomination.Hearts:
                            this.OptimalTricksEastHearts = value;
                            break;
                        case Denomination.Diamonds:
                            this.OptimalTricksEastDiamonds = value;
                            break;
                        case Denomination.Clubs:
                            this.OptimalTricksEastClubs = value;
                            break;
                        case Denomination.NoTrump:
                            this.OptimalTricksEastNoTrump = value;
                            break;
                    }
                    break;
                case PlayerDirection.South:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            this.OptimalTricksSouthSpades = value;
                            break;
                        case Denomination.Hearts:
                            this.OptimalTricksSouthHearts = value;
                            break;
                        case Denomination.Diamonds:
                            this.OptimalTricksSouthDiamonds = value;
                            break;
                        case Denomination.Clubs:
                            this.OptimalTricksSouthClubs = value;
                            break;
                        case Denomination.NoTrump:
                            this.OptimalTricksSouthNoTrump = value;
                            break;
                    }
                    break;
                case PlayerDirection.West:
                    switch (denomination)
                    {
                        case Denomination.Spades:
                            this.OptimalTricksWestSpades = value;
                            break;
                        case Denomination.Hearts:
                            this.OptimalTricksWestHearts = value;
                            break;
                        case Denomination.Diamonds:
                            this.OptimalTricksWestDiamonds = value;
                            break;
                        case Denomination.Clubs:
                            this.OptimalTricksWestClubs = value;
                            break;
                        case Denomination.NoTrump:
                            this.OptimalTricksWestNoTrump = value;
                            break;
                    }
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Does a handrecord have any suits that are empty (Void) or NULL (unassigned)
        /// </summary>
        /// <value>Boolean value indicating that it is empty</value>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool IsEmpty
        {
            get
            {
                // True both for a never-filled record and for one set by ClearToVoids. A single
                // held card anywhere makes it false.
                return this.NextSuitOfValues().All(suit => suit == null || suit == CardFlags.Void);
            }
        }

        /// <summary>
        /// Copies suits in file to another hand record
        /// </summary>
        /// <param name="target">
        /// The target.
        /// </param>
        public void CopySuitsTo(BridgeHandrecord target)
        {
            foreach (BridgeCards card in this.NextSuitOfCards())
            {
                target.SetSuit(card.Owner, card.Suit, this.GetSuit(card.Owner, card.Suit));
            }
        }

        /// <summary>
        /// Copy Optimal Tricks to target hand record
        /// </summary>
        /// <param name="target">
        /// The target.
        /// </param>
        public void CopyOptimalTricksTo(BridgeHandrecord target)
        {
            // All twenty counts are copied, nulls included, so the target's existing counts are
            // overwritten.
            foreach (PlayerDirection player in new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West })
            {
                foreach (Denomination denomination in new[] { Denomination.Clubs, Denomination.Diamonds, Denomination.Hearts, Denomination.Spades, Denomination.NoTrump })
                {
                    target.SetOptimalTricks(player, denomination, this.GetOptimalTricks(player, denomination));
                }
            }
        }

        /// <summary>
        /// Create an array of Cards from this handrecord
        /// </summary>
        /// <returns>
        /// The <see cref="int[,]"/>.
        /// </returns>
        public int[,] CreateCardsArray()
        {
            // Rows are players North, East, South, West and columns are suits spades, hearts,
            // diamonds, clubs. A null holding leaves its slot at the int default of 0.
            int[,] playerCards = new int[4, 4];
            int row = 0;
            int i = 0;
            foreach (PlayerDirection player in new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West })
            {
                foreach (Suit suit in new[] { Suit.Spades, Suit.Hearts, Suit.Diamonds, Suit.Clubs })
                {
                    CardFlags? cf = this.GetSuit(player, suit);
                    if (cf.HasValue)
                    {
                        playerCards[row, i] = (int)cf.Value;
                    }

                    i++;
                }

                // The column index restarts for each player, and the row moves on to the next
                // player.
                i = 0;
                row++;
            }

            return playerCards;
        }

        /// <summary>
        /// Create an array of denominations to players with the number of tricks in each slot
        /// </summary>
        /// <returns>
        /// The array of nullable trick counts.
        /// </returns>
        public int?[,] CreateOptimalContractsArray()
        {
            // The array is indexed [denomination, player]. Rows run no trump, spades, hearts,
            // diamonds, clubs, and columns run North, East, South, West, so results[1, 2] holds
            // South's spades. Missing counts stay null.
            int?[,] results = new int?[5, 4];
            int row = 0;
            int i = 0;
            foreach (PlayerDirection player in new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West })
            {
                foreach (Denomination denomination in new[] { Denomination.NoTrump, Denomination.Spades, Denomination.Hearts, Denomination.Diamonds, Denomination.Clubs })
                {
                    int? optimalTricks = this.GetOptimalTricks(player, denomination);
                    // The denomination index comes first and the player index second, which
                    // transposes the loop order.
                    results[i, row] = optimalTricks;
                    i++;
                }

                i = 0;
                row++;
            }

            return results;
        }

        /// <summary>
        /// Set the array of denominations to players with the number of tricks in each slot
        /// </summary>
        /// <param name="resultsByDenomination">
        /// The results by denomination.
        /// </param>
        /// <exception cref="ArgumentOutOfRangeException">
        /// </exception>
        public void SetOptimalContracts(int[,] resultsByDenomination)
        {
            // GetUpperBound returns the last index, so this accepts only a 5 by 4 array: five
            // denomination rows, four player columns.
            if (resultsByDenomination.GetUpperBound(0) != 4 || resultsByDenomination.GetUpperBound(1) != 3)
            {
                throw new ArgumentOutOfRangeException(string.Format("The array's bounds must be 4 and 3 respectively but are {0} and {1}.", resultsByDenomination.GetUpperBound(0), resultsByDenomination.GetUpperBound(1)));
            }

            // Row order here is spades 0, hearts 1, diamonds 2, clubs 3, no trump 4. Column order
            // is North 0, East 1, South 2, West 3. For example [1, 2] is South's hearts.
            this.OptimalTricksNorthClubs = resultsByDenomination[3, 0];
            this.OptimalTricksNorthDiamonds = resultsByDenomination[2, 0];
            this.OptimalTricksNorthHearts = resultsByDenomination[1, 0];
            this.OptimalTricksNorthSpades = resultsByDenomination[0, 0];
            this.OptimalTricksNorthNoTrump = resultsByDenomination[4, 0];
            this.OptimalTricksEastClubs = resultsByDenomination[3, 1];
            this.OptimalTricksEastDiamonds = resultsByDenomination[2, 1];
            this.OptimalTricksEastHearts = resultsByDenomination[1, 1];
            this.OptimalTricksEastSpades = resultsByDenomination[0, 1];
            this.OptimalTricksEastNoTrump = resultsByDenomination[4, 1];
            this.OptimalTricksSouthClubs = resultsByDenomination[3, 2];
            this.OptimalTricksSouthDiamonds = resultsByDenomination[2, 2];
            this.OptimalTricksSouthHearts = resultsByDenomination[1, 2];
            this.OptimalTricksSouthSpades = resultsByDenomination[0, 2];
            this.OptimalTricksSouthNoTrump = resultsByDenomination[4, 2];
            this.OptimalTricksWestClubs = resultsByDenomination[3, 3];
            this.OptimalTricksWestDiamonds = resultsByDenomination[2, 3];
            this.OptimalTricksWestHearts = resultsByDenomination[1, 3];
            this.OptimalTricksWestSpades = resultsByDenomination[0, 3];
            this.OptimalTricksWestNoTrump = resultsByDenomination[4, 3];
        }

        /// <summary>
        /// Reset a hand record to NUll suits, and number of tricks
        /// </summary>
        public void Clear()
        {
            // Only holdings and trick counts are reset. Dealer, vulnerability, board, handrecord
            // and section numbers, par score and optimal contracts keep their values.
            this.NorthSpades = null;
            this.NorthHearts = null;
            this.NorthDiamonds = null;
            this.NorthClubs = null;

            this.SouthSpades = null;
            this.SouthHearts = null;
            this.SouthDiamonds = null;
            this.SouthClubs = null;

            this.EastSpades = null;
            this.EastHearts = null;
            this.EastDiamonds = null;
            this.EastClubs = null;

            this.WestSpades = null;
            this.WestHearts = null;
            this.WestDiamonds = null;
            this.WestClubs = null;

            this.OptimalTricksNorthNoTrump = null;
            this.OptimalTricksNorthSpades = null;
            this.OptimalTricksNorthHearts = null;
            this.OptimalTricksNorthDiamonds = null;
            this.OptimalTricksNorthClubs = null;

            this.OptimalTricksSouthNoTrump = null;
            this.OptimalTricksSouthSpades = null;
            this.OptimalTricksSouthHearts = null;
            this.OptimalTricksSouthDiamonds = null;
            this.OptimalTricksSouthClubs = null;

            this.OptimalTricksEastNoTrump = null;
            this.OptimalTricksEastSpades = null;
            this.OptimalTricksEastHearts = null;
            this.OptimalTricksEastDiamonds = null;
            this.OptimalTricksEastClubs = null;

            this.OptimalTricksWestNoTrump = null;
            this.OptimalTricksWestSpades = null;
            this.OptimalTricksWestHearts = null;
            this.OptimalTricksWestDiamonds = null;
            this.OptimalTricksWestClubs = null;
        }

        /// <summary>
        /// Reset a hand record to a Void for suits and clear out number of tricks
        /// </summary>
        public void ClearToVoids()
        {
            // Void differs from null: both satisfy IsEmpty, but only null holdings make the lifted
            // ORs in IsNotEmptyAndValid null.
            this.NorthSpades = CardFlags.Void;
            this.NorthHearts = CardFlags.Void;
            this.NorthDiamonds = CardFlags.Void;
            this.NorthClubs = CardFlags.Void;

            this.SouthSpades = CardFlags.Void;
            this.SouthHearts = CardFlags.Void;
            this.SouthDiamonds = CardFlags.Void;
            this.SouthClubs = CardFlags.Void;

            this.EastSpades = CardFlags.Void;
            this.EastHearts = CardFlags.Void;
            this.EastDiamonds = CardFlags.Void;
            this.EastClubs = CardFlags.Void;

            this.WestSpades = CardFlags.Void;
            this.WestHearts = CardFlags.Void;
            this.WestDiamonds = CardFlags.Void;
            this.WestClubs = CardFlags.Void;

            this.OptimalTricksNorthNoTrump = null;
            this.OptimalTricksNorthSpades = null;
            this.OptimalTricksNorthHearts = null;
            this.OptimalTricksNorthDiamonds = null;
            this.OptimalTricksNorthClubs = null;

            this.OptimalTricksSouthNoTrump = null;
            this.OptimalTricksSouthSpades = null;
            this.OptimalTricksSouthHearts = null;
            this.OptimalTricksSouthDiamonds = null;
            this.OptimalTricksSouthClubs = null;

            this.OptimalTricksEastNoTrump = null;
            this.OptimalTricksEastSpades = null;
            this.OptimalTricksEastHearts = null;
            this.OptimalTricksEastDiamonds = null;
            this.OptimalTricksEastClubs = null;

            this.OptimalTricksWestNoTrump = null;
            this.OptimalTricksWestSpades = null;
            this.OptimalTricksWestHearts = null;
            this.OptimalTricksWestDiamonds = null;
            this.OptimalTricksWestClubs = null;
        }

        /// <summary>
        /// Create a clone of the hand record
        /// </summary>
        /// <returns>
        /// The <see cref="BridgeHandrecord"/>.
        /// </returns>
        public BridgeHandrecord Clone()
        {
            // This is a shallow memberwise copy.
            return (BridgeHandrecord)this.MemberwiseClone();
        }

        #region Hash and Equality

        /// <summary>
        /// The get hash code.
        /// </summary>
        /// <returns>
        /// The <see cref="int"/>.
        /// </returns>
        public override int GetHashCode()
        {
            // The hash is computed from the current holdings on every call, so it follows later
            // changes to the holdings.
            // Multiplication may overflow, and unchecked lets it wrap instead of throwing.
            unchecked
            {
                // Only four holdings feed the hash, one per player. Equal records share all of
                // them, so equal records still hash alike.
                int hash = 23;
                hash = (hash * 31) + (int)this.NorthClubs.ToCardFlags();
                hash = (hash * 31) + (int)this.EastDiamonds.ToCardFlags();
                hash = (hash * 31) + (int)this.SouthHearts.ToCardFlags();
                hash = (hash * 31) + (int)this.WestSpades.ToCardFlags();
                return hash;
            }
        }

        /// <summary>
        /// The equals.
        /// </summary>
        /// <param name="obj">
        /// The obj.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public override bool Equals(object obj)
        {
            // A non-BridgeHandrecord becomes null through as, so it compares unequal.
            return this.Equals(obj as BridgeHandrecord);
        }

        /// <summary>
        /// The equals.
        /// </summary>
        /// <param name="other">
        /// The other.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool Equals(BridgeHandrecord other)
        {
            // This uses the overloaded ==, which returns true here only when other is a null
            // reference.
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // All sixteen holdings, dealer and vulnerability must match. Board and section
            // numbers, trick counts, par score and contracts are ignored.
            if (this.NorthClubs.Equals(other.NorthClubs) && this.NorthDiamonds.Equals(other.NorthDiamonds) && this.NorthHearts.Equals(other.NorthHearts) && this.NorthSpades.Equals(other.NorthSpades) && this.EastClubs.Equals(other.EastClubs) && this.EastDiamonds.Equals(other.EastDiamonds) && this.EastHearts.Equals(other.EastHearts) && this.EastSpades.Equals(other.EastSpades) && this.SouthClubs.Equals(other.SouthClubs) && this.SouthDiamonds.Equals(other.SouthDiamonds) && this.SouthHearts.Equals(other.SouthHearts) && this.SouthSpades.Equals(other.SouthSpades) && this.WestClubs.Equals(other.WestClubs) && this.WestDiamonds.Equals(other.WestDiamonds) && this.WestHearts.Equals(other.WestHearts) && this.WestSpades.Equals(other.WestSpades) && this.Dealer == other.Dealer && this.Vulnerability == other.Vulnerability)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The ==.
        /// </summary>
        /// <param name="left">
        /// The left.
        /// </param>
        /// <param name="right">
        /// The right.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public static bool operator ==(BridgeHandrecord left, BridgeHandrecord right)
        {
            // Two nulls or the same instance are equal. A null left side with a non-null right
            // side is unequal.
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            if (ReferenceEquals(left, null))
            {
                return false;
            }

            return left.Equals(right);
        }

        /// <summary>
        /// The !=.
        /// </summary>
        /// <param name="left">
        /// The left.
        /// </param>
        /// <param name="right">
        /// The right.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public static bool operator !=(BridgeHandrecord left, BridgeHandrecord right)
        {
            if (ReferenceEquals(left, right))
            {
                return false;
            }

            // This calls the overloaded ==, which is true here only when left is null, because the
            // same-reference case has already returned.
            if (left == null)
            {
                return true;
            }

            return !left.Equals(right);
        }

        #endregion

        /// <summary>
        /// Compute the cards of a suit that remain after the three given holdings are removed from the full suit
        /// </summary>
        /// <param name="handSuit1">
        /// The hand Suit 1.
        /// </param>
        /// <param name="handSuit2">
        /// The hand Suit 2.
        /// </param>
        /// <param name="handSuit3">
        /// The hand Suit 3.
        /// </param>
        /// <returns>
        /// The <see cref="CardFlags"/>.
        /// </returns>
        public static CardFlags? CalculateRemainingHand(CardFlags? handSuit1, CardFlags? handSuit2, CardFlags? handSuit3)
        {
            // Value throws InvalidOperationException if any argument is null. Subtracting the sum
            // assumes the three holdings share no card.
            return (CardFlags)(32764 - ((int)handSuit1.Value + (int)handSuit2.Value + (int)handSuit3.Value));
        }

        /// <summary>
        /// The set card.
        /// </summary>
        /// <param name="cards">
        /// The cards.
        /// </param>
        /// <returns>
        /// The <see cref="CardFlags"/>.
        /// </returns>
        public static CardFlags SetCard(IEnumerable<CardFlags> cards)
        {
            // An empty sequence gives 0.
            int set = 0;
            foreach (CardFlags x in cards)
            {
                // Summing matches a bitwise OR only while every card is distinct. A repeated card
                // carries into another flag instead.
                set += (int)x;
            }

            return (CardFlags)set;
        }
    }
}
