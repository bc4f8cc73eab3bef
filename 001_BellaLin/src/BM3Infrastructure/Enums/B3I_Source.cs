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
    Mock = 100,
    // Data read back from the Bridgemate 3 server, and data the scoring program enters.
    Remote = BM3,
    CARBON = BM3,
    Client = BM3,
    AdhocScore = ScoringProgram
}
