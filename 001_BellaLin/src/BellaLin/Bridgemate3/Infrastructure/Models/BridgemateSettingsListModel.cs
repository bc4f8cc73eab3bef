/*
 * A typed list of BridgemateSettingsModel items, created empty.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class BridgemateSettingsListModel : ModelList<BridgemateSettingsModel>
    {
        public BridgemateSettingsListModel() { }
    }
}
