namespace BM3Infrastructure.Enums;

public enum B3I_LocationType
{
    /// <summary>
    /// Zero is NotSet, so an uninitialised value is NotSet rather than Invalid.
    /// </summary>
    Invalid = -1,       // This enum value should never be set. No bridge event can ever have this type. 
    NotSet = 0,   // Value not set or default value
    OnSite = 1,   // Bridge event is played on site.
    Online = 2,   // Bridge event is played online. e.g. via Bridgebase online.
}
