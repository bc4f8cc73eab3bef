/*
 * Unit tests for the bridge domain library. They cover contract parsing and writing, point scores,
 * deals numbered by PavlicekBook, hand record checks, movements with their validators, and
 * descriptions taken from resources. Inputs are built locally: Movement() returns a fresh
 * two-table, two-round TestMovement on each call, and Deal() turns a PBN deal string into a
 * BridgeHandrecord. Expected strings and numbers are fixed English texts and standard duplicate
 * bridge scores.
 */
using System.Linq;
using System.Numerics;
using BellaLin.Bridge.Net5;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.EnumDescriptions;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.Properties;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridge.Net5.Validation;
using BellaLin.Framework.Net5.Validation;
using DomainTypes;
using Xunit;

namespace BellaLin.Tests.Bridge003
{
    public class BridgeTests
    {
        /// <summary>
        /// Minimal concrete BridgeMovement. GetSeatingsList ignores the board group argument and
        /// returns the same mutable list every time, so RemoveAt on that list changes what a
        /// validator later sees.
        /// </summary>
        private class TestMovement : BridgeMovement
        {
            private readonly List<Seating> _seatings = new();
            public override string ParentSystemName { get; set; }
            public override List<Seating> GetSeatingsList(int? boardGroupNumber = null) => _seatings;
        }

        // Two tables, two rounds, four pairs: everybody meets every opponent once.
        private static TestMovement Movement()
        {
            // Seatings are given as round, table, then pairs. The assertions in
            // MovementRoundsAndSeatings read the third and fourth values back as North and East
            // and the fifth as the board group, so round 2 table 1 seats pair 1 against pair 4 on
            // group 2.
            var movement = new TestMovement { NumberOfContestants = 4, NumberOfRounds = 2, NumberOfTables = 2, NumberOfBoardGroups = 2 };
            movement.AddSeating(1, 1, 1, 2, 1, 0);
            movement.AddSeating(1, 2, 3, 4, 2, 0);
            movement.AddSeating(2, 1, 1, 4, 2, 0);
            movement.AddSeating(2, 2, 3, 2, 1, 0);
            return movement;
        }

        private static BridgeHandrecord Deal(string pbn)
        {
            var handrecord = new BridgeHandrecord();
            var players = new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West };
            var suits = new[] { Suit.Spades, Suit.Hearts, Suit.Diamonds, Suit.Clubs };
            // Substring(2) drops the "N:" prefix, so the string must start with North. Hands then
            // follow in N, E, S, W order, and each hand's dotted parts in S, H, D, C order,
            // matching the two arrays above.
            var hands = pbn.Substring(2).Split(' ');
            for (var p = 0; p < 4; p++)
                for (var s = 0; s < 4; s++)
                    handrecord.SetSuit(players[p], suits[s], hands[p].Split('.')[s].ToCardEnum(CardSymbols.PbnSymbols()));
            return handrecord;
        }

        /// <summary>
        /// Each case goes through Parse and then BridgeContractWriter. The data shows T written as
        /// 10, lowercase accepted, and K and O read as clubs and East. P, NG and the percentage
        /// split come back with direction N, and NG and the split land in Remarks with an empty
        /// Contract.
        /// </summary>
        [Theory]
        [InlineData("4HXN-1SA", "4 H x", "-1", "SA", "N", "")]
        [InlineData("4HXN-1ST", "4 H x", "-1", "S10", "N", "")]
        [InlineData("3nts+1", "3 NT", "+1", "", "S", "")]
        [InlineData("6SNS=", "6 S", "=", "", "NS", "")]
        [InlineData("2KxxO=", "2 C xx", "=", "", "E", "")]
        [InlineData("P", "PASS", "", "", "N", "")]
        [InlineData("NG", "", "", "", "N", "Not played")]
        [InlineData("60% 40%", "", "", "", "N", "60%-40%")]
        public void ParsedContractIsWrittenBack(string text, string contract, string result, string lead, string direction, string remarks)
        {
            var written = new BridgeContractWriter().Write(BridgeContract.Parse(text));

            Assert.Equal(new[] { contract, result, lead, direction, remarks },
                new[] { written.Contract, written.Result, written.LeadCard, written.Direction, written.Remarks });
        }

