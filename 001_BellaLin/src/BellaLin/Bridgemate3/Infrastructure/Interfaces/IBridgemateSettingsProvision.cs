using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Supplies device settings keyed by session and table for any settings type.
    /// </summary>
    public interface IBridgemateSettingsProvision<TBridgemateSettings> 
        where TBridgemateSettings : IBridgemateSettings
    {
        public IBwsReader Reader { get; }
        public SettingsSource Source { get; }
        /// <summary>
        /// The key is (SectionLetters, TableNumber). A null table number lets one entry cover a whole
        /// section rather than a single table. Empty strings and a null table mean no filter.
        /// </summary>
        Task<Dictionary<(string SectionLetters, int? TableNumber), TBridgemateSettings>> GetBridgemateSettingsAsync(
            string profileName = "",
            SettingsSource source = SettingsSource.Default,
            string sectionLetters = "",
            int? tableNumber = null);
    }
}
