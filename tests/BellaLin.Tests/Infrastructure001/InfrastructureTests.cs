/*
 * Tests the terminal infrastructure layer with xUnit: keyed model lists, the three-byte wire form
 * of a contract and its decoding, mappings between protocol, domain and infrastructure directions,
 * board results built from a queued save event, deals read from bytes, the bar-menu INI serializer
 * and its validation, packed emulation requests, and section-letter ranges. The shared Menu text
 * serves two roles: it is the expected output of the serializer, and it is the valid input that
 * the malformed-menu cases edit one line at a time.
 */
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Helpers;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using Xunit;
using static BellaLin.Bridgemate3.Infrastructure.Models.Bridgemate3Protocol;
using static BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation.EmulationRequest;

namespace BellaLin.Tests.Infrastructure001;

public class InfrastructureTests
{
    [Fact]
    public void ModelListAddsReplacesAndRemovesByKey()
    {
        var calls = new TDCallsListModel();
        Assert.True(calls.Add(new TDCallModel("A", 3, 2)));
        // The list is keyed by the tuple ("A", 3, 2), so a second model with the same key is
        // refused.
        Assert.False(calls.Add(new TDCallModel("A", 3, 2)));

        var replacement = new TDCallModel("A", 3, 2) { Direction = B3I_Direction.East };
        // AddOrReplace puts the new instance in place of the old one, as the Same check confirms.
        // It reports Added for a key the list has not seen.
        Assert.Equal(ModelList<TDCallModel>.UpdateAction.Replaced, calls.AddOrReplace(replacement));
        Assert.Same(replacement, calls.GetById(("A", 3, 2)));
        Assert.Equal(ModelList<TDCallModel>.UpdateAction.Added, calls.AddOrReplace(new TDCallModel("B", 1, 1)));

        // Removal matches by key rather than by reference, so a fresh model with the same key
        // removes the replaced one and leaves only B.
        Assert.True(calls.Remove(new TDCallModel("A", 3, 2)));
        Assert.False(calls.ContainsKey(("A", 3, 2)));
        Assert.Single(calls);
    }

    [Fact]
    public void ContractGoesToTheThreeWireBytesAndBack()
    {
        var contract = new BridgeContract(ContractLevel.Four, Denomination.Hearts, ContractStake.Doubled, ContractTricksMade.Ten,
            PairDirection.EastWest, PlayerDirection.East, false, Suit.Spades, CardFlags.King);

        var bytes = contract.ToByte(isSwitched: true);
        // stake 1 | hearts 2 | level 4; East 1 | switched | 10 tricks; spades 3 | king 13
        Assert.Equal(((byte)0x54, (byte)0x6A, (byte)0x3D), bytes);

        // Vulnerability is not part of the three bytes and is passed as a fourth value. With
        // East-West vulnerable and East declaring, IsVulnerable comes back true.
        var (back, switched, intermediate) = (bytes.Item1, bytes.Item2, bytes.Item3, VulnerabilityFlags.EastWest).ToContract();
        Assert.True(switched);
        Assert.False(intermediate);
        Assert.Equal((ContractLevel.Four, Denomination.Hearts, ContractStake.Doubled, ContractTricksMade.Ten, PlayerDirection.East, Suit.Spades, CardFlags.King, true),
            (back.Level, back.Denomination, back.Stake, back.TricksMade, back.Declarer, back.LeadSuit, back.LeadCard, back.IsVulnerable));
    }

    [Fact]
    public void SpecialResultsUseAZeroFirstByte()
    {
        // A passed board encodes with a zero first byte and decodes to the level Pass.
        Assert.Equal(((byte)0, (byte)0x40, (byte)0x0F), BridgeContract.PassedBoard(PairDirection.EastWest).ToByte(false));
        Assert.Equal(ContractLevel.Pass, ((byte)0, (byte)0x40, (byte)0x0F, VulnerabilityFlags.None).ToContract().Item1.Level);

        // Artificial: bit 4, NS result in bits 3-2, EW result in bits 1-0, declarer always North.
        var artificial = BridgeContract.ArtificiallyScoredBoard(ArtificialScoreType.AveragePlus, PairDirection.NorthSouth, ArtificialScoreType.AverageMinus);
        var bytes = artificial.ToByte(false, ProtocolArtificialResult.AverageMinus);
        // By the layout above, 0x1D is bit 4 plus 3 in the NS field and 1 in the EW field.
        // Decoding gives back AveragePlus for North-South and AverageMinus for the opponents.
        Assert.Equal(((byte)0, (byte)0, (byte)0x1D), bytes);
        var back = (bytes.Item1, bytes.Item2, bytes.Item3, VulnerabilityFlags.None).ToContract().Item1;
        Assert.Equal((ArtificialScoreType.AveragePlus, ArtificialScoreType.AverageMinus), (back.ArtificialResultLevel, back.OpponentArtificialResultLevel));

        // A zero first byte followed by a third byte that has bit 4 clear and does not match the
        // passed pattern is rejected.
        Assert.Throws<InvalidOperationException>(() => ((byte)0, (byte)0, (byte)0x05, VulnerabilityFlags.None).ToContract());
    }

