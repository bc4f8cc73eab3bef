/*
 * Declares asynchronous table operations for a section. Deletion, log-off and the two reset calls
 * take many table numbers at once, while the TD-call and connection-mode calls act on a single
 * table. Each operation reports a ResultCode.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface ITableManagement
    {
        Task<ResultCode> DeleteTablesAsync(string section, IEnumerable<int> tableNumbers);
        Task<ResultCode> LogOffTablesAsync(string section, IEnumerable<int> tableNumbers);
        Task<ResultCode> ResetBridgematesAsync(string section, IEnumerable<int> tableNumbers);
        Task<ResultCode> ResetSettingsOnBridgematesAsync(string section, IEnumerable<int> tableNumbers);
        Task<ResultCode> ResetTDCallAsync(string section, int tableNumber);
        /// <summary>
        /// Unlike ResetTDCallAsync, this takes a whole TDCallModel rather than a section and table
        /// number.
        /// </summary>
        Task<ResultCode> InsertOrUpdateTDCallAsync(TDCallModel call);
        Task<ResultCode> SetBridgemateToOffline(string section, int tableNumber);
        Task<ResultCode> ResetBridgemateConnectionMode(string section, int tableNumber);
    }
}
