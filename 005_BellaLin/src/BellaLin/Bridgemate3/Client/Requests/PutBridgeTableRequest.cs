/*
 * Serializes a request that names a single table: the section letter is written with Write8, then
 * the table number after ToBigEndian, with no flags byte. Both Create overloads only copy the two
 * values, and reading into this type throws.
 */
using System;
using System.IO;
using System.Linq;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Infrastructure.Models;

using static BM3Infrastructure.Enums.CommunicationResult;
using static BM3Infrastructure.Enums.IncludedParameters;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBridgeTableRequest : DataPayload
{
    public string? SectionLetterId { get; set; }
    public int     TableNumberId   { get; set; }

    public static PutBridgeTableRequest Create(BridgeTableModel tableModel) => Create(tableModel.SectionLetterId, tableModel.TableNumberId);

    public static PutBridgeTableRequest Create(string? sectionLetterId, int tableNumberId) => new PutBridgeTableRequest { SectionLetterId = sectionLetterId, TableNumberId = tableNumberId };

    public override byte[] GetPayLoad()
    {
        // ToArray at the end still works after this MemoryStream is closed, so it does not matter
        // whether disposing the writer also closes it.
        using var ms = new MemoryStream();
        using (var dataOutputStream = new DataOutputStream(ms))
        {
            dataOutputStream.Write8(SectionLetterId!);
            dataOutputStream.Write(TableNumberId.ToBigEndian());
        }

        return ms.ToArray();
    }

    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
