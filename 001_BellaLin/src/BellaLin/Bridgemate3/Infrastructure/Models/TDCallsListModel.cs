/*
 * Holds TD call models; its only constructor shown here starts the list empty.
 */
using BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class TDCallsListModel : ModelList<TDCallModel>
    {
        public TDCallsListModel()
        {
        }
    }
}