        [Theory]
        [InlineData("8HN=")]   // no such level
        [InlineData("4S=")]    // no declarer
        [InlineData("  ")]     // nothing typed
        public void MalformedContractIsRejected(string text)
        {
            // Parse signals a malformed text by returning null rather than throwing.
            Assert.Null(BridgeContract.Parse(text));
        }

        /// <summary>
        /// Expected values are standard duplicate scores for the declaring side. For example,
        /// 1CXXN= not vulnerable is 20 x 4 = 80 for tricks, below game, so 50 part-score plus 100
        /// for making redoubled gives 230. 7NTN= vulnerable is 220 + 500 game + 1500 grand slam =
        /// 2220. 3DXN-4 not vulnerable is 100 + 200 + 200 + 300 = 800 lost.
        /// </summary>
        [Theory]
        [InlineData("4SN=", true, 620)]
        [InlineData("3NTS+1", false, 430)]
        [InlineData("6HXN-2", true, -500)]
        [InlineData("P", false, 0)]
        [InlineData("2HXN=", false, 470)]
        [InlineData("1CXXN=", false, 230)]
        [InlineData("4SXN+1", true, 990)]
        [InlineData("3DXN-4", false, -800)]
        [InlineData("4HN-2", true, -200)]
        [InlineData("3NTXXN-3", false, -1000)]
        [InlineData("6SN=", false, 980)]
        [InlineData("7NTN=", true, 2220)]
        public void ContractScoresForDeclaringSide(string text, bool vulnerable, int score)
        {
            var contract = BridgeContract.Parse(text);
            // The text carries no vulnerability, so each case sets it before scoring.
            contract.IsVulnerable = vulnerable;

            Assert.Equal(score, PointScoreCalculator.GetScoreAccoringToScoringSide(contract));
        }

        [Fact]
        public void ScoreSignFollowsSideAndDefence()
        {
            // East declares, so North-South see the made 620 as -620. GetScoreForDeclaringSide
            // still gives the declarer's 620, and setting HasDefended turns the scoring-side score
            // into -620.
            var contract = BridgeContract.Parse("4SE=");
            contract.IsVulnerable = true;

            Assert.Equal(-620, contract.NorthSouthPointScore);
            Assert.Equal(-620, contract.GetNorthSouthScore());
            Assert.Equal(620, PointScoreCalculator.GetScoreForDeclaringSide(contract, null));
            contract.HasDefended = true;
            Assert.Equal(-620, PointScoreCalculator.GetScoreAccoringToScoringSide(contract));
            // CheckScore classifies a raw number: 620 exists as a vulnerable score, while 625
            // matches no contract at all.
            Assert.True(PointScoreCalculator.CheckScore(620).HasFlag(PointScoreCheckFlags.Vulnerable));
            Assert.Equal(PointScoreCheckFlags.DoesNotExist, PointScoreCalculator.CheckScore(625));
            // A cancelled board is expected to have no contract score, so asking for one throws.
            Assert.Throws<ArgumentException>(() => PointScoreCalculator.GetScoreForDeclaringSide(BridgeContract.CancelledBoard()));
        }

