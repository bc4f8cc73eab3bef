/*
 * Maps each TDCallStatus to a text showing where a director call stands, from "TD called" through
 * to "Resolved" or "Deferred", through one shared descriptor.
 */
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class TDCallStatusDescriptor : EnumDescriptor<TDCallStatus>
{
    private static TDCallStatusDescriptor? _instance;
    /// <summary>
    /// Built on first read of Instance and reused afterwards.
    /// </summary>
    public static TDCallStatusDescriptor Instance => _instance ??= new TDCallStatusDescriptor();

    private TDCallStatusDescriptor()
    { }

    protected override void FillDescriptions()
    {
        // NotSet maps to an empty text rather than a status word.
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.NotSet, ""));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Launched, "TD called"));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.InProgress, "In progress"));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Resolved, "Resolved"));
        Items.Add(new EnumDescriptionItem<TDCallStatus>(TDCallStatus.Deferred, "Deferred"));
    }
}
