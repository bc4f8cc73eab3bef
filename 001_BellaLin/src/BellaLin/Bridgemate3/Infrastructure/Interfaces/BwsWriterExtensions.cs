/*
 * Runs a batch of player-data queue items through any IBwsWriter by calling
 * HandlePlayerEventQueueItem once per item, in list order.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public static class BwsWriterExtensions
{
    public static List<(SetPlayerDataEventQueueItem, PlayerWriteResult)> HandlePlayerEventQueueItemsOneByOne(this IBwsWriter writer, IReadOnlyList<SetPlayerDataEventQueueItem> items)
    {
        var results = new List<(SetPlayerDataEventQueueItem Item, PlayerWriteResult playerWriteResult)>();
        foreach (var item in items)
        {
            var result = writer.HandlePlayerEventQueueItem(item);
            // Pairs each result with its item; an empty input gives an empty list.
            results.Add((item,result));
        }
        return results;
    }
}
