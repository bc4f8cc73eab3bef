namespace BM3Infrastructure.Enums;

public enum B3I_ScoringSide
{
    /// <summary>
    /// Zero means no side chosen.
    /// </summary>
    NotSetOrDefault = 0,    // Default or not set
    NorthSouth = 1,	// Score line North and South
    EastWest = 2	// Score line East and West
}
