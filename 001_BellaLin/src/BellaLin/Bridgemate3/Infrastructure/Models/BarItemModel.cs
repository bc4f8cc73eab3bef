/*
 * Holds a bar item with its category id, name, sort order and price; ToString prints category-item
 * ids, name and sort order, leaving out price.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class BarItemModel
{
    public byte ItemId { get; set; }
    public byte CategoryId { get; set; }
    public string ItemName { get; set; } = string.Empty;
    public ushort SortOrder { get; set; }
    public int Price { get; set; }

    public override string ToString() => $"{CategoryId}-{ItemId} {ItemName} ({SortOrder})";
}
