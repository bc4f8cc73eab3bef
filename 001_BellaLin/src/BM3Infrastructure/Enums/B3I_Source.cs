namespace BM3Infrastructure.Enums;

public enum B3I_Source
{
    /// <summary>
    /// Values are stored; keep existing numbers stable when adding sources.
    /// </summary>
    NotSet = 0,
    ScoringProgram = 1,
    BM2 = 2,
    BM3 = 3,
    App = 4,
    Play = 5,
    BCS = 6,
    DataConnector = 7,
    Mock = 100
}
