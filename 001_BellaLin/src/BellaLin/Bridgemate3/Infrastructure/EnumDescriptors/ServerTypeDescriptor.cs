/*
 * Gives each BridgemateServerType its full display name, such as "Bridgemate 3" for BM3, through
 * one shared descriptor.
 */
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class ServerTypeDescriptor : EnumDescriptor<BridgemateServerType>
{
    private static ServerTypeDescriptor? _instance;
    /// <summary>
    /// Built on first read of Instance and reused afterwards, and the private constructor leaves
    /// this as the only way to obtain it.
    /// </summary>
    public static ServerTypeDescriptor Instance => _instance ??= new ServerTypeDescriptor();

    private ServerTypeDescriptor()
    { }

    protected override void FillDescriptions()
    {
        // NotSet shows as an empty text rather than a name.
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.NotSet, ""));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.BM2, "Bridgemate 2"));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.BM3, "Bridgemate 3"));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.App, "App"));
        Items.Add(new EnumDescriptionItem<BridgemateServerType>(BridgemateServerType.Mock, "Mock"));
    }
}
