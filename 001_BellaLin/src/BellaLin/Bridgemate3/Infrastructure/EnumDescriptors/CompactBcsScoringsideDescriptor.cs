using BellaLin.Bridgemate3.Infrastructure.Common;
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class CompactBcsScoringsideDescriptor : EnumDescriptor<B3I_ScoringSide>
{
    protected static CompactBcsScoringsideDescriptor? _instance;

    /// <summary>
    /// A single instance usable across the app, with descriptions filled.
    /// </summary>
    public static CompactBcsScoringsideDescriptor Instance => _instance ??= new CompactBcsScoringsideDescriptor();

    /// <summary>
    /// A new instance with all values defined.
    /// </summary>
    /// <returns>the new instance</returns>
    public static CompactBcsScoringsideDescriptor NewInstance() => new CompactBcsScoringsideDescriptor();

    private CompactBcsScoringsideDescriptor()
    { }

    /// <summary>
    /// Only two real sides exist; both show as two-letter texts, so compact columns line up.
    /// </summary>
    protected override void FillDescriptions()
    {
        // The unset side shows "-" rather than an empty text, so it still takes up a visible slot
        // in compact layouts.
        Items.Add(new EnumDescriptionItem<B3I_ScoringSide>(B3I_ScoringSide.NotSetOrDefault, "-"));
        Items.Add(new EnumDescriptionItem<B3I_ScoringSide>(B3I_ScoringSide.NorthSouth, "NS"));
        Items.Add(new EnumDescriptionItem<B3I_ScoringSide>(B3I_ScoringSide.EastWest, "EW"));
    }
}