        [Fact]
        public void DealByNumberIsFullAndRepeatable()
        {
            var book = new PavlicekBook();
            // The three numbers are the first, an arbitrary large, and the last valid deal index.
            // Each must give 52 owners in 0..3 with 13 cards each, repeat on a second call, and
            // map back to its number.
            foreach (var number in new[] { BigInteger.Zero, BigInteger.Parse("12345678901234567890"), ImpossibleBook.NumberOfBridgeHands - 1 })
            {
                var deal = book.GetDeal(number);
                Assert.Equal(52, deal.Length);
                Assert.All(Enumerable.Range(0, 4), hand => Assert.Equal(13, deal.Count(owner => owner == hand)));
                Assert.Equal(deal, book.GetDeal(number));
                Assert.Equal(number, book.GetDealNumber(deal));
            }
            Assert.NotEqual(book.GetDeal(BigInteger.One), book.GetDeal(BigInteger.Zero));
            // NumberOfBridgeHands itself is one past the valid range, so it must be refused.
            Assert.Throws<ArgumentOutOfRangeException>(() => book.GetDeal(ImpossibleBook.NumberOfBridgeHands));
            // The crypto-random generator is checked only for producing a complete, consistent
            // hand record.
            Assert.True(new CryptoBridgeDealByNumberGenerator().GetRandomHandrecord().IsNotEmptyAndValid());
        }

        [Fact]
        public void HandrecordRules()
        {
            const string pbn = "N:AKQ2.KJ5.T93.A84 JT98.AQ3.K72.QJ3 765.T987.AQ5.K92 43.642.J864.T765";
            var handrecord = Deal(pbn);

            Assert.True(handrecord.IsNotEmptyAndValid());
            // The club ten lies in West's T765.
            Assert.Equal(PlayerDirection.West, handrecord.GetOwnerForCards()[(Suit.Clubs, CardFlags.Ten)]);
            // High-card points count A=4, K=3, Q=2, J=1. North's AKQ2.KJ5.T93.A84 is 9 + 4 + 0 + 4
            // = 17, East has 13, South 9, and West only the diamond jack, 1; together they make
            // 40.
            Assert.Equal(new[] { 17, 13, 9, 1 }, handrecord.GetHonourCountPointsDictionary().Values);
            Assert.Equal(handrecord, Deal(pbn));
            var copy = new BridgeHandrecord();
            handrecord.CopySuitsTo(copy);
            Assert.Equal(handrecord, copy);
            // Given the other three club holdings, the remaining hand is North's A84.
            Assert.Equal(CardFlags.Ace | CardFlags.Eight | CardFlags.Four,
                BridgeHandrecord.CalculateRemainingHand(handrecord.EastClubs, handrecord.SouthClubs, handrecord.WestClubs));

            handrecord.WestClubs = handrecord.WestClubs | CardFlags.Ace;   // one card in two hands
            Assert.False(handrecord.IsNotEmptyAndValid());
            // A missing suit also fails the check, not only a card held twice.
            handrecord.NorthSpades = null;
            Assert.False(handrecord.IsNotEmptyAndValid());
            // X is not among the PBN card symbols, so the conversion throws.
            Assert.Throws<ArgumentException>(() => "AKX".ToCardEnum(CardSymbols.PbnSymbols()));

            // In the standard duplicate cycle, board 20 is vulnerable for both sides and board 6
            // is dealt by East.
            Assert.Equal(VulnerabilityFlags.All, 20.Vulnerability());
            Assert.Equal(PlayerDirection.East, 6.GetDealer());
        }

