using System;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public enum OptimalContractCalculationOptions
    {
        NotSet,
        NoCalculation,
        WhenAbsent,
        Always
    }

    // PlayerExportMode stands twice; IApplicationSettings.cs holds the one its settings use, so this one stays out of the build.
#if OTHER_PLAYEREXPORTMODE
    /// <summary>
    /// Delimiter and quoting are separate bits, so combined modes such as CommaQuoteEmbedded are
    /// ORs, e.g. 1 | 4 = 5.
    /// </summary>
    [Flags]
    public enum PlayerExportMode
    {
        None = 0,
        CommaDeliminated = 1,
        SemicolonDeliminated = 2,
        DoubleQuoteEmbedded = 4,
        /// <summary>
        /// IncludeHeaders is value 8, so it can be added to any mode, e.g. 5 | 8 = 13.
        /// </summary>
        IncludeHeaders = 8,
        CommaQuoteEmbedded = CommaDeliminated | DoubleQuoteEmbedded,
        SemicolonQuoteEmbedded = SemicolonDeliminated | DoubleQuoteEmbedded,
    }
#endif

    public enum PlayerRegistrationStatus
    {
        Unregistered = 0,
        RegisteredWithUnknownNumber,
        RegisteredThroughDataWithoutNumber,
        RegisteredThroughDataWithNumber,
        RegisteredThroughNumber,
        RegisteredByScoringProgram
    }

    public enum SettingsSource
    {
        NotSet = 0,
        Default = 1,
        ScoringFile = 2,
        Application = 3
    }

    public enum UpdateRequest
    {
        /// <summary>
        /// NoUpdates is -1, below NotSet at 0, so it is distinct from an unset default value.
        /// </summary>
        NoUpdates = -1,
        NotSet = 0,
        UpdateMovement = 1,
        DeleteMovement = 2,
        DeleteTable = 3,
        ResetBridgemate = 4,
        UpdateBridgemateSettings = 5,
        Handrecord = 6,
        SpecialProcedure = 7,
        UpdateKeepAlive = 8
    }
}
