' Declares the integer enumerations that the adapter exposes to COM clients, gathered in one
' COM-visible module. Option Strict On means code converting between these enums and integers must
' do so explicitly. Several enums share numbering schemes: each ComCardRank value is the bit
' position of the matching ComCardFlags member, and ComSuit uses the same numbers as
' ComDenomination for the four suits. COM callers see the integer values, not the names, so
' renumbering a member changes what existing callers send and receive.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices

<ComVisible(True)>
Public Module Enums

#Region "Public Enums"
    <ComVisible(True)>
    Public Enum ComAuthenticationType
        None = 0
        WPA = 16
    End Enum

    ''' <summary>
    ''' Each card flag is 2 raised to that card's ComCardRank value: Two is rank 2, giving 2^2 = 4,
    ''' and Ace is rank 14, giving 2^14 = 16384, so a set of ranks combines with Or into one
    ''' integer.
    ''' </summary>
    <Flags()>
    <ComVisible(True)>
    Public Enum ComCardFlags
        ''' <summary>
        ''' As a signed integer, -1 has every bit set, so testing Empty with HasFlag returns true
        ''' for every card, while Void (0) holds no cards.
        ''' </summary>
        Empty = -1
        Void = 0
        Two = 4
        Three = 8
        Four = 16
        Five = 32
        Six = 64
        Seven = 128
        Eight = 256
        Nine = 512
        Ten = 1024
        Jack = 2048
        Queen = 4096
        King = 8192
        Ace = 16384
    End Enum

    ''' <summary>
    ''' Ranks 2 to 14 follow card order, so comparing values orders cards; NotSetOrDefault and
    ''' Invalid lie outside that range.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComCardRank
        Two = 2
        Three = 3
        Four = 4
        Five = 5
        Six = 6
        Seven = 7
        Eight = 8
        Nine = 9
        Ten = 10
        Jack = 11
        Queen = 12
        King = 13
        Ace = 14
        NotSetOrDefault = 0
        Invalid = -1
    End Enum

    <ComVisible(True)>
    Public Enum ComCommunicationResult
        NotSet = 0
        Executed = 1
        NotExecuted = 2
        EntryAlreadyPresent = 3
        EntryDoesNotExist = 4
        NonConsecutiveUpdate = 5
        NoConnection = 6
        [Error] = 7
        NotImplemented = 8
        ValidationFailed = 9
    End Enum

    <ComVisible(True)>
    Public Enum ComConnectionMode
        Online = 0
        Offline = 1
    End Enum

    ''' <summary>
    ''' Levels One to Seven occupy 1 to 7, and the named special values start at 40, so a level and
    ''' a special value never share a number.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComContractLevel
        Invalid = -1
        AverageMinus = 40
        Average = 50
        AveragePlus = 60
        Pass = 90
        NotPlayed = 91
        LatePlay = 92
        One = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
        Six = 6
        Seven = 7
    End Enum

    <ComVisible(True)>
    Public Enum ComDeleteBarOrdersMode
        All = 0
        ProcessedOnly = 1
        ByOrderIdList = 2
    End Enum

    ''' <summary>
    ''' Clubs to Spades match ComSuit's values 1 to 4, so a suit converts to a denomination by
    ''' value; only NoTrump (5) has no ComSuit counterpart.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComDenomination
        [NotSet] = 0
        Clubs = 1
        Diamonds = 2
        Hearts = 3
        Spades = 4
        NoTrump = 5
    End Enum

    ''' <summary>
    ''' The four seats run 1 to 4, so opposite seats differ by 2: North 1 and South 3, East 2 and
    ''' West 4.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComDirection
        North = 1
        East = 2
        South = 3
        West = 4
        NotSetOrDefault = 0
        Invalid = -1
    End Enum

    <ComVisible(True)>
    Public Enum ComEventQueueItemType
        NotSet = 0
        [ConnectBridgemate] = 1
        [DisconnectBridgemate] = 2
        [SetPlayerNumber] = 3
        [SetPlayerName] = 4
        [SetPlayerData] = 5
        SaveBoardResult = 6
        DeleteBoardResult = 7
        [SetHandrecord] = 8
        [DeleteHandrecord] = 9
        [CallTD] = 10
        [SwapPlayers] = 11
    End Enum

    <ComVisible(True)>
    Public Enum ComGameTypes
        NotSetOrDefault = 0
        Pairs = 10
        Indvidual = 20
        Teams = 30
    End Enum

    <ComVisible(True)>
    Public Enum ComMoment
        NotSet = 0
        BeforePlay = 10
        DuringPlay = 20
        AfterPlay = 30
    End Enum

    <ComVisible(True)>
    Public Enum ComPairDirection
        NotSet = 0
        NorthSouth = 1
        EastWest = 2
    End Enum

    ''' <summary>
    ''' None (-1) is separate from Off (0). Test codes from 128 come in pairs where the even value
    ''' uses Antenna1 and the next odd value uses Antenna2, for example 132 and 133.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComRfTestCode
        None = -1
        Off = 0
        Continuous_000_Antenna1 = 128
        Continuous_000_Antenna2 = 129
        Continuous_111_Antenna1 = 130
        Continuous_111_Antenna2 = 131
        Unmodulated_Antenna1 = 132
        Unmodulated_Antenna2 = 133
        SemiRandom_Antenna1 = 134
        SemiRandom_Antenna2 = 135
        Continuous_10101_Antenna1 = 136
        Continuous_10101_Antenna2 = 137
    End Enum

  ''' <summary>
  ''' Methods are grouped by tens, with variants numbered inside a group, such as 20 to 22 for Imp2
  ''' and 25 to 27 for Imp3.
  ''' </summary>
  <ComVisible(True)>
  Public Enum ComScoringMethods
    NotSet = 0
    Pairs = 10
    Imp2_Weighted = 20
    Imp2_10Percent = 21
    Imp2_NoCorrection = 22
    Imp3_Weighted = 25
    Imp3_10Percent = 26
    Imp3_NoCorrection = 27
    XImp2_Total = 30
    XImp2_Average = 31
    XImp3_Total = 35
    XImp3_Average = 36
    TeamsImp = 40
    TeamsVp20Discrete = 50
    TeamsVP20Continuous = 51
    Bam = 60
    Patton = 70
  End Enum

    <ComVisible(True)>
    Public Enum ComScoringSide
        NotSetOrDefault = 0
        NorthSouth = 1
        EastWest = 2
    End Enum

    <ComVisible(True)>
    Public Enum ComServerResponse
        NotSet = 0
        Ack = 1
        Nack = 2
    End Enum

    <ComVisible(True)>
    Public Enum ComSpecialResult
        NotSet = 0
        Pass = 1
        AverageMinus = 2
        Average = 3
        AveragePlus = 4
        NotPlayed = 5
        Cancelled = 6
        ToBePlayed = 7
    End Enum

    <ComVisible(True)>
    Public Enum ComStake
        NotSet = 0
        Normal = 1
        Doubled = 2
        Redoubled = 3
    End Enum

    <ComVisible(True)>
    Public Enum ComSuit
        Clubs = 1
        Diamonds = 2
        Hearts = 3
        Spades = 4
        NotSetOrDefault = 0
        Invalid = -1
    End Enum

    ''' <summary>
    ''' The values 1, 3 and 7 each contain all bits of the state before them, although this enum is
    ''' not marked with Flags.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComWifiNetworkState
        OffOrUnknown = 0
        OnNotConnected = 1
        ConnectedNotEncrypted = 3
        ConnectedEncrypted = 7
    End Enum

    <ComVisible(True)>
    Public Enum ComWifiPowerMode
        Off = 0
        OnClient = 1
        OnAccessPoint = 2
    End Enum

    <ComVisible(True)>
    Public Enum ComWifiTestBandwidth
        TwentyMHz = 0
        FortyMHz = 1
    End Enum

    <ComVisible(True)>
    Public Enum ComWifiTestCommandTestCode
        TurnOff = 0
        TurnOn = 1
        ContinuousTxTesting = 128
        ContinuousPacketTxTesting = 129
        CountPacketTx = 130
        Inquiry = 255
        ''' <summary>
        ''' Error is 512, above 255, so it cannot collide with any code that fits in one byte,
        ''' including Inquiry at 255.
        ''' </summary>
        [Error] = 512
    End Enum

    <ComVisible(True)>
    Public Enum ComWifiTestGiValue
        ShortGi = 0
        LongGi = 1
    End Enum

    ''' <summary>
    ''' Modes fall in three separate ranges: 1 to 4 for CCK, 9 to 16 for ODFM and 33 to 40 for MCS.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ComWifiTestMode
        Off = 0
        CCK_1Mbit = 1
        CCK_2Mbit = 2
        CCK_5_5Mbit = 3
        CCK_11Mbit = 4
        ODFM_6Mbit = 9
        ODFM_9Mbit = 10
        ODFM_12Mbit = 11
        ODFM_18Mbit = 12
        ODFM_24Mbit = 13
        ODFM_36Mbit = 14
        ODFM_48Mbit = 15
        ODFM_54Mbit = 16
        MCS_0 = 33
        MCS_1 = 34
        MCS_2 = 35
        MCS_3 = 36
        MCS_4 = 37
        MCS_5 = 38
        MCS_6 = 39
        MCS_7 = 40
    End Enum

  <ComVisible(True)>
  Public Enum ComWinnersType
    NotSetOrDefault = 0
    One = 1
    Two = 2
  End Enum

  ''' <summary>
  ''' DropAllTables is 7, which equals DropPlayers Or DropBarItems Or DropBarOrders.
  ''' FullSystemCleanup is a separate bit, 128. Because KeepPersistentData is 0,
  ''' HasFlag(KeepPersistentData) returns true for every value, so callers should test for it by
  ''' equality.
  ''' </summary>
  <ComVisible(True)>
  <Flags()>
  Public Enum ResetType
    KeepPersistentData = 0
    DropPlayers = 1
    DropBarItems = 2
    DropBarOrders = 4
    DropAllTables = 7
    FullSystemCleanup = 128
  End Enum

  <ComVisible(True)>
  Public Enum SystemUpdateAction
    NoAction = 0
    Check = 1
    CheckAndApply = 2
    Inquiry = 3
    Download = 4
  End Enum

  <ComVisible(True)>
  Public Enum SystemUpdateMethod
  Wifi = 0
  MTP = 2
  End Enum

  ''' <summary>
  ''' Every result fits in one byte, with the failure results placed at the top of that range, 253
  ''' to 255.
  ''' </summary>
  <ComVisible(True)>
  Public Enum SystemUpdateResult
    NoUpdate = 0
    UpdateAvailable = 1
    Executed = 16
    TooLittleStorage = 253
    Busy = 254
    [Error] = 255
  End Enum

  <ComVisible(True)>
  Public Enum SystemUpdateType
    NotSet = 0
    Application = 1
    Kernel = 2
    BootLoader = 3
    Firmware = 4
    PICFirmware = 5
  End Enum

  ''' <summary>
  ''' Unspecified is 0, the default value of the enum, so a new or uninitialized field reads as
  ''' Unspecified rather than IsTrue or IsFalse.
  ''' </summary>
  <ComVisible(True)>
  Public Enum TriBooleanState
    Unspecified = 0
    IsTrue = 1
    IsFalse = 2
  End Enum

#End Region

End Module
