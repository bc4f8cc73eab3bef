using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class BcsDirectionDescriptor : EnumDescriptor<B3I_Direction>
{
    protected static BcsDirectionDescriptor? _instance;

    /// <summary>
    /// A single instance usable across the app, with descriptions filled.
    /// </summary>
    public static BcsDirectionDescriptor Instance => _instance ??= new BcsDirectionDescriptor();

    /// <summary>
    /// A new instance with all values defined.
    /// </summary>
    /// <returns>the new instance</returns>
    public static BcsDirectionDescriptor NewInstance() => new BcsDirectionDescriptor();

    private BcsDirectionDescriptor()
    { }

    /// <summary>
    /// Items are added, not upserted, so calling this twice on one instance would list each
    /// direction twice.
    /// </summary>
    protected override void FillDescriptions()
    {
        // NotSetOrDefault maps to an empty text, so an unset seat shows as blank.
        Items.Add(new EnumDescriptionItem<B3I_Direction>(B3I_Direction.NotSetOrDefault, ""));
        Items.Add(new EnumDescriptionItem<B3I_Direction>(B3I_Direction.North, "N"));
        Items.Add(new EnumDescriptionItem<B3I_Direction>(B3I_Direction.South, "S"));
        Items.Add(new EnumDescriptionItem<B3I_Direction>(B3I_Direction.East, "E"));
        Items.Add(new EnumDescriptionItem<B3I_Direction>(B3I_Direction.West, "W"));
    }
}
