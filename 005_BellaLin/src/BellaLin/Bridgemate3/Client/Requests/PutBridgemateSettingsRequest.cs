/*
 * Serializes a settings update whose scope narrows step by step: an optional section, then a table
 * within it, then a direction at that table, followed by a count and the key/value settings.
 * Create works out the flags byte from which scope values are present. GetPayLoad repeats the same
 * nested tests on the properties to decide which scope fields to write. Reading into this type
 * throws.
 */
using System.Collections.Generic;
using System.IO;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBridgemateSettingsRequest : DataPayload
{
    /// <summary>Bits of ParameterFlags: which scope fields follow the flags byte, in payload order.</summary>
    [Flags]
    private enum IncludedParameters : byte { None = 0, Section = 1, Table = 2, BridgemateDirection = 4 }

    public string? SectionLetterId { get; set; }
    public int?    TableNumberId   { get; set; }

    public B3I_Direction? Direction { get; set; }

    public short                      NumberOfBridgemateSettings { get; set; }
    public Dictionary<string, string> BridgemateSettingsList     { get; set; }

    public static PutBridgemateSettingsRequest Create(BridgemateSettingsModel bridgemateSettings) => Create(bridgemateSettings.SectionLetterId,
                                                                                                            bridgemateSettings.TableNumberId.ToNullable(),
                                                                                                            bridgemateSettings.Direction,
                                                                                                            bridgemateSettings.Settings);

    public static PutBridgemateSettingsRequest Create(string? sectionLetterId, int? tableNumberId, B3I_Direction direction, Dictionary<string, string> settings)
    {
        // Each flag needs the one before it: a table is kept only with a section, and a direction
        // only with a table. For section "A", table 3 and direction None the flags are
        // Section|Table, so 3.
        var includeParameters = IncludedParameters.None;
        if (!sectionLetterId.IsNullOrEmpty())
        {
            includeParameters = includeParameters.SetFlag(IncludedParameters.Section);
            if (tableNumberId != null)
            {
                includeParameters = includeParameters.SetFlag(IncludedParameters.Table);
                if (direction != B3I_Direction.None) { includeParameters = includeParameters.SetFlag(IncludedParameters.BridgemateDirection); }
            }
        }

        return new PutBridgemateSettingsRequest { SectionLetterId              = sectionLetterId,
                                                  ParameterFlags               = (byte)includeParameters,
                                                  TableNumberId                = tableNumberId,
                                                  Direction                    = direction,
                                                  NumberOfBridgemateSettings   = (short)settings.Count,
                                                  BridgemateSettingsList       = settings
        };
    }

    public PutBridgemateSettingsRequest() => BridgemateSettingsList = new Dictionary<string, string>();

    public override byte[] GetPayLoad()
    {
        using var    ms  = new MemoryStream();
        using (var outputStream = new DataOutputStream(ms))
        {
            outputStream.Write(ParameterFlags);
            // The fields written depend on these properties, not on ParameterFlags, so changing
            // SectionLetterId, TableNumberId or Direction after Create can leave the flags byte
            // out of step with the bytes that follow it.
            if (!SectionLetterId.IsNullOrEmpty())
            {
                outputStream.Write8(SectionLetterId!);
                if (TableNumberId != null)
                {
                    outputStream.Write(TableNumberId.Value.ToBigEndian());
                    if (Direction != B3I_Direction.None) { outputStream.Write((byte)Direction!.Value); }
                }
            }

            // The count is cast to one byte, so more than 255 settings wrap around: 300 is written
            // as 44. It is the value set by Create and is not recomputed from the dictionary here.
            outputStream.Write((byte)NumberOfBridgemateSettings);
            // Each pair is written key first, then value, in the dictionary's enumeration order.
            foreach (var (key, value) in BridgemateSettingsList)
            {
                outputStream.Write8(key);
                outputStream.Write8(value);
            }
        }

        return ms.ToArray();
    }

    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new System.NotImplementedException();
}
