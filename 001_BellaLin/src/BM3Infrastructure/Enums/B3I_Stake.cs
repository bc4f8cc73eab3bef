namespace BM3Infrastructure.Enums;

public enum B3I_Stake
{
    /// <summary>
    /// Stake values 1 to 3 step up through normal, doubled and redoubled.
    /// </summary>
    Invalid = -1,		// -1 Invalid stake
    NotSetOrDefault = 0,// 0 Not set or default value
    Normal = 1,		// 1 Normal
    Doubled = 2,		// 2 Doubled
    Redoubled = 3		// 3 Redoubled
}
