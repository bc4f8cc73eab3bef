namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the connection mode for Bridgemate devices.
    /// </summary>
    public enum Bm3ConnectionMode
    {
        /// <summary>
        /// Connection mode has not been set (default state)
        /// </summary>
        NotSet = 0,
        
        /// <summary>
        /// Online mode
        /// </summary>
        Online = 1,
        
        /// <summary>
        /// Offline mode
        /// </summary>
        Offline = 2
    }
}
