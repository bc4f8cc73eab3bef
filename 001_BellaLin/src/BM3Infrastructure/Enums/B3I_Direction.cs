namespace BM3Infrastructure.Enums;

/// <summary>
/// Direction used for Score entry, lead card, deal direction, etc.
/// </summary>
public enum B3I_Direction
{
    /// <summary>
    /// Numbered clockwise, N1 E2 S3 W4, so partners differ by 2.
    /// </summary>
    Invalid = -1,		// -1 This is an invalid Direction
    NotSetOrDefault = 0,// 0 Not set or default value
    North = 1,		// 1 North
    East = 2,		// 2 East
    South = 3,		// 3 South
    West = 4,		// 4 West
    None = NotSetOrDefault,
    NotSet = NotSetOrDefault,
    NorthSouth = North	// a pair's device sits at North
}