    [Theory]
    [InlineData(ProtocolDirection.North, B3I_Direction.North)]
    [InlineData((ProtocolDirection)7, B3I_Direction.Invalid)]
    public void ProtocolDirectionsMapToSeatsAndUnknownToInvalid(ProtocolDirection wire, B3I_Direction seat)
    {
        // An undefined wire value such as 7 maps to Invalid instead of throwing. Mapping a seat
        // that has no wire value back the other way throws.
        Assert.Equal(seat, Bridgemate3Protocol.ConvertDirection(wire));
        if (seat != B3I_Direction.Invalid) Assert.Equal(wire, Bridgemate3Protocol.ConvertDirection(seat));
        else Assert.Throws<ArgumentOutOfRangeException>(() => Bridgemate3Protocol.ConvertDirection(B3I_Direction.NotSetOrDefault));
    }

    [Fact]
    public void SeatsAndPairsMapToTheirScoringSide()
    {
        // A single seat maps to its pair's side, and NotSet maps to NotSetOrDefault.
        Assert.Equal(B3I_ScoringSide.NorthSouth, PairOrPlayerDirection.South.ConvertToInfrastructure());
        Assert.Equal(B3I_ScoringSide.EastWest, PairOrPlayerDirection.EastWest.ConvertToInfrastructure());
        Assert.Equal(B3I_ScoringSide.NotSetOrDefault, PairOrPlayerDirection.NotSet.ConvertToInfrastructure());
    }

    [Fact]
    public void BoardResultIsBuiltFromASaveBoardResultEvent()
    {
        var contract = new BridgeContract(ContractLevel.Three, Denomination.NoTrump, ContractStake.Normal, ContractTricksMade.Nine,
            PairDirection.NorthSouth, PlayerDirection.North, false, Suit.Hearts, CardFlags.Four);
        var item = new SaveBoardResultEventQueueItem("guid", 12, B3I_Source.BM3, "A", 2, B3I_Direction.North, 1, 5, contract,
            isSwitched: true, pairNS: 3, pairEW: 7);

        Assert.Equal(EventQueueItemType.SaveBoardResult, item.Type);
        Assert.Equal(7, item.DeclaringPair);   // switched: the EW pair sat North-South
        Assert.False(item.IsIndividual);

        var result = new BoardResultModel(item);
        // The key joins "A", 2, 1 and 5 from the event with the North-South side.
        // ContractTricksMade.Nine becomes the plain count 9.
        Assert.Equal(("A", 2, 1, 5, B3I_ScoringSide.NorthSouth), result.Key);
        Assert.Equal((B3I_ContractLevel.Three, B3I_Denomination.NoTrump, 9, B3I_Direction.North, B3I_Suit.Hearts, B3I_CardRank.Four),
            (result.Level, result.Denomination, result.Tricks, result.DeclarerDirection, result.LeadCardSuit, result.LeadCardRank));
        // The switch flag given to the event carries through to PairSwitch.
        Assert.True(result.PairSwitch);
    }

    [Fact]
    public void DealWithVoidsIsReadFromItsBytes()
    {
        // every rank: spades to North, hearts to East, diamonds to South, clubs to West
        var deal = Enumerable.Repeat((byte)0x1B, 13).ToArray().ToHandrecord();
        Assert.Equal(CardFlags.Void, deal.NorthHearts);
        Assert.True(deal.IsNotEmptyAndValid());
    }

    /// <summary>
    /// Categories are written in SortOrder order, so Drinks (ID 2) comes before Food (ID 1).
    /// </summary>
    private const string Menu = "[Categories]\nCount=2\nCat1_ID=2\nCat1_Name=Drinks\nCat1_SortOrder=1\nCat2_ID=1\nCat2_Name=Food\nCat2_SortOrder=2\n"
                                + "[Items]\nCount=1\nItem1_ID=9\nItem1_CatID=1\nItem1_Name=Soup\nItem1_Price=250\nItem1_SortOrder=1\n";

