/*
 * Exercises framework helpers with xUnit: an enum descriptor that maps values to texts, a settings
 * service base class run over an in-memory dictionary, a pager's Init, and extension methods for
 * numbers, range texts, strings, collections, concurrent counters and flag enums. Nested
 * subclasses fill in the abstract members so that each base class's protected logic can be called
 * directly. Each test builds its own objects, so the tests share no state.
 */
using System.Collections.Concurrent;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Settings;
using BellaLin.Framework.Net5.SpecialTypes;
using Xunit;

namespace BellaLin.Tests.Framework004
{
    public enum Fw004Colour { None = 0, Red = 1, Green = 2, Blue = 4 }

    public class FrameworkTests
    {
        /// <summary>
        /// Green gets both a list entry and a dictionary entry, with different texts, and Blue gets
        /// neither, so this one descriptor covers every lookup outcome the first test checks.
        /// </summary>
        private class ColourDescriptor : EnumDescriptor<Fw004Colour>
        {
            protected override void FillDescriptions()
            {
                Items.Add(new EnumDescriptionItem<Fw004Colour>(Fw004Colour.Red, "red"));
                Items.Add(new EnumDescriptionItem<Fw004Colour>(Fw004Colour.Green, "green"));
                ItemDictionary.AddOrUpdate(Fw004Colour.Green, "GREEN");
            }
        }

        private class MemorySettings : SettingsService<string>
        {
            private readonly Dictionary<string, object> _store = new();
            protected override object GetSetting(string key, object defaultValue = null, string profileName = null) => _store.GetValueOrDefault(key, defaultValue);
            // Stores text, as the registry does.
            protected override void SaveSetting(string key, object value, string profileName) => _store[key] = value.ToString();
            public override void Load() { }
            public override void Persist() { }
            public (bool, string, long, Fw004Colour) RoundTrip(string text)
            {
                SaveBooleanSetting("b", true);
                SaveStringSetting("s", text);
                SaveIntegerSetting("i", 42);
                SaveEnumSetting("e", Fw004Colour.Blue);
                return (GetBooleanSetting("b"), GetStringSetting("s", "dflt"), GetIntegerSetting("i"), GetEnumSetting("e", Fw004Colour.Red));
            }
            /// <summary>
            /// Purple names no Fw004Colour member, so the enum getter cannot parse it and the test
            /// expects the default Green instead.
            /// </summary>
            public Fw004Colour BadEnum() { SaveStringSetting("x", "Purple"); return GetEnumSetting("x", Fw004Colour.Green); }
        }

        [Fact]
        public void EnumDescriptorGivesFilledTextsDictionaryFirstThenDefault()
        {
            var descriptor = new ColourDescriptor();
            Assert.Equal("red", descriptor.GetDescription(Fw004Colour.Red));
            // Green's dictionary text wins over its list text "green", and Blue, which has no
            // entry, falls back to its member name.
            Assert.Equal("GREEN", descriptor.GetDescription(Fw004Colour.Green));
            Assert.Equal("Blue", descriptor.GetDescription(Fw004Colour.Blue));
        }

        [Fact]
        public void SettingsServiceConvertsStoredTextAndFallsBackToDefaults()
        {
            var settings = new MemorySettings();
            Assert.Equal((true, "abc", 42L, Fw004Colour.Blue), settings.RoundTrip("abc"));
            // A null string that has been saved reads back as the caller's default "dflt".
            Assert.Equal("dflt", settings.RoundTrip(null).Item2);
            Assert.Equal(Fw004Colour.Green, settings.BadEnum());
        }

        /// <summary>
        /// Letters are 1-based: 3 gives 'C' and 26 gives 'Z', while 0 gives a space and -5 gives
        /// '?'. In the even rounding, -5 goes to -6, and 26 rounds up to the fourfold 28.
        /// </summary>
        [Theory]
        [InlineData(3, true, 4, 4, 'C', "+3")]
        [InlineData(-5, true, -6, 0, '?', "-5")]
        [InlineData(0, false, 0, 0, ' ', "0")]
        [InlineData(26, false, 26, 28, 'Z', "+26")]
        public void NumberRules(int n, bool odd, int even, int fourfold, char letter, string signed)
        {
            Assert.Equal(odd, n.IsOdd());
            Assert.Equal(even, n.RoundUpToEven());
            Assert.Equal(fourfold, n.RoundUpToFourfold());
            Assert.Equal(letter, n.ToUpperCaseAscii());
            Assert.Equal(signed, n.ToSignedString());
            if (letter is >= 'A' and <= 'Z') Assert.Equal(n, letter.ToAsciiNumber());
        }

        [Fact]
        public void RangeTextsParseAndRoundTrip()
        {
            const string text = "1-3, 5,3,9-12,x";
            var parsed = text.ParseToDistinctValues(1, 10).OrderBy(v => v).ToList();
            Assert.Equal([1, 2, 3, 5], parsed);
            // 9-12 is rejected whole because it passes the upper bound 10, and x is not a number.
            // Spaces around items are tolerated.
            Assert.Equal(["9-12", "x"], text.ExtractInvalidRanges(1, 10));
            // Runs of consecutive values collapse, so 1,2,3,5 becomes 1-3,5.
            Assert.Equal("1-3,5", parsed.ConstructRangeDescription());
        }

        [Fact]
        public void TextAndCollectionRules()
        {
            Assert.Equal("Cafe Zoe", "Café Zoë".RemoveDiacritics());
            Assert.Equal("NT ", "NT".AlignLeftToLength(3));
            Assert.True(new[] { 2, 1, 3, 2 }.IsConsecutiveFrom1());
            Assert.False(new[] { 1, 3 }.IsConsecutiveFrom1());
            Assert.False(new[] { 1, 2, 1 }.AllValuesAreDifferent());

            var counts = new ConcurrentDictionary<OrderedCompositeKey, int>();
            // The keys (2,1) and (1,2) must compare equal, because both calls update a single
            // counter that reads back 4. SafeGet returns 0 for a key that was never added.
            counts.AddOrIncrement(new OrderedCompositeKey(2, 1), 2);
            counts.AddOrIncrement(new OrderedCompositeKey(1, 2));
            Assert.Equal(4, counts.SafeGet(new OrderedCompositeKey(1, 2)));
            Assert.Equal(0, counts.SafeGet(new OrderedCompositeKey(1, 3)));
        }

        [Fact]
        public void EnumFlagRules()
        {
            var colour = Fw004Colour.Red.SetFlag(Fw004Colour.Blue);
            // The set flags come back in ascending value order, and None is not among them.
            Assert.Equal(new Enum[] { Fw004Colour.Red, Fw004Colour.Blue }, colour.GetSetFlags());
            Assert.Equal(colour, new[] { Fw004Colour.Blue, Fw004Colour.Red, Fw004Colour.Blue }.Condense());
            // Names are matched regardless of case, and an unknown name yields null instead of
            // throwing.
            Assert.Equal(Fw004Colour.Green, "green".ParseToEnum<Fw004Colour>());
            Assert.Null("purple".ParseToEnum<Fw004Colour>());
        }

        [Fact]
        public void PagerInitFailsWithoutATransmitter()
        {
            // The test expects Init to report failure by returning false when no transmitter is
            // available.
            Assert.False(new BellaLin.Framework.Net5.Pagers.PagerTransmitter().Init());
        }
    }
}
