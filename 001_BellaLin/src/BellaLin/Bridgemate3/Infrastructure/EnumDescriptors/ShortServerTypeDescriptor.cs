/*
 * Gives each BridgemateServerType a label of at most three characters, a compact counterpart of
 * ServerTypeDescriptor's full names, through one shared descriptor.
 */
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class ShortServerTypeDescriptor : EnumDescriptor<BridgemateServerType>
{
    private static ShortServerTypeDescriptor? _instance;
    /// <summary>
    /// Created on first read and reused, and the private constructor makes Instance the only way
    /// in.
    /// </summary>
    public static ShortServerTypeDescriptor Instance => _instance ??= new ShortServerTypeDescriptor();

    private ShortServerTypeDescriptor()
    { }

    protected override void FillDescriptions()
    {
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.NotSet, ""));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.BM2, "Bm2"));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.BM3, "Bm3"));
        // App's label is the enum member name itself, "App", taken by nameof, so renaming the
        // member changes the text.
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.App, nameof(BridgemateServerType.App)));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.Mock, "Mck"));
    }
}
