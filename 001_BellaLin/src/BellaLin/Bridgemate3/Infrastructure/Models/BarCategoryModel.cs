/*
 * Holds a bar category's id, name and sort order; ToString prints the id and name, then the sort
 * order in parentheses.
 */
#pragma warning disable IDE1006 // Naming Styles
namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class BarCategoryModel
{
    public byte CategoryId { get; set; }
    public string CategoryName { get; set; } = string.Empty;
    public ushort SortOrder { get; set; }

    public override string ToString() => $"{CategoryId} {CategoryName} ({SortOrder})";
}
