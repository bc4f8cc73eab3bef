/*
 * Maps each TDCallStatus to a prompt naming the click action available from that status, rather
 * than the status itself, which TDCallStatusDescriptor gives.
 */
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class TDCallStatusToggleActionDescriptor : EnumDescriptor<TDCallStatus>
{
    private static TDCallStatusToggleActionDescriptor? _instance;
    /// <summary>
    /// Created on first read and reused afterwards.
    /// </summary>
    public static TDCallStatusToggleActionDescriptor Instance => _instance ??= new TDCallStatusToggleActionDescriptor();

    private TDCallStatusToggleActionDescriptor()
    { }

    protected override void FillDescriptions()
    {
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.NotSet, ""));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Launched, "Click to start handling"));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.InProgress, "Click to resolve"));
        // Resolved and Deferred share "Click to reset", so the prompt alone cannot tell these two
        // statuses apart.
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Resolved, "Click to reset"));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Deferred, "Click to reset"));
    }
}
