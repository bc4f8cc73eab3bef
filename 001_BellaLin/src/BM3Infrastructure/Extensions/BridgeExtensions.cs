/*
 * Converts bridge contracts, deals and results between the domain model, a compact byte protocol
 * and the B3I_ infrastructure enums, and flags suspicious board results. A contract travels as
 * three bytes: ToContract splits them into a normal or special contract, and ToByte packs a
 * BridgeContract back with the same bit masks, so the two must change together. A deal travels as
 * 13 bytes, one per rank from Two to Ace, each holding four two-bit owner codes; ToBytes writes
 * that layout and ToHandrecord reads it. The other methods map enums one to one or turn hand
 * records into string-based models and back. SetSuspiciousResults groups twinned results by
 * declaring side and denomination and marks outliers through AddUnexpectedResults.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using System.Diagnostics;
using static BellaLin.Bridgemate3.Infrastructure.Models.Bridgemate3Protocol;
using BellaLin.Bridgemate3.Infrastructure.Models;
using DomainTypes;

namespace BM3Infrastructure.Extensions
{
    /// <summary>
    /// Provides extension methods for converting between bridge and Bridgemate infrastructure enumerations
    /// </summary>
    public static class BridgeExtensions
    {
        /// <summary>
        /// Bits 6-7 of the first contract byte hold the stake code; ToNormalContract shifts them
        /// down by 6 and ToByte shifts the converted stake up by 6.
        /// </summary>
        private static readonly byte StakeMask = Convert.ToByte("11000000", 2);
        /// <summary>
        /// Bits 3-5 of the first byte hold the denomination code, shifted by 3 in both directions.
        /// </summary>
        private static readonly byte DenominationMask = Convert.ToByte("00111000", 2);
        /// <summary>
        /// Bits 0-2 of the first byte hold the level as a raw number, so at most 7; a first byte
        /// that is entirely zero marks a special contract instead.
        /// </summary>
        private static readonly byte LevelMask = Convert.ToByte("00000111", 2);
        /// <summary>
        /// Bits 6-7 of the second byte hold the declarer direction code, in both normal and special
        /// contracts.
        /// </summary>
        private static readonly byte DeclarerMask = Convert.ToByte("11000000", 2);
        /// <summary>
        /// Bit 5 of the second byte is the switched flag; ToByte writes it as 0x20.
        /// </summary>
        private static readonly byte SwitchMask = Convert.ToByte("00100000", 2);
        /// <summary>
        /// Bits 0-3 of the second byte hold the tricks code, which can also be the
        /// intermediate-result marker.
        /// </summary>
        private static readonly byte TricksMask = Convert.ToByte("00001111", 2);
        /// <summary>
        /// Bits 4-5 of the third byte hold the lead suit code, which is read only when a lead card
        /// is present.
        /// </summary>
        private static readonly byte LeadSuitMask = Convert.ToByte("00110000", 2);
        /// <summary>
        /// Bits 0-3 of the third byte hold the lead card code.
        /// </summary>
        private static readonly byte LeadCardMask = Convert.ToByte("00001111", 2);
        /// <summary>
        /// In a special contract, bit 4 of the third byte marks an artificial score; its value 0x10
        /// is also the start value ToByte uses for the artificial byte.
        /// </summary>
        private static readonly byte IsArtificialScoreMask = Convert.ToByte("00010000", 2);
        /// <summary>
        /// Bits 2-3 of that third byte hold the North-South artificial result code.
        /// </summary>
        private static readonly byte NSArtificialScoreMask = Convert.ToByte("00001100", 2);
        /// <summary>
        /// Bits 0-1 of that third byte hold the East-West artificial result code.
        /// </summary>
        private static readonly byte EWArtificialScoreMask = Convert.ToByte("00000011", 2);
        /// <summary>
        /// Deck bytes hold one two-bit owner code per suit: clubs in bits 0-1, diamonds in 2-3,
        /// hearts in 4-5 and spades in 6-7, as ToHandrecord reads them.
        /// </summary>
        private static readonly byte ClubsMask = Convert.ToByte("00000011", 2);
        private static readonly byte DiamondsMask = Convert.ToByte("00001100", 2);
        private static readonly byte HeartsMask = Convert.ToByte("00110000", 2);
        private static readonly byte SpadesMask = Convert.ToByte("11000000", 2);

        /// <summary>
        /// Third-byte value of a special contract that decodes to ContractLevel.Pass.
        /// </summary>
        private const byte SpecialCasePass = 0x0F;
        /// <summary>
        /// Third-byte value of a special contract that decodes to ContractLevel.NotPlayed, so a
        /// special contract whose third byte is zero reads as not played.
        /// </summary>
        private const byte SpecialCaseNotPlayed = 0x00;
        /// <summary>
        /// ToByte writes this as the first byte of every Pass, NotPlayed and artificial result, and
        /// ToContract takes the special path whenever the first byte equals it.
        /// </summary>
        private const byte SpecialCaseContract = 0x00;

        /// <summary>
        /// Convert three Bridgemate contract bytes and the vulnerability into a bridge contract
        /// </summary>
        /// <param name="contractBytes"></param>
        /// <returns>The contract, whether the result was switched and whether it is an intermediate result</returns>
        public static (BridgeContract, bool, bool) ToContract(this (byte, byte, byte, VulnerabilityFlags) contractBytes)
        {
            // Only the first byte picks the path; the vulnerability is passed only to the normal
            // path, because special contracts are built without a vulnerable flag.
            return contractBytes.Item1 == SpecialCaseContract
                ? ToSpecialContract((contractBytes.Item1, contractBytes.Item2, contractBytes.Item3))
                : ToNormalContract(contractBytes);
        }

        /// <summary>
        /// Decodes a contract whose first byte is zero: the third byte is either an artificial
        /// score with bit 4 set or one of the two special values, and any other third byte throws
        /// InvalidOperationException. The switched and intermediate items are always false.
        /// </summary>
        private static (BridgeContract, bool, bool) ToSpecialContract((byte,byte,byte) contractBytes)
        {
            ProtocolDirection ToDeclarerDirection(byte d) => (ProtocolDirection)((d & DeclarerMask) >> 6);

            // The declarer bits decide which artificial result belongs to the declaring side and,
            // for a pass or an unplayed board, which side is recorded.
            var direction = ToDeclarerDirection(contractBytes.Item2);

            //Artificial result is an exception
            if ((contractBytes.Item3 & IsArtificialScoreMask) > 0u)
            {
                // An artificial score carries no level, denomination or lead, so an empty contract
                // is created and only the two results are set.
                var contract = new BridgeContract();
                // For a third byte of 0x16 (0001 0110) the flag bit is set, the North-South code
                // is (0x16 & 0x0C) >> 2 = 1 and the East-West code is 0x16 & 0x03 = 2.
                var nsResult = ConvertArtificialResult((ProtocolArtificialResult)((contractBytes.Item3 & NSArtificialScoreMask) >> 2));
                var ewResult = ConvertArtificialResult((ProtocolArtificialResult)(contractBytes.Item3 & EWArtificialScoreMask));

                // SetArtificialResult receives the declarer's side's result first and the
                // opponents' result second, so the pair is swapped when East or West declared.
                if (direction == ProtocolDirection.North || direction == ProtocolDirection.South)
                {
                    contract.SetArtificialResult(nsResult, ewResult);
                }
                else
                {
                    contract.SetArtificialResult(ewResult, nsResult);
                }
                
                return (contract, false, false);
            }

            // Without the artificial bit the third byte must be exactly 0x00 or 0x0F.
            var level = contractBytes.Item3 switch
            {
                SpecialCaseNotPlayed => ContractLevel.NotPlayed,
                SpecialCasePass => ContractLevel.Pass,
                _ => throw new InvalidOperationException($"Invalid lead byte for special contract:{contractBytes.Item3}")
            };

            // Only the side and player decoded from the second byte survive; denomination, stake,
            // tricks, vulnerability and lead get default values.
            var (pairDirection, playerDirection) = ExtractDeclaringSide(direction);
            return (new BridgeContract(level, Denomination.NotSetOrDefault, ContractStake.Normal, unchecked(ContractTricksMade.NotSet), pairDirection,
                playerDirection, false, Suit.NotSetOrDefault, CardFlags.Void), false, false);
        }

        /// <summary>
        /// Decodes all three bytes field by field with the masks; the fourth tuple item is used
        /// only to work out whether the declarer is vulnerable.
        /// </summary>
        private static (BridgeContract, bool, bool) ToNormalContract((byte, byte, byte,VulnerabilityFlags) contractBytes)
        {
            var firstByte = contractBytes.Item1;
            // For a first byte of 0x63 (0110 0011) the stake code is 1, the denomination code is 4
            // and the level is 3; ConvertStake, ConvertDenomination and ConvertLevel then map
            // these protocol codes to domain values.
            var stake = (ProtocolStake)((firstByte & StakeMask) >> 6);
            var denomination = (ProtocolDenomination)((firstByte & DenominationMask) >> 3);
            var level = firstByte & LevelMask;

            var secondByte = contractBytes.Item2;
            // For a second byte of 0xA9 (1010 1001) the declarer code is 2, the switched bit is
            // set and the tricks code is 9.
            var declarer = (ProtocolDirection)((secondByte & DeclarerMask) >> 6);
            var switched = ((secondByte & SwitchMask) >> 5) == 1;
            var tricks = (ProtocolTricks)(secondByte & TricksMask);
            // The intermediate flag is reported through the third tuple item, while the same
            // tricks code still goes through ConvertTricks.
            var isIntermediate = tricks==ProtocolTricks.IntermediateResult;

            var thirdByte = contractBytes.Item3;
            // For a third byte of 0x35 (0011 0101) the lead suit code is 3 and the lead card code
            // is 5.
            var leadSuit = (ProtocolDenomination)((thirdByte & LeadSuitMask) >> 4);
            var leadCard = (ProtocolCard)(thirdByte & LeadCardMask);

            var (pairDirection, playerDirection) = ExtractDeclaringSide(declarer);
            
            // When the lead card code is NotSetOrDefault the suit bits are ignored and the lead
            // suit becomes NotSetOrDefault, so a missing lead never produces a lead suit.
            return (new BridgeContract(ConvertLevel(level), ConvertDenomination(denomination),ConvertStake(stake),ConvertTricks(tricks),
                pairDirection,playerDirection, IsVulnerable(declarer, contractBytes.Item4), leadCard == ProtocolCard.NotSetOrDefault ? Suit.NotSetOrDefault : ConvertSuit(leadSuit), ConvertCard(leadCard)), switched,isIntermediate);
        }

        /// <summary>
        /// Convert direction byte combination to a declaring side and individual player
        /// </summary>
        /// <param name="direction"></param>
        /// <returns></returns>
        private static (PairDirection, PlayerDirection) ExtractDeclaringSide(ProtocolDirection direction)
        {
            // Any player direction other than North or South, including one that is not set, falls
            // into EastWest.
            var playerDirection = ConvertToDirection(direction);

            var pairDirection = playerDirection switch
            {
                PlayerDirection.North or PlayerDirection.South => PairDirection.NorthSouth,
                _ => PairDirection.EastWest
            };

            return (pairDirection, playerDirection);
        }

        private static bool IsVulnerable(ProtocolDirection direction, VulnerabilityFlags vulnerability)
        {
            // Direction codes other than the four seats give false whatever the flags are; HasFlag
            // checks only the declaring side's bit, so a value holding both flags makes every seat
            // vulnerable.
            return direction switch
            {
                ProtocolDirection.North or ProtocolDirection.South=> vulnerability.HasFlag(VulnerabilityFlags.NorthSouth),
                ProtocolDirection.East or ProtocolDirection.West => vulnerability.HasFlag(VulnerabilityFlags.EastWest),
                _ => false
            };
        }

        /// <summary>
        /// Convert a bridge contract into thre Bridgemate bytes
        /// </summary>
        /// <param name="contract"></param>
        /// <param name="isSwitched"></param>
        /// <param name="opponentArtificialScore"></param>
        /// <returns></returns>
        public static (byte, byte, byte) ToByte(this BridgeContract contract, bool isSwitched, ProtocolArtificialResult? opponentArtificialScore = null)
        {
            // A null contract throws ArgumentNullException before any byte is built.
            if (contract == null)
                throw new ArgumentNullException(nameof(contract));

            // 0x20 is bit 5, the position SwitchMask reads back.
            var switched = isSwitched ? 0x20 : 0x00;

            // Pass stores only the declaring side, so North stands for North-South and East for
            // East-West; NotPlayed and artificial results always write North; every other level
            // writes the actual declarer.
            var declarerDirection = contract.Level switch
            {
                ContractLevel.Pass => ConvertDirection(contract.DeclaringSide switch
                {
                    PairDirection.NorthSouth => PlayerDirection.North,
                    PairDirection.EastWest => PlayerDirection.East,
                    _ => throw new ArgumentOutOfRangeException()
                }),
                ContractLevel.NotPlayed or ContractLevel.AverageOrAverageMinus => ProtocolDirection.North,
                _ => ConvertDirection(contract.Declarer)
            };

            // With a direction code of 3 and isSwitched true, (3 << 6) | 0x20 gives 0xE0; a code
            // above 3 would lose its high bits in the byte cast.
            var declarer = (byte)((int)declarerDirection << 6 | switched);

            switch (contract.Level)
            {
                // NotPlayed and Pass go back to the special values that ToSpecialContract decodes,
                // with a zero first byte.
                case ContractLevel.NotPlayed:
                    return (SpecialCaseContract, declarer, SpecialCaseNotPlayed);
                case ContractLevel.Pass:
                    return (SpecialCaseContract, declarer, SpecialCasePass);
                case ContractLevel.AverageOrAverageMinus:
                {
                    // Starts from the artificial flag 0x10; opponentArtificialScore must have a
                    // value on this path, since .Value on an empty nullable throws
                    // InvalidOperationException.
                    var artificialScores = 0x10;
                    // A North-South declaring side puts its own converted result in bits 2-3 and
                    // the opponents' code in bits 0-1; for East-West the two positions are
                    // swapped.
                    if (contract.DeclaringSide == PairDirection.NorthSouth)
                    {
                        // With a North-South side, an own code of 1 and an opponent code of 2, the
                        // byte becomes 0x10 | 1 << 2 | 2 = 0x16.
                        artificialScores |= (int)ConvertArtificialResult(contract.ArtificialResultLevel).Value << 2;
                        artificialScores |= (int)opponentArtificialScore.Value;
                    }
                    else
                    {
                        artificialScores |= (int)opponentArtificialScore.Value << 2;
                        artificialScores |= (int)ConvertArtificialResult(contract.ArtificialResultLevel).Value;
                    }

                    return (SpecialCaseContract, declarer, (byte)artificialScores);
                }
                default:
                {
                    // Each field is shifted to its mask's position; level and tricks go in
                    // unshifted as their raw enum values, so they must fit in three and four bits
                    // or they overwrite the neighbouring fields.
                    var stake = (int)ConvertStake(contract.Stake) << 6;
                    var denomination = (int)ConvertDenomination(contract.Denomination) << 3;
                    var level = (int)contract.Level;
                    var tricks = (int)contract.TricksMade;
                    var leadCard = ConvertCard(contract.LeadCard);
                    var leadSuit = 0;

                    // The suit bits stay zero without a lead card, which ToNormalContract ignores
                    // in that case anyway.
                    if (leadCard != ProtocolCard.NotSetOrDefault)
                    {
                        leadSuit = (int)ConvertSuit(contract.LeadSuit) << 4;
                    }

                    // The three bytes pack stake, denomination and level; declarer, switch flag
                    // and tricks; and lead suit with lead card.
                    return ((byte)(stake | denomination | level), (byte)(declarer | tricks), (byte)(leadSuit | (int)leadCard));
                }
            }
        }

        /// <summary>
        /// Convert a bridge hand record to an array of Bridgemate bytes
        /// </summary>
        /// <param name="handRecord"></param>
        /// <returns></returns>
        public static byte[] ToBytes(this BridgeHandrecord handRecord)
        {
            // A null hand record yields an empty array rather than 13 bytes.
            if (handRecord == null)
                return new List<byte>().ToArray();

            //Retrieve all cards from the handrecord
            var cards = new List<BridgeCards>();
            // Every seat and suit is visited, and each suit's combined flags are split into single
            // cards so every card becomes one entry with its owner.
            PlayerDirection[] players = [PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West];
            Suit[] suits = [Suit.Clubs, Suit.Diamonds, Suit.Hearts, Suit.Spades];
            foreach (var direction in players)
            {
                foreach (var suit in suits)
                {
                    var result = handRecord.GetSuit(direction, suit);
                    // Suits without a value are skipped and add no cards.
                    if (!result.HasValue)
                        continue;

                    foreach (var individualCard in result.Value.ToIndividualCards())
                    {
                        cards.Add(new BridgeCards(suit, individualCard, direction));
                    }
                }
            }

            //Group the hands from lowest to highest
            var bytes = new List<byte>();
            // Cards are grouped by rank value and sorted lowest first, so with a full deal byte 0
            // covers the four twos and byte 12 the four aces, the order ToHandrecord's rank table
            // expects.
            foreach (var card in cards.GroupBy(card => card.Value.Value).OrderBy(cardsByValue => cardsByValue.Key))
            {
                //Convert the owners to the corresponding byte
                var ownerShift = 0;
                var finalbyte = byte.MinValue;
                // Within a rank, cards are sorted by Suit and each owner code sits two bits above
                // the last, so the first suit lands in bits 0-1; this matches the deck masks only
                // when Suit sorts clubs, diamonds, hearts, spades and all four cards of the rank
                // are present, otherwise later owners move into the wrong pair.
                foreach (var cardByOwnerAndValue in card.OrderBy(c => c.Suit))
                {
                    var pos = ConvertDirection(cardByOwnerAndValue.Owner);
                    // With owner codes 2, 0, 3 and 1 in suit order the byte is 2 | 0 << 2 | 3 << 4
                    // | 1 << 6 = 0x72.
                    finalbyte |= (byte)((byte)pos << ownerShift);
                    ownerShift += 2;
                }
                bytes.Add(finalbyte);
            }

            // A rank that no hand holds produces no byte, so an incomplete record gives fewer than
            // 13 bytes, which ToHandrecord rejects.
            return bytes.ToArray();
        }

        /// <summary>
        /// Convert a Bridgemate3 DeckData bytearray to a BridgeHandrecord
        /// </summary>
        /// <param name="cardBytes"></param>
        /// <returns></returns>
        public static BridgeHandrecord ToHandrecord(this byte[] cardBytes)
        {
            // Exactly 13 bytes are required, one per rank; a null array fails on the Length access
            // before this check.
            if (cardBytes.Length!=13)
            {
                throw new ArgumentException("Number of card bytes must be 13");
            }

            var cards = new List<BridgeCards>();
            
            // Entry i of this table is the rank of byte i, from Two at 0 to Ace at 12, the same
            // low-to-high order ToBytes writes.
            var seeds = new CardFlags[] { CardFlags.Two, CardFlags.Three, CardFlags.Four, CardFlags.Five, CardFlags.Six, CardFlags.Seven, CardFlags.Eight, CardFlags.Nine, CardFlags.Ten, CardFlags.Jack, CardFlags.Queen, CardFlags.King, CardFlags.Ace };
            var index = 0;
            // For a byte of 0x1B (0001 1011) the owner codes are clubs 3, diamonds 2, hearts 1 and
            // spades 0, each converted with ConvertToDirection.
            foreach (var b in cardBytes)
            {
                //Seed is already computed, lets just be careful here so the array is exactly equal to 13 elements
                var seedValue = seeds[index];

                //Clubs are in the first two bits
                var clubDirection = ConvertToDirection((ProtocolDirection)(b & ClubsMask));
                cards.Add(new BridgeCards(Suit.Clubs, seedValue, clubDirection));

                //Diamonds are in the 3rd and 4th bit, so needs a right shift operation
                var diamondDirection = ConvertToDirection((ProtocolDirection)((b & DiamondsMask) >>2));
                cards.Add(new BridgeCards(Suit.Diamonds, seedValue, diamondDirection));

                //Hearts are in the 5th and 6th bit, so needs a right shift operation
                var heartDirection = ConvertToDirection((ProtocolDirection)((b & HeartsMask) >> 4));
                cards.Add(new BridgeCards(Suit.Hearts, seedValue, heartDirection));

                //Spades are in the 7th and 8th bit, so needs a right shift operation
                var spadeDirection = ConvertToDirection((ProtocolDirection)((b & SpadesMask) >> 6));
                cards.Add(new BridgeCards(Suit.Spades, seedValue, spadeDirection));

                // Each byte adds four cards, so 13 bytes give all 52.
                index++;
            }

            //Once a a list of cards (ownerposition + suit + points per seed is assembled, we can easily assemble them into an bridgenet handrecord)
            var handRecord = new BridgeHandrecord();
            handRecord.ClearToVoids();
            // Cards are regrouped by owner and then by suit, and each group's ranks are combined
            // into one suit value. An owner or suit with no cards stays Void.
            foreach (var directionSuitOrder in cards.GroupBy(crd => crd.Owner).Select(cardsByOwner => new
                     {
                         Owner = cardsByOwner.Key,
                         Suits = cardsByOwner.GroupBy(cbo => cbo.Suit)
                             .Select(cardsBySuit => new { Suit = cardsBySuit.Key, Cards = cardsBySuit.ToList() })
                     }))
            {
                foreach (var suit in directionSuitOrder.Suits)
                {
                    // ToSuit combines the group's single-rank flags into one suit value; each rank
                    // occurs once per suit across the 13 bytes, so no flag is added twice.
                    var seed = suit.Cards.Select(c => c.Value.Value).ToSuit();
                    handRecord.SetSuit(directionSuitOrder.Owner, suit.Suit, seed);
                }
            }

            // The deck bytes carry no board number, so the returned record keeps the default from
            // its constructor.
            return handRecord;
        }

        /// <summary>
        /// Convert a BridgemateModel to a bridgenet HandRecord
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static BridgeHandrecord ToHandrecord(this HandRecordModel model)
        {
            // A null model throws ArgumentNullException.
            if (model == null)
                throw new ArgumentNullException(nameof(model));

            
            // BoardNumberId becomes BoardNumber, and each of the 16 seat-suit strings is parsed
            // with the symbol set from CardSymbols.Bridgemate3Symbols(), the same set ToModel
            // writes with, so a record can go through the model and back.
            var handRecordModel = new BridgeHandrecord
            {
                BoardNumber = model.BoardNumberId,
                NorthSpades = model.NorthSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                NorthHearts = model.NorthHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                NorthDiamonds = model.NorthDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                NorthClubs = model.NorthClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                EastSpades = model.EastSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                EastHearts = model.EastHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                EastDiamonds = model.EastDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                EastClubs = model.EastClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                SouthSpades = model.SouthSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                SouthHearts = model.SouthHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                SouthDiamonds = model.SouthDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                SouthClubs = model.SouthClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                WestSpades = model.WestSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                WestHearts = model.WestHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                WestDiamonds = model.WestDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                WestClubs = model.WestClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols())
            };

            return handRecordModel;
        }

        /// <summary>
        /// Converts a BridgeHandrecord to a HandRecordModel
        /// </summary>
        /// <param name="handrecord"></param>
        /// <param name="source"></param>
        /// <param name="scoringgroupId"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static HandRecordModel ToModel(this BridgeHandrecord handrecord, B3I_Source source, int? scoringgroupId)
        {
            // A null record throws ArgumentNullException.
            if (handrecord == null)
                throw new ArgumentNullException(nameof(handrecord));

            // Source always comes from the caller, while ScoringGroupId keeps the model's default
            // when scoringgroupId is null.
            var handRecordModel = new HandRecordModel {Source = source};

            if (scoringgroupId.HasValue)
            {
                handRecordModel.ScoringGroupId = scoringgroupId.Value;
            }

            // A missing board number is stored as 0.
            handRecordModel.BoardNumberId = handrecord.BoardNumber.GetValueOrDefault();
            // Each suit is written as text with the same symbol set that ToHandrecord parses.
            handRecordModel.NorthSpades = handrecord.NorthSpades.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.NorthHearts= handrecord.NorthHearts.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.NorthDiamonds= handrecord.NorthDiamonds.ToSuitString(CardSymbols.Bridgemate3Symbols()); 
            handRecordModel.NorthClubs= handrecord.NorthClubs.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.EastSpades= handrecord.EastSpades.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.EastHearts= handrecord.EastHearts.ToSuitString(CardSymbols.Bridgemate3Symbols()); 
            handRecordModel.EastDiamonds= handrecord.EastDiamonds.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.EastClubs = handrecord.EastClubs.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.SouthSpades = handrecord.SouthSpades.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.SouthHearts=handrecord.SouthHearts.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.SouthDiamonds = handrecord.SouthDiamonds.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.SouthClubs = handrecord.SouthClubs.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.WestSpades= handrecord.WestSpades.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.WestHearts = handrecord.WestHearts.ToSuitString(CardSymbols.Bridgemate3Symbols());
            handRecordModel.WestDiamonds= handrecord.WestDiamonds.ToSuitString(CardSymbols.Bridgemate3Symbols()); 
            handRecordModel.WestClubs= handrecord.WestClubs.ToSuitString(CardSymbols.Bridgemate3Symbols());

            return handRecordModel;
        }

        /// <summary>
        /// Converts a list of HandRecordModel objects to a list of BridgeHandrecord objects.
        /// </summary>
        public static List<BridgeHandrecord> ToBridgeHandrecordsList(this List<HandRecordModel> handRecordModels)
        {
            var handRecords = new List<BridgeHandrecord>();

            // Order is kept; a null list fails when enumerated, and a null element makes
            // ToHandrecord throw ArgumentNullException, so no list is returned.
            foreach (var handrecordModel in handRecordModels)
            {
                handRecords.Add(handrecordModel.ToHandrecord());
            }

            return handRecords;
        }



        /// <summary>
        /// Converts a bridge direction enumeration to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="direction">The bridge direction to convert</param>
        /// <returns>The corresponding Bridgemate direction, or NotSetOrDefault if the direction is not recognized</returns>
        public static B3I_Direction ConvertToInfrastructure(this PlayerDirection direction)
        {
            // Unknown or unset seats map to NotSetOrDefault without throwing, unlike ToDeclarer
            // for the opposite conversion.
            return direction switch
            {
                PlayerDirection.North => B3I_Direction.North,
                PlayerDirection.East => B3I_Direction.East,
                PlayerDirection.South => B3I_Direction.South,
                PlayerDirection.West => B3I_Direction.West,
                _ => B3I_Direction.NotSetOrDefault
            };
        }

        /// <summary>
        /// Conversion of a ArtificialResultType to a Contractlevel
        /// </summary>
        /// <param name="artificialScore"></param>
        /// <returns></returns>
        public static B3I_ContractLevel ConvertToInfrastructure(this ArtificialScoreType? artificialScore)
        {
           // A null score gives NotSet; a value goes through ConvertToInfraStructure, which also
           // gives NotSet for any type it does not know.
           if (!artificialScore.HasValue)
               return B3I_ContractLevel.NotSet;

           return ConvertToInfraStructure(artificialScore.Value);
        }


        /// <summary>
        /// Converts a bridge contract level to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="level">The contract level to convert</param>
        /// <returns>The corresponding Bridgemate contract level</returns>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the contract level is not recognized</exception>
        public static B3I_ContractLevel ConvertToInfrastructure(this ContractLevel level)
        {
            // Levels One to Seven are cast by number, so both enums must give each level the same
            // numeric value; AverageOrAverageMinus becomes NotSet because ConvertToBridgeEnum maps
            // three infrastructure levels onto it; any other value throws.
            return level switch
            {
                ContractLevel.One or
                    ContractLevel.Two or
                    ContractLevel.Three or
                    ContractLevel.Four or
                    ContractLevel.Five or
                    ContractLevel.Six or
                    ContractLevel.Seven => (B3I_ContractLevel)level,
                ContractLevel.AverageOrAverageMinus => B3I_ContractLevel.NotSet,
                ContractLevel.NotPlayed => B3I_ContractLevel.NotPlayed,
                ContractLevel.Pass => B3I_ContractLevel.Pass,
                _ => throw new ArgumentOutOfRangeException(nameof(level))
            };
        }

        /// <summary>
        /// Left here for transition period ToInfraStructure should be used
        /// </summary>
        /// <param name="artificialScoreType"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public static B3I_ContractLevel ConvertToInfraStructure(this ArtificialScoreType artificialScoreType)
        {
            // Only the three average kinds map to a level; every other value gives NotSet.
            return artificialScoreType switch
            {
                ArtificialScoreType.AverageMinus => B3I_ContractLevel.AverageMinus,
                ArtificialScoreType.AveragePlus => B3I_ContractLevel.AveragePlus,
                ArtificialScoreType.Average => B3I_ContractLevel.Average,
                _ => B3I_ContractLevel.NotSet
            };
        }

        /// <summary>
        /// Converts a bridge denomination to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="denomination">The denomination to convert</param>
        /// <returns>The corresponding Bridgemate denomination, or NotSetOrDefault if the denomination is not recognized</returns>
        public static B3I_Denomination ConvertToInfrastructure(this Denomination denomination)
        {
            // Unknown denominations give NotSetOrDefault instead of throwing.
            return denomination switch
            {
                Denomination.Clubs => B3I_Denomination.Clubs,
                Denomination.Diamonds => B3I_Denomination.Diamonds,
                Denomination.Hearts => B3I_Denomination.Hearts,
                Denomination.Spades => B3I_Denomination.Spades,
                Denomination.NoTrump => B3I_Denomination.NoTrump,
                _ => B3I_Denomination.NotSetOrDefault
            };
        }

        /// <summary>
        /// Converts a bridge contract stake to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="stake">The contract stake to convert</param>
        /// <returns>The corresponding Bridgemate stake, or NotSetOrDefault if the stake is not recognized</returns>
        public static B3I_Stake ConvertToInfrastructure(this ContractStake stake)
        {
            // Any stake outside normal, doubled and redoubled gives NotSetOrDefault.
            return stake switch
            {
                ContractStake.Normal => B3I_Stake.Normal,
                ContractStake.Doubled => B3I_Stake.Doubled,
                ContractStake.Redoubled => B3I_Stake.Redoubled,
                _ => B3I_Stake.NotSetOrDefault
            };
        }

        /// <summary>
        /// Convert a bridgenet Suit to a bridgemate Suit
        /// </summary>
        /// <param name="suit"></param>
        /// <returns></returns>
        public static B3I_Suit ConvertToInfrastructure(this Suit suit)
        {
            // Anything other than the four suits gives NotSetOrDefault.
            return suit switch
            {
                Suit.Clubs => B3I_Suit.Clubs,
                Suit.Diamonds => B3I_Suit.Diamonds,
                Suit.Hearts => B3I_Suit.Hearts,
                Suit.Spades => B3I_Suit.Spades,
                _ => B3I_Suit.NotSetOrDefault,
            };
        }

        /// <summary>
        /// Converts bridge card flags to their Bridgemate infrastructure card ranks
        /// </summary>
        /// <param name="cards">The cards to convert</param>
        /// <returns>The corresponding Bridgemate card ranks, or NotSetOrDefault if there are no cards</returns>
        public static IEnumerable<B3I_CardRank> ConvertToInfrastructure(this CardFlags cards)
        {
            // The method is an iterator, so this split runs only when the result is enumerated,
            // and again on each enumeration.
            var cardsList = cards.ToIndividualCards();

            // A void yields exactly one NotSetOrDefault instead of an empty sequence, so callers
            // always receive at least one item.
            if (!cardsList.Any())
            {
                yield return B3I_CardRank.NotSetOrDefault;
                yield break;
            }

            foreach (var card in cardsList)
            {
                // A flag outside the thirteen ranks maps to Invalid rather than throwing.
                yield return card switch
                {
                    CardFlags.Two => B3I_CardRank.Two,
                    CardFlags.Three => B3I_CardRank.Three,
                    CardFlags.Four => B3I_CardRank.Four,
                    CardFlags.Five => B3I_CardRank.Five,
                    CardFlags.Six => B3I_CardRank.Six,
                    CardFlags.Seven => B3I_CardRank.Seven,
                    CardFlags.Eight => B3I_CardRank.Eight,
                    CardFlags.Nine => B3I_CardRank.Nine,
                    CardFlags.Ten => B3I_CardRank.Ten,
                    CardFlags.Jack => B3I_CardRank.Jack,
                    CardFlags.Queen => B3I_CardRank.Queen,
                    CardFlags.King => B3I_CardRank.King,
                    CardFlags.Ace => B3I_CardRank.Ace,
                    CardFlags.Void => B3I_CardRank.NotSetOrDefault,
                    _ => B3I_CardRank.Invalid
                };
            }
        }

        /// <summary>
        /// Converts a bridge direction enumeration to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="direction">The bridge direction to convert</param>
        /// <returns>The corresponding Bridgemate direction, or NotSetOrDefault if the direction is not recognized</returns>
        public static B3I_ScoringSide ConvertToInfrastructure(this PairOrPlayerDirection direction)
        {
            // A seat carries its pair side, so North, South and NorthSouth all have NorthSouth here.
            return direction?.PairDirection switch
            {
                PairDirection.NorthSouth => B3I_ScoringSide.NorthSouth,
                PairDirection.EastWest => B3I_ScoringSide.EastWest,
                _ => B3I_ScoringSide.NotSetOrDefault
            };
        }

        /// <summary>
        /// Converts a Bridgemate infrastructure contract level to its bridge enumeration equivalent
        /// </summary>
        /// <param name="level">The Bridgemate contract level to convert</param>
        /// <returns>The corresponding bridge contract level</returns>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the contract level is not recognized</exception>
        public static ContractLevel ConvertToBridgeEnum(this B3I_ContractLevel level)
        {
            // Levels One to Seven are cast by number; all three averages collapse into
            // AverageOrAverageMinus, so the kind of average is lost here and only
            // ConvertToBridgeBoardStatus keeps it; NotSet and undefined values throw.
            return level switch
            {
                B3I_ContractLevel.One or
                    B3I_ContractLevel.Two or
                    B3I_ContractLevel.Three or
                    B3I_ContractLevel.Four or
                    B3I_ContractLevel.Five or
                    B3I_ContractLevel.Six or
                    B3I_ContractLevel.Seven => (ContractLevel)level,
                B3I_ContractLevel.NotPlayed => ContractLevel.NotPlayed,
                B3I_ContractLevel.Pass => ContractLevel.Pass,
                B3I_ContractLevel.AverageMinus or
                    B3I_ContractLevel.Average or
                    B3I_ContractLevel.AveragePlus => ContractLevel.AverageOrAverageMinus,
                _ => throw new ArgumentOutOfRangeException(nameof(level))
            };
        }

        /// <summary>
        /// Convert a B3I_ContractLevel to a BoardResultStatus
        /// </summary>
        /// <param name="level"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public static BoardResultStatus ConvertToBridgeBoardStatus(this B3I_ContractLevel level)
        {
            // Only NotSet throws; not played and the three averages keep their own status, and
            // Pass, the levels One to Seven and any other value give NaturalScore.
            return level switch
            {
                B3I_ContractLevel.NotSet => throw new ArgumentOutOfRangeException(nameof(level)),
                B3I_ContractLevel.NotPlayed => BoardResultStatus.NotPlayed,
                B3I_ContractLevel.AverageMinus => BoardResultStatus.AverageMinus,
                B3I_ContractLevel.Average => BoardResultStatus.Average,
                B3I_ContractLevel.AveragePlus => BoardResultStatus.AveragePlus,
                _=> BoardResultStatus.NaturalScore
            };
        }

        /// <summary>
        /// Converts a Bridgemate infrastructure denomination to its bridge equivalent
        /// </summary>
        /// <param name="denomination">The Bridgemate denomination to convert</param>
        /// <returns>The corresponding bridge denomination</returns>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the denomination is not recognized</exception>
        public static Denomination ConvertToBridgeEnum(this B3I_Denomination denomination)
        {
            // Unlike the opposite conversion, an undefined value throws here instead of
            // defaulting.
            return denomination switch
            {
                B3I_Denomination.Clubs => Denomination.Clubs,
                B3I_Denomination.Diamonds => Denomination.Diamonds,
                B3I_Denomination.Hearts => Denomination.Hearts,
                B3I_Denomination.Spades => Denomination.Spades,
                B3I_Denomination.NoTrump => Denomination.NoTrump,
                B3I_Denomination.NotSetOrDefault => Denomination.NotSetOrDefault,
                _ => throw new ArgumentOutOfRangeException(nameof(denomination))
            };
        }

        /// <summary>
        /// Converts a Bridgemate infrastructure stake to its bridge equivalent
        /// </summary>
        /// <param name="stake">The Bridgemate stake to convert</param>
        /// <returns>The corresponding bridge contract stake</returns>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the stake is not recognized</exception>
        public static ContractStake ConvertToBridgeEnum(this B3I_Stake stake)
        {
            // NotSetOrDefault gives NotSet and any undefined value throws.
            return stake switch
            {
                B3I_Stake.Normal => ContractStake.Normal,
                B3I_Stake.Doubled => ContractStake.Doubled,
                B3I_Stake.Redoubled => ContractStake.Redoubled,
                B3I_Stake.NotSetOrDefault => ContractStake.NotSet,
                _ => throw new ArgumentOutOfRangeException(nameof(stake))
            };
        }

        /// <summary>
        /// Converts a bridge denomination to its bridge Suit equivalent
        /// </summary>
        /// <param name="denomination"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public static Suit ConvertToBridgeEnumSuit(this B3I_Denomination denomination)
        {
            // NoTrump has no Suit, so it reaches the throwing branch together with undefined
            // values.
            return denomination switch
            {
                B3I_Denomination.Clubs => Suit.Clubs,
                B3I_Denomination.Diamonds => Suit.Diamonds,
                B3I_Denomination.Hearts => Suit.Hearts,
                B3I_Denomination.Spades => Suit.Spades,
                B3I_Denomination.NotSetOrDefault => Suit.NotSetOrDefault,
                _ => throw new ArgumentOutOfRangeException(nameof(denomination))
            };
        }

        /// <summary>
        /// Converts a bridge scoring side to its Bridgemate infrastructure equivalent
        /// </summary>
        /// <param name="scoringSide">The scoring side to convert</param>
        /// <returns>The corresponding bridge direction, or NotSetOrDefault if the scoring side is not recognized</returns>
        public static PairDirection ConvertToBridgeEnum(this B3I_ScoringSide scoringSide)
        {
            // Anything but the two sides, including undefined numbers, gives NotSetOrDefault.
            return scoringSide switch
            {
                B3I_ScoringSide.NorthSouth => PairDirection.NorthSouth,
                B3I_ScoringSide.EastWest => PairDirection.EastWest,
                _ => PairDirection.NotSetOrDefault,
            };
        }

        /// <summary>
        /// Convert a Bridgemate3 direction to a side
        /// </summary>
        /// <param name="direction"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public static PairDirection ToDeclaringSide(this B3I_Direction direction)
        {
            // An unset direction gives NotSetOrDefault, while an undefined number throws.
            return direction switch
            {
                 B3I_Direction.North or
                    B3I_Direction.South => PairDirection.NorthSouth,
                 B3I_Direction.East or
                    B3I_Direction.West => PairDirection.EastWest,
                 B3I_Direction.NotSetOrDefault => PairDirection.NotSetOrDefault,
                _ => throw new ArgumentOutOfRangeException(nameof(direction))
            };
        }

        /// <summary>
        /// Convert a direction from Bridgemate to a bridgenet player
        /// </summary>
        /// <param name="direction"></param>
        /// <returns></returns>
        public static PlayerDirection ToDeclarer(this B3I_Direction direction)
        {
            // An unset direction gives NotSet and an undefined number throws.
            return direction switch
            {
                B3I_Direction.North => PlayerDirection.North,
                B3I_Direction.South => PlayerDirection.South,
                B3I_Direction.East => PlayerDirection.East,
                B3I_Direction.West => PlayerDirection.West,
                B3I_Direction.NotSetOrDefault => PlayerDirection.NotSet,
                _ => throw new ArgumentOutOfRangeException(nameof(direction)),
            };
        }

        /// <summary>
        /// Convert a bridgemate3 Suit to a bridgenet Suit
        /// </summary>
        /// <param name="suit"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public static Suit ToSuit(this B3I_Suit suit)
        {
            // An unset suit gives NotSetOrDefault and an undefined number throws.
            return suit switch
            {
                B3I_Suit.Clubs => Suit.Clubs,
                B3I_Suit.Diamonds => Suit.Diamonds,
                B3I_Suit.Hearts => Suit.Hearts,
                B3I_Suit.Spades => Suit.Spades,
                B3I_Suit.NotSetOrDefault => Suit.NotSetOrDefault,
                _ => throw new ArgumentOutOfRangeException(nameof(suit)),
            };
        }

        /// <summary>
        /// Convert a infrastructure B3I_CardRank to a CardFlag
        /// </summary>
        /// <param name="card"></param>
        /// <returns></returns>
        public static CardFlags ToCardFlags(this B3I_CardRank card)
        {
            // Void is handled first because NotSetOrDefault is not a rank and has no bit.
            if (card == B3I_CardRank.NotSetOrDefault)
                return CardFlags.Void;

            // The rank's numeric value is used as a bit position in CardFlags: a rank whose value
            // is 3 becomes flag 2^3 = 8, so the two enums must keep matching numbering.
            return (CardFlags)(int)Math.Pow(2, (int)card);
        }

        /// <summary>
        /// Updates each BoardResultModel based on set criteria. Models that fit the criteria appear in the unexpected results collection.
        /// </summary>
        /// <param name="results">The collection of board results to evaluate.</param>
        /// <param name="settings">The suspicious contract settings.</param>
        /// <param name="doubleDummyTricks">The double dummy tricks record. If null then no double dummy analysis will be performed</param>
        /// <returns>The collection of identified unnormal results.</returns>
        public static List<TwinnedBoardResult> SetSuspiciousResults(this IEnumerable<TwinnedBoardResult> results, ISuspiciousContractSettings settings, BridgeHandrecord? doubleDummyTricks)
        {
            // A null collection yields an empty list without touching any result.
            if (results == null)
                return new List<TwinnedBoardResult>();

            // Without an analysis a new empty record is used, so the later GetOptimalTricks calls
            // have an object to query.
            if (doubleDummyTricks==null)
            {
                doubleDummyTricks = new BridgeHandrecord();
            }
            // A HashSet, so a half flagged by both tests is stored once.
            var unexpectedResults = new HashSet<BoardResultModel>();
            var twinnedBoardResults = new List<TwinnedBoardResult>();

            // Each tuple keeps one half-result together with its TwinnedBoardResult;
            // ewContractResults is passed as the fallback argument to SafeGet further down.
            var nsContractResults = new List<(BoardResultModel, TwinnedBoardResult)>();
            var ewContractResults = new List<(BoardResultModel, TwinnedBoardResult)>();
            var ewDefenseResults = new List<(BoardResultModel, TwinnedBoardResult)>();

            var sw = new Stopwatch();
            sw.Start();

            // Every half is reset before grouping, so the outcome reflects this run only; a half
            // goes to nsContractResults when North or South declared it and to ewDefenseResults
            // when East or West did, whichever table half it came from, and halves with another
            // direction join neither list.
            foreach (var boardResult in results.ToList())
            {
                boardResult.EastWestResult.SetToUnsuspicious();
                boardResult.NorthSouthResult.SetToUnsuspicious();

                if (boardResult.NorthSouthResult.DeclarerDirection is B3I_Direction.North or B3I_Direction.South)
                {
                    nsContractResults.Add((boardResult.NorthSouthResult, boardResult));
                }

                if (boardResult.EastWestResult.DeclarerDirection is B3I_Direction.North or B3I_Direction.South)
                {
                    nsContractResults.Add((boardResult.EastWestResult, boardResult));
                }

                if (boardResult.NorthSouthResult.DeclarerDirection is B3I_Direction.East or B3I_Direction.West)
                {
                    ewDefenseResults.Add((boardResult.NorthSouthResult, boardResult));
                }

                if (boardResult.EastWestResult.DeclarerDirection is B3I_Direction.East or B3I_Direction.West)
                {
                    ewDefenseResults.Add((boardResult.EastWestResult, boardResult));
                }
                
            }
            
            // Group results by denomination in a single pass
            var nsContractResultsByDenomination = nsContractResults
                .Where(rslt => rslt.Item1.Level >= B3I_ContractLevel.One && rslt.Item1.Denomination != B3I_Denomination.NotSetOrDefault)
                .GroupBy(rslt => rslt.Item1.Denomination)
                .ToDictionary(group => group.Key, group => group.AsEnumerable());

            // The same filter as for North-South: only levels comparing at or above One with a set
            // denomination remain, so passes, unplayed boards and artificial results drop out, and
            // a denomination without such a half has no key.
            var ewDefenseResultsByDenomination = ewDefenseResults
                .Where(rslt => rslt.Item1.Level >= B3I_ContractLevel.One && rslt.Item1.Denomination != B3I_Denomination.NotSetOrDefault)
                .GroupBy(rslt => rslt.Item1.Denomination)
                .ToDictionary(group => group.Key, group => group.AsEnumerable());

            sw.Stop();

            var time1 = sw.ElapsedMilliseconds;
            sw.Start();

            // Each denomination is judged on its own, with the no-trump settings for NoTrump and
            // the trump settings for the four suits.
            foreach (var denomination in new[] { B3I_Denomination.Clubs, B3I_Denomination.Diamonds, B3I_Denomination.Hearts, B3I_Denomination.Spades, B3I_Denomination.NoTrump })
            {
                var nsThresholdLevel =
                    denomination == B3I_Denomination.NoTrump ? settings.TotalNsEwNoTrumpContractThreshold : settings.TotalNsEwTrumpContractThreshold;
                
                var nsDeviationThresholdLevel =
                    denomination == B3I_Denomination.NoTrump ? settings.DoubleDummyDeviationNoTrumpThreshold:settings.DoubleDummyDeviationTrumpThreshold;
                // The null checks below treat a denomination without results as null from SafeGet.
                var nsResults = nsContractResultsByDenomination.SafeGet(denomination);
                var ewResults = ewDefenseResultsByDenomination.SafeGet(denomination);

                // The deviation test compares each half's tricks with the best double-dummy result
                // for its scoring side.
                if (settings.UseDeviationFromDoubleDummyAnalysis)
                {
                    // Nothing is judged when neither side declared this denomination.
                    if (nsResults == null && ewResults==null)
                        continue;

                    var bothGroups = new List<(BoardResultModel,TwinnedBoardResult)>();
                    // The empty bothGroups list takes the place of a missing side so both groups
                    // can be concatenated.
                    foreach (var twinnedResult in (nsResults??bothGroups).Concat(ewResults??bothGroups))
                    {
                        var denom = denomination.ConvertToBridgeEnum();
                        var tricksMade = twinnedResult.Item1.Tricks;
                        var optimalTricks = 0;
                        // The side's best is the larger double-dummy trick count of its two seats,
                        // with a seat that has no value counting as -1.
                        if (twinnedResult.Item1.ScoringSide == B3I_ScoringSide.NorthSouth)
                        {
                            optimalTricks = Math.Max(doubleDummyTricks.GetOptimalTricks(PlayerDirection.North, denom).GetValueOrDefault(-1),
                                doubleDummyTricks.GetOptimalTricks(PlayerDirection.South, denom).GetValueOrDefault(-1));
                        }else if (twinnedResult.Item1.ScoringSide == B3I_ScoringSide.EastWest)
                        {
                            optimalTricks = Math.Max(doubleDummyTricks.GetOptimalTricks(PlayerDirection.East, denom).GetValueOrDefault(-1),
                                doubleDummyTricks.GetOptimalTricks(PlayerDirection.West, denom).GetValueOrDefault(-1));
                        }
                        // The comparison runs unless optimalTricks is negative, which happens only
                        // when neither seat had a value; a ScoringSide that is neither side keeps
                        // the start value of 0 and is still compared.
                        if (optimalTricks >= 0)
                        {
                            var diff = denomination == B3I_Denomination.NoTrump
                                ? settings.DoubleDummyDeviationNoTrumpThreshold
                                : settings.DoubleDummyDeviationTrumpThreshold;

                            // With 8 tricks made, a best of 10 and a threshold of 1, |8 - 10| = 2
                            // > 1 and the half is flagged; a difference equal to the threshold is
                            // not.
                            if (Math.Abs(tricksMade - optimalTricks) > diff)
                            {
                                AddUnexpectedResults([twinnedResult.Item1], unexpectedResults);
                            }
                        }
                        
                    }
                }

                sw.Stop();

                var time2 = sw.ElapsedMilliseconds;
                sw.Start();

                // The totals test needs at least one North-South and one East-West declared half
                // in this denomination.
                if (settings.UseTotalNortSouthAndEastWestTricks && nsResults!=null && ewResults!=null)
                {
                    // It adds the best North-South trick count to the best East-West one and needs
                    // at least the threshold plus two; with the deviation test switched on this
                    // gate is passed regardless of the totals.
                    if (nsResults.Max(c=>c.Item1.Tricks)+ewResults.Max(c=>c.Item1.Tricks) >= nsThresholdLevel+2 || !settings.UseTotalNortSouthAndEastWestTricks || settings.UseDeviationFromDoubleDummyAnalysis)
                    {
                        // These count the halves each side declared in this denomination; both
                        // keys exist here because nsResults and ewResults were not null.
                        var nsTotalResult = nsContractResultsByDenomination.SafeGet(denomination, ewContractResults).Count();
                        var ewTotalResult = ewDefenseResultsByDenomination.SafeGet(denomination, ewContractResults).Count();

                        // With a threshold of 13, a North-South best of 8 and an East-West best of
                        // 7, the sum 15 reaches 13 + 2 and exceeds 13, so a group is flagged.
                        if (nsContractResultsByDenomination[denomination].Max(c=>c.Item1.Tricks) + ewDefenseResultsByDenomination[denomination].Max(c=>c.Item1.Tricks) > nsThresholdLevel)
                        {
                            // The side with fewer declaring halves is flagged: more North-South
                            // halves mark every East-West declared half, more East-West halves
                            // mark every North-South one, and a tie marks both groups.
                            if (nsTotalResult > ewTotalResult)
                            {
                                AddUnexpectedResults(
                                    ewDefenseResultsByDenomination.SafeGet(denomination, ewContractResults)
                                        .Select(x => x.Item1),
                                    unexpectedResults);
                            }
                            else if (nsTotalResult < ewTotalResult)
                            {
                                AddUnexpectedResults(
                                    nsContractResultsByDenomination.SafeGet(denomination, ewContractResults)
                                        .Select(x => x.Item1),
                                    unexpectedResults);
                            }
                            else
                            {
                                AddUnexpectedResults(
                                    ewDefenseResultsByDenomination.SafeGet(denomination, ewContractResults)
                                        .Select(x => x.Item1),
                                    unexpectedResults);
                                AddUnexpectedResults(
                                    nsContractResultsByDenomination.SafeGet(denomination, ewContractResults)
                                        .Select(x => x.Item1),
                                    unexpectedResults);
                            }
                        }
                    }
                }
            }

            sw.Stop();

            var time3 = sw.ElapsedMilliseconds;

            unexpectedResults.Any();
            // The input is enumerated again and the twinned results whose HasSuspiciousResult is
            // true after the marking are returned; the input objects themselves have been changed.
            return results.Where(r => r.HasSuspiciousResult).ToList();
        }

        /// <summary>
        /// Marks each result as suspicious and adds it to the unexpected results
        /// </summary>
        /// <param name="results"></param>
        /// <param name="unexpectedResults"></param>
        private static void AddUnexpectedResults(IEnumerable<BoardResultModel> results,HashSet<BoardResultModel> unexpectedResults)
        {
            // Each half is marked on the model itself, so the change shows through the
            // TwinnedBoardResult holding it; adding a half already in the set leaves the set
            // unchanged.
            foreach (var boardResult in results)
            {
                boardResult.SetToSuspicious();
                unexpectedResults.Add(boardResult);
            }
        }
    }
}
