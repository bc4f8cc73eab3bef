/*
 * Supplies fixed default Bridgemate 2 settings. The profile name and source arguments are ignored,
 * and the reader is always the empty instance.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public class DefaultBridgemate2SettingsProvider : IBridgemateSettingsProvision<IBridgemate2Settings>
{
    public IBwsReader Reader
    {
        get => EmptyBwsReader.Instance;
        // Assignments are discarded, so the getter keeps returning the empty reader.
        set { }
    }

    public SettingsSource Source => SettingsSource.Default;

    public async Task<Dictionary<(string SectionLetters, int? TableNumber), IBridgemate2Settings>> GetBridgemateSettingsAsync(
        string profileName = "",
        SettingsSource source = SettingsSource.Default, string sectionLetters = "", int? tableNumber = default)
    {
        await Task.CompletedTask;
        // The single entry is keyed by the requested section and table, so a lookup with the
        // caller's own key finds it.
        return new()
        {
            { (sectionLetters, tableNumber), Bridgemate2Settings.DefaultSettings(0, 0) }
        };
    }
}
