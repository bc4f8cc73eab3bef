/*
 * Declares a plain header and content pair, and a typed list of bridge tables that can find one
 * table by its number.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class TabItem
{
    public string? Header { get; set; }
    public string? Content { get; set; }
}
public class BridgeTableListModel : ModelList<BridgeTableModel>
{
    public BridgeTableListModel()
    {
    }

    public BridgeTableListModel(IEnumerable<BridgeTableModel> tables) : base(tables)
    {
    }

    public BridgeTableModel? GetTable(int tableNumber)
    {
       // SingleOrDefault gives null when no table has this number and throws when two or more do,
       // for example the same number in two sections.
       return this.SingleOrDefault(tbl => tbl.TableNumberId == tableNumber);
    }
}
