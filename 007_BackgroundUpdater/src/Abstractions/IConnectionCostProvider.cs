namespace BackgroundUpdater.Abstractions;

/// <summary>
/// Provides connection cost information (e.g. whether the active network is metered).
/// </summary>
public interface IConnectionCostProvider
{
    /// <summary>
    /// Returns true if the current network connection is metered (e.g. cellular).
    /// </summary>
    bool IsMeteredConnection();
}
