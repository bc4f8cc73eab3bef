using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class BcsSuitDescriptor : EnumDescriptor<Suit>
{
    protected static BcsSuitDescriptor? _instance;

    /// <summary>
    /// A single instance usable across the app, with descriptions filled.
    /// </summary>
    public static BcsSuitDescriptor Instance => _instance ??= new BcsSuitDescriptor();

    /// <summary>
    /// A new instance with all values defined.
    /// </summary>
    /// <returns>the new instance</returns>
    public static BcsSuitDescriptor NewInstance() => new BcsSuitDescriptor();

    private BcsSuitDescriptor()
    { }

    /// <summary>
    /// Letters follow suit rank from clubs up; "S" here is spades, while the direction descriptor
    /// also uses "S" for South.
    /// </summary>
    protected override void FillDescriptions()
    {
        Items.Add(new EnumDescriptionItem<Suit>(Suit.Clubs, "C"));
        Items.Add(new EnumDescriptionItem<Suit>(Suit.Diamonds, "D"));
        Items.Add(new EnumDescriptionItem<Suit>(Suit.Hearts, "H"));
        Items.Add(new EnumDescriptionItem<Suit>(Suit.Spades, "S"));
        // The unset suit is listed last and gives an empty text, so a contract without a suit
        // shows only its level.
        Items.Add(new EnumDescriptionItem<Suit>(Suit.NotSetOrDefault, ""));
    }
}