        [Fact]
        public void MovementRoundsAndSeatings()
        {
            var movement = Movement();
            var round2 = movement.CreateRoundDictionary()[2];

            Assert.Equal((1, 4, 2), (round2[1, 0].North, round2[1, 0].East, round2[1, 0].BoardGroup));
            // Table 3 lies beyond the two tables, yet indexing it still yields an entry, one with
            // no participants.
            Assert.False(round2[3, 0].HasParticipants);
            Assert.Equal(2, movement.CreateTableDictionary()[2][2].East);
            // Pair 4 plays round 2 at table 1. An unknown pair 9 gets a seating marked IsNothing
            // rather than an exception.
            Assert.Equal(1, movement.FindSeatingForParticipantInRound(4, 2).Table);
            Assert.True(movement.FindSeatingForParticipantInRound(9, 2).IsNothing);
            // The two calls are expected to give 2 then 4, which are pair 1's opponents in rounds
            // 1 and 2 of the seatings above.
            Assert.Equal(new[] { 2, 4 }, movement.GetOtherPlayers(1, 1).Concat(movement.GetOtherPlayers(2, 1)));
            Assert.True(movement.ContestantsMeetOnce());
            Assert.DoesNotContain(movement.GetSeatingsList(), seating => seating.HasWaitTable);

            // A third round seating 2 against 1 makes pairs 1 and 2 meet twice. The validator
            // reports this as a warning, GetMeetings counts it under the ordered key (2, 1), and
            // ContestantsMeetOnce then returns false.
            movement.AddSeating(3, 1, 2, 1, 1, 0);
            var validator = new MovementValidator(movement, ValidationScope.Direct);
            validator.ContestantsMeetOnce(movement);
            Assert.Equal("Contestants 1 and 2 meet more than once (2 meetings).", Assert.Single(validator.Warnings).ErrorMessage);
            Assert.Equal(2, movement.GetMeetings()[new BellaLin.Framework.Net5.SpecialTypes.OrderedCompositeKey(2, 1)]);
            Assert.False(movement.ContestantsMeetOnce());
            Assert.Throws<ArgumentException>(() => new MovementRound(1, movement.GetSeatingsList().Append(new Seating(5, 6, 1, 1, 1))));
        }

        [Fact]
        public void ValidatorReportsMissingTable()
        {
            var movement = Movement();
            // Index 3 is the fourth seating, round 2 table 2, so removing it leaves that table
            // without a seating in round 2.
            movement.GetSeatingsList().RemoveAt(3);
            var validator = new MovementValidator(movement, ValidationScope.Direct);

            validator.Validate();

            var error = Assert.Single(validator.Errors, e => e.Error == MovementValidationError.TableIsNotAssigned);
            Assert.Equal("Round 2: table 2 has no seating.", error.ErrorMessage);
        }

        [Fact]
        public void BoardgroupFromLabelsRemovesTheOffset()
        {
            // The test expects labels 7 to 10 to give group 2 for the argument 2, and labels 9 to
            // 12 to throw InvalidOperationException instead of yielding a group.
            Assert.Equal(2, new Seating { LowBoardLabel = 7, HighBoardLabel = 10 }.CalculatedBoardgroup(2));
            Assert.Throws<InvalidOperationException>(() => new Seating { LowBoardLabel = 9, HighBoardLabel = 12 }.CalculatedBoardgroup(2));
        }

        [Fact]
        public void CombiValidatorWarnsOfMissingSeatings()
        {
            // A movement with no seatings is expected to give exactly one warning, NoSeatings.
            var validator = new CombiMovementValidator(new TestMovement(), ValidationScope.Direct);

            validator.Validate();

            Assert.Equal(MovementValidationError.NoSeatings, Assert.Single(validator.Warnings).Error);
        }

        [Fact]
        public void OppositeSeatIsThePartner()
        {
            Assert.Equal(new[] { PlayerDirection.South, PlayerDirection.West, PlayerDirection.North, PlayerDirection.East },
                new[] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West }.Select(seat => seat.Opposite()));
        }

        [Fact]
        public void DescriptionsComeFromResources()
        {
            // Expected texts are the English resource strings, including the spacing of the log
            // registration form.
            var contract = BridgeContract.Parse("4HXN-1");
            Assert.Equal("4H  x  -1 by North (played)", contract.ToLogRegistration());
            Assert.Equal("N 4Hx -1", contract.GetDescription());
            Assert.Equal("Pass", BridgeContract.PassedBoard().ToString());
            Assert.Equal("North-South", VulnerabilityFlags.NorthSouth.GetLongDescription());
            Assert.Equal("EW", VulnerabilityFlags.EastWest.GetShortDescription());
            Assert.Equal("Queen", CardFlagsTextDescriptor.Intance.GetDescription(CardFlags.Queen));
            Assert.Equal("W", CompactPairOrPlayerDescriptor.Instance().GetDescription(PairOrPlayerDirection.West));
        }
    }
}