    [Fact]
    public void BarMenuIsWrittenAndReadBack()
    {
        var categories = new List<BarCategoryModel> { new() { CategoryId = 1, CategoryName = "Food", SortOrder = 2 }, new() { CategoryId = 2, CategoryName = "Drinks", SortOrder = 1 } };
        var items = new List<BarItemModel> { new() { ItemId = 9, CategoryId = 1, ItemName = "Soup", Price = 250, SortOrder = 1 } };

        var text = BarMenuIniSerializer.Write(categories, items);
        // Line endings are normalised so the comparison does not depend on which ending Write
        // emits.
        Assert.Equal(Menu, text.ReplaceLineEndings("\n"));

        var parsed = BarMenuIniSerializer.Parse(text);
        Assert.True(parsed.Success);
        // Parsed categories print as ID, name and sort order, and they keep their order from the
        // file.
        Assert.Equal(["2 Drinks (1)", "1 Food (2)"], parsed.Categories.Select(c => c.ToString()));
        Assert.Equal((byte)9, parsed.Items.Single().ItemId);
        Assert.Equal(250, parsed.Items.Single().Price);
    }

    /// <summary>
    /// Each case swaps one line of Menu for a bad one. The error text is checked only at its end,
    /// and on failure no categories are returned.
    /// </summary>
    [Theory]
    [InlineData("Count=2", "Count=5", "Category count must be between 1 and 4 (found: 5).")]
    [InlineData("Cat2_ID=1", "Cat2_ID=2", "duplicate category ID 2.")]
    [InlineData("Item1_CatID=1", "Item1_CatID=4", "Item1_CatID refers to category 4, which is not defined.")]
    [InlineData("Item1_Price=250", "Item1_Price=16777216", "Item1_Price is out of range.")]
    [InlineData("Cat1_SortOrder=1", "Cat1_SortOrder=x", "Cat1_SortOrder is missing or not a number.")]
    public void MalformedBarMenuIsRejectedAtTheFirstBadEntry(string line, string malformed, string message)
    {
        var parsed = BarMenuIniSerializer.Parse(Menu.Replace(line, malformed));
        Assert.False(parsed.Success);
        Assert.EndsWith(message, parsed.ErrorMessage);
        Assert.Empty(parsed.Categories);
    }

    [Fact]
    public void BarItemIdsAreNumberedWithinTheirCategory()
    {
        // Replacing Count=1 raises the item count to 2 to cover the appended Tea item, which
        // reuses ID 9 in category 2. Item IDs only need to differ within a category, so moving Tea
        // into category 1 is rejected.
        var menu = Menu.Replace("Count=1", "Count=2") + "Item2_ID=9\nItem2_CatID=2\nItem2_Name=Tea\nItem2_Price=150\nItem2_SortOrder=2\n";

        Assert.True(BarMenuIniSerializer.Parse(menu).Success);
        Assert.EndsWith("duplicate item ID 9.", BarMenuIniSerializer.Parse(menu.Replace("Item2_CatID=2", "Item2_CatID=1")).ErrorMessage);
    }

    [Fact]
    public void EmulatedTerminalRequestsPackTheirFields()
    {
        // header (protocol 1, type), table 5 and East packed as 0x0051, section number
        Assert.Equal(new byte[] { 0x01, (byte)EventQueueItemType.Connect, 0x00, 0x51, 0x02 },
            new ConnectEmulationRequest(2, 5, EmulationDirection.East).GetBytes());
        // round, direction << 2 | moment, then nibbles B(generated) 1 2 3 F(end) 0(filler)
        Assert.Equal(new byte[] { 0x01, (byte)EventQueueItemType.SetPlayerNumber, 0x04, (2 << 2) | 1, 0xB1, 0x23, 0xF0 },
            new SetPlayerNumberEmulationRequest("*123", 4, ExtendedEmulationDirection.South, EmulationMoment.DuringPlay).GetBytes());
        // A player number made of letters is rejected when the request is built.
        Assert.Throws<ArgumentException>(() => new SetPlayerNumberEmulationRequest("abc", 1, ExtendedEmulationDirection.North, EmulationMoment.BeforePlay));
    }

    [Fact]
    public void SectionLetterRangesAreParsedAndWritten()
    {
        // Items are trimmed and upper-cased, ranges are expanded, and the result is sorted.
        Assert.Equal(["A", "B", "C", "E"], " c, a-b,E ".ParseRange());
        // The letters are sorted first, each unbroken run becomes a range, and the runs are joined
        // with " + ".
        Assert.Equal("A-F + I-K", new[] { "A", "E", "C", "B", "D", "F", "I", "K", "J" }.ToRangeString());
        // The test expects the whole text back as a single invalid entry.
        Assert.Equal(["A-C;1"], SectionLettersRangeConverter.GetInvalidRanges("A-C;1"));
    }
}
