' Exposes a COM-visible wrapper around a BM3 client object, so that COM callers can drive a server
' through plain Com* types and integer result codes. Most public operations follow one pattern:
' ClearErrors resets LastError and LastErrorCode, the matching async client call is blocked on
' with .Result, and the outcome becomes a ComCommunicationResult, with failures recorded in the
' two error properties rather than thrown on most paths. The Friend Shared Convert* functions
' translate enums and models between the client's domain types and their Com* counterparts, and
' are hidden from COM. Transport results pass through two steps, ConvertCommunicationResult and
' then HandleError or HandleCommunicationResult, before reaching the caller. Instances exist only
' through the Friend constructor with a non-null client, because the public constructor always
' throws.
Imports System.ComponentModel
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports BCStoBM3Adapter.Enums
Imports BM3Infrastructure.Enums
Imports BellaLin.Bridge.Net5.Domain
Imports BellaLin.Bridge.Net5.Extensions
Imports BellaLin.Bridge.Net5.Interfaces
Imports Bridgemate3 = BellaLin.Bridgemate3.Client.BM3
Imports BellaLin.Bridgemate3.Infrastructure
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Bridgemate3.Infrastructure.Models.BridgemateModel
Imports BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
Imports BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
Imports BellaLin.Bridgemate3.Infrastructure.ValueTypes
Imports BellaLin.Framework.Net5
Imports BellaLin.Framework.Net5.Extensions
Imports BellaLin.Framework.Net5.Interfaces
Imports BellaLin.Framework.Net5.Logging

''' <summary>
''' ComClass takes the three constants below as the COM class, interface and events identifiers.
''' Changing any of them gives the class a new COM identity, which callers registered against the
''' old one will not find.
''' </summary>
<ComVisible(True)>
<ComClass(ComCommunicator2.ClassId, ComCommunicator2.InterfaceId, ComCommunicator2.EventsId)>
Public Class ComCommunicator2
    Public Const ClassId As String = "B5B883F4-67CA-41FB-9BE1-2887EF40426A"
    Public Const InterfaceId As String = "D33E8553-6A05-456A-9103-FDE1AB17ED3F"
    Public Const EventsId As String = "D95AA072-0AB4-4F5A-974F-D536FB465A1B"

    'In Interop, this is treated as special
    Public Const SpecialContract As Integer = 0

    ''' <summary>
    ''' Used only as the folder name for the default logging path in SetLoggingPath.
    ''' </summary>
    Const ApplicationName As String = "BCS.Net"
    ''' <summary>
    ''' Both loggers are obtained once per type by name. SetLoggingPath configures loggers under
    ''' these same names.
    ''' </summary>
    Private Shared DebugLogger As ILoggingService = LoggingProvider.GetLogger("DebugLogger")
    Private Shared ErrorLogger As ILoggingService = LoggingProvider.GetLogger("ErrorLogger")

    ''' <summary>
    ''' Set once by the Friend constructor and never reassigned here. Every server call and every
    ''' ComHostCommander handed out share this one client.
    ''' </summary>
    Private _bm3Client As BellaLin.Bridgemate3.Client.BM3
    ''' <summary>
    ''' Backing fields for LastError and LastErrorCode. ClearErrors resets them at the start of most
    ''' calls, so they describe only the latest call.
    ''' </summary>
    Private _lastError As String
    Private _lastErrorCode As ComCommunicationResult

#Region "Public        ComSpecifics"

    ''' <summary>
    ''' Builds the COM event item by copying the fields every item type shares, then switching on
    ''' item.Type to downcast and copy the type-specific fields. SetPlayerName items and any
    ''' unlisted type throw, so a caller converting a batch loses the whole batch on one such item.
    ''' </summary>
    Public Shared Function ConvertEventQueItem(item As BellaLin.Bridgemate3.Infrastructure.Models.EventQueue.EventQueueItem) As ComEventQueueItem2
        Dim result = New ComEventQueueItem2()
        result.EventGuid = item.SessionGuid
        result.Id = item.Id
        result.SectionLetters = item.SectionLetters
        result.TableNumber = item.TableNumber

        ' The common fields are copied before the switch; note that item.SessionGuid is what lands
        ' in EventGuid.
        Select Case item.Type
            Case EventQueueItemType.ConnectBridgemate
                ' DirectCast relies on item.Type matching the runtime subclass, and a mismatch
                ' throws InvalidCastException out of this method. Both option flags are tested
                ' independently, so an item can force the connect and erase the other result at
                ' once.
                Dim eventItem = DirectCast(item, ConnectEventQueueItem)
                result.Type = ComEventQueueItemType.ConnectBridgemate
                result.BridgemateMacAddress = eventItem.MacAddress
                result.ForceConnectBridgemate = eventItem.Option.HasFlag(ConnectEventQueueItem.ConnectOption.ForceConnect)
                result.EraseReplacedBridgemateResult = eventItem.Option.HasFlag(ConnectEventQueueItem.ConnectOption.EraseOtherBridgemateResult)

            Case EventQueueItemType.DisconnectBridgemate
                ' Disconnect items are cast to ConnectionEventQueueItem, not
                ' ConnectEventQueueItem, and carry only the MAC address.
                Dim eventItem = DirectCast(item, ConnectionEventQueueItem)
                result.Type = ComEventQueueItemType.DisconnectBridgemate
                result.BridgemateMacAddress = eventItem.MacAddress

            Case EventQueueItemType.SetPlayerNumber
                result.Type = ComEventQueueItemType.SetPlayerNumber
                Dim eventitem = DirectCast(item, SetPlayerNumberEventQueueItem)
                result.PlayerNumber = eventitem.PlayerNumber
                ' The seat goes through the numeric pass-through overload of
                ' ConvertPlayerDirection, so PlayerDirection and ComDirection must number their
                ' seats alike.
                result.PlayerDirection = ConvertPlayerDirection(eventitem.Position)
                result.Moment = eventitem.Moment
                result.RoundNumber = eventitem.RoundNumber

            Case EventQueueItemType.SetPlayerName
                result.Type = ComEventQueueItemType.SetPlayerName
                ' The type is assigned, but the throw means no caller ever receives this item.
                Throw New NotSupportedException($"{NameOf(EventQueueItemType.SetPlayerName)} is not supported.")

            Case EventQueueItemType.SetPlayerData
                result.Type = ComEventQueueItemType.SetPlayerData
                Dim eventitem = DirectCast(item, SetPlayerDataEventQueueItem)
                result.PlayerNumber = eventitem.PlayerNumber
                result.PlayerFirstName = eventitem.FirstName
                result.PlayerLastName = eventitem.LastName
                result.PlayerDirection = ConvertPlayerDirection(eventitem.Position)
                result.Moment = eventitem.Moment
                result.RoundNumber = eventitem.RoundNumber


            Case EventQueueItemType.SaveBoardResult
                result.Type = ComEventQueueItemType.SaveBoardResult
                Dim eventItem = DirectCast(item, SaveBoardResultEventQueueItem)
                result.IsBackupScore = eventItem.IsBackupScore
                result.RoundNumber = eventItem.RoundNumber
                result.BoardNumber = eventItem.BoardNumber
                ' The contract conversion can throw for special contracts it cannot classify (see
                ' ExtractSpecialContract), which aborts the whole item.
                result.Contract = ConvertContract(eventItem.Contract, eventItem.IsSwitched)
                ' Individual events report four seat numbers, each converted with ToInteger(0).
                ' Pair events report the two pair numbers instead, and the fields of the other
                ' form stay unset.
                If eventItem.IsIndividual Then
                    result.North = eventItem.North.ToInteger(0)
                    result.East = eventItem.East.ToInteger(0)
                    result.South = eventItem.South.ToInteger(0)
                    result.West = eventItem.West.ToInteger(0)
                Else
                    result.NorthSouth = eventItem.PairNS.Value
                    result.EastWest = eventItem.PairEW.Value
                End If

            Case EventQueueItemType.DeleteBoardResult
                result.Type = ComEventQueueItemType.DeleteBoardResult
                Dim eventItem = DirectCast(item, DeleteBoardResultEventQueueItem)
                result.RoundNumber = eventItem.RoundNumber
                result.BoardNumber = eventItem.BoardNumber

            Case EventQueueItemType.SetHandrecord
                result.Type = ComEventQueueItemType.SetHandrecord
                Dim eventItem = DirectCast(item, SetHandRecordBoardEventQueueItem)
                Dim hr = eventItem.HandRecord
                Dim hrx = New ComHandrecord2(hr, result.ScoringGroupId)
                result.RoundNumber = eventItem.RoundNumber
                result.BoardNumber = eventItem.BoardNumber
                result.Handrecord = hrx

            Case EventQueueItemType.DeleteHandrecord
                result.Type = ComEventQueueItemType.DeleteHandrecord
                Dim eventitem = DirectCast(item, DeleteHandRecordBoardEventQueueItem)
                result.RoundNumber = eventitem.RoundNumber
                result.BoardNumber = eventitem.BoardNumber

            Case EventQueueItemType.CallTD
                result.Type = ComEventQueueItemType.CallTD
                Dim ev = DirectCast(item, CallTDEventQueueItem)
                result.RoundNumber = ev.RoundNumber
                ' Carries only the round number and the connection flag, with no board or seat
                ' data.
                result.BridgemateConnected = ev.Connected

            Case EventQueueItemType.SwapPlayers
                result.Type = ComEventQueueItemType.SwapPlayers
                Dim ev = DirectCast(item, SwapPlayersEventQueueItem)
                result.RoundNumber = ev.RoundNumber
                result.Moment = ev.Moment
                result.ScoringSide = ev.ScoringSide
                ' ScoringSide is copied as it stands, and SubsequentOnly becomes
                ' SwapPlayersInSubsequentRoundsOnly.
                result.SwapPlayersInSubsequentRoundsOnly = ev.SubsequentOnly

            Case Else
                ' The single string passed to this ArgumentOutOfRangeException constructor is its
                ' parameter-name argument, so the text appears in that position of the exception.
                Throw New ArgumentOutOfRangeException($"Unkown eventqueue item tye:{item.Type}")
        End Select

        Return result
    End Function
    ''' <summary>
    ''' Flattens a domain contract into the COM shape. Level, denomination, stake and tricks go
    ''' through their own converters, the declarer and side come from a single combined value, and
    ''' SpecialResult carries what Level (0 for non-natural contracts) cannot.
    ''' </summary>
    Public Shared Function ConvertContract(contract As BridgeContract, isSwitched As Boolean) As ComContract2
        Dim result = New ComContract2()
        Dim declaringDirection = ConvertDeclaringSide(contract.DeclarerOrDeclaringSide)
        With result
            .Level = ConvertContractLevel(contract.Level)
            .Denomination = ConvertDenomination(contract.Denomination)
            .Stake = ConvertStake(contract.Stake)
            .Declarer = declaringDirection.Item1
            ' Example: declarer South gives (South, NorthSouth) from ConvertDeclaringSide.
            ' Declarer stays South, and when HasDefended is set, ScoringSide becomes
            ' NorthSouth.Opposite() instead of NorthSouth.
            .ScoringSide = If(contract.HasDefended, declaringDirection.Item2.Opposite(), declaringDirection.Item2)
            .NumberOfTricksMade = ConvertTricksMade(contract.TricksMade)
            .SpecialResult = ExtractSpecialContract(contract)
            ' Only PassOutHack contracts read the opponents' artificial level. It must be one of
            ' the three types ConvertArtificialResult accepts, or the conversion throws.
            If contract.Level = ContractLevel.PassOutHack Then
                .ArticicialResultForOppponents = ConvertArtificialResult(contract.OpponentArtificialResultLevel.Value)
            End If
            .LeadSuit = ConvertSuit(contract.LeadSuit)
            ' A missing lead card converts to NotSetOrDefault instead of failing.
            .LeadCard = ConvertSingleFlagToRank(contract.LeadCard)
            .IsSwitched = isSwitched
        End With

        Return result

    End Function
    'Do not make COM Visible - baseline may not expose any Enum deriving from Integer - and Enum's are Integer.
    <ComVisible(False)>
    Friend Shared Function ConvertScoringroupMethod(method As ScoringTypes) As ComScoringMethods
        ' Relies on implicit enum-to-enum conversion, so the numeric value passes through
        ' unchanged. A member maps correctly only while ScoringTypes and ComScoringMethods give it
        ' the same number, and the overload below does the same in reverse.
        Return method
    End Function
    'Do not make COM Visible - baseline may not expose any Enum deriving from Integer - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertScoringroupMethod(method As ComScoringMethods) As ScoringTypes
        Return method
    End Function

    'Do not make COM Visible - baseline may not expose any Enum derving from Byte - and Enum's are Integer.
    <ComVisible(False)>
    Friend Shared Function ConvertContractLevel(level As ContractLevel) As Integer
        ' Levels One to Seven are returned as their underlying numeric value. Pass, NotPlayed and
        ' PassOutHack become 0 because their meaning travels in SpecialResult instead. Any other
        ' ContractLevel throws.
        Select Case level
            Case ContractLevel.One,
                 ContractLevel.Two,
                 ContractLevel.Three,
                 ContractLevel.Four,
                 ContractLevel.Five,
                 ContractLevel.Six,
                 ContractLevel.Seven
                Return level
            Case ContractLevel.Pass,
                 ContractLevel.NotPlayed,
                 ContractLevel.PassOutHack
                Return 0
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(level))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Denomination deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertDenomination(denomination As Denomination) As ComDenomination
        ' An explicit member-by-member mapping, unlike the numeric pass-through converters, so the
        ' two enums may number their members differently; an unknown value throws.
        Select Case denomination
            Case Denomination.NotSet
                Return ComDenomination.NotSet
            Case Denomination.Clubs
                Return ComDenomination.Clubs
            Case Denomination.Diamonds
                Return ComDenomination.Diamonds
            Case Denomination.Hearts
                Return ComDenomination.Hearts
            Case Denomination.Spades
                Return ComDenomination.Spades
            Case Denomination.NoTrump
                Return ComDenomination.NoTrump
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(denomination))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Denomination deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertLevel(contract As ComContract2) As B3I_ContractLevel
        ' Turns a COM contract back into a level. A natural contract (SpecialResult NotSet) must
        ' hold 1 to 7 and is cast numerically, while each special result selects a fixed level.
        If contract Is Nothing Then
            Throw New ArgumentNullException(NameOf(contract))
        End If

        Select Case contract.SpecialResult
            Case ComSpecialResult.NotSet
                ' Example: Level 4 with NotSet casts to B3I_ContractLevel value 4, while Level 0
                ' or 8 throws. The parameter name reported is "Level", because NameOf keeps only
                ' the last identifier.
                If contract.Level < 1 OrElse contract.Level > 7 Then
                    Throw New ArgumentOutOfRangeException(NameOf(contract.Level))
                End If
                Return CType(contract.Level, B3I_ContractLevel)
            Case ComSpecialResult.AverageMinus
                Return B3I_ContractLevel.MinusAverage
            Case ComSpecialResult.Average
                Return B3I_ContractLevel.Average
            Case ComSpecialResult.AveragePlus
                Return B3I_ContractLevel.AveragePlus
            Case ComSpecialResult.Pass
                Return B3I_ContractLevel.Pass
            Case ComSpecialResult.NotPlayed
                Return B3I_ContractLevel.NotPlayed
            ' Cancelled has no level of its own and is sent as NotPlayed, so the two cannot be
            ' told apart after conversion.
            Case ComSpecialResult.Cancelled
                Return B3I_ContractLevel.NotPlayed
            Case ComSpecialResult.ToBePlayed
                Return B3I_ContractLevel.ToBePlayed
            Case Else
                Throw New InvalidOperationException("Invalid contract")
        End Select
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertDenomination(denomination As ComDenomination) As B3I_Denomination
        ' NotSet maps to NotSetOrDefault, and anything outside the six listed values throws.
        Select Case denomination
            Case ComDenomination.Clubs
                Return B3I_Denomination.Clubs
            Case ComDenomination.Diamonds
                Return B3I_Denomination.Diamonds
            Case ComDenomination.Hearts
                Return B3I_Denomination.Hearts
            Case ComDenomination.Spades
                Return B3I_Denomination.Spades
            Case ComDenomination.NoTrump
                Return B3I_Denomination.NoTrump
            Case ComDenomination.NotSet
                Return B3I_Denomination.NotSetOrDefault
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(denomination))
        End Select
    End Function
    <ComVisible(False)>
    Friend Shared Function ConvertSuit(suit As ComDenomination) As B3I_Suit
        ' Only the four suits and NotSet are valid here. NoTrump is a denomination but not a suit,
        ' so it throws like any unknown value.
        Select Case suit
            Case ComDenomination.Clubs
                Return B3I_Suit.Clubs
            Case ComDenomination.Diamonds
                Return B3I_Suit.Diamonds
            Case ComDenomination.Hearts
                Return B3I_Suit.Hearts
            Case ComDenomination.Spades
                Return B3I_Suit.Spades
            Case ComDenomination.NotSet
                Return B3I_Suit.NotSetOrDefault
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(suit))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Stake deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertStake(stake As ContractStake) As ComStake
        ' A numeric pass-through like ConvertScoringroupMethod; the overload below carries the
        ' same number on to B3I_Stake.
        Return stake
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertStake(stake As ComStake) As B3I_Stake
        Return stake
    End Function
    'Do not make COM Visible - baseline may not expose any Direction deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertPlayerDirection(direction As PlayerDirection) As ComDirection
        ' A numeric pass-through. The B3I_Direction overload below instead maps each member by
        ' name and throws on unknown values.
        Return direction
    End Function
    'Do not make COM Visible - baseline may not expose any Direction deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertPlayerDirection(direction As B3I_Direction) As ComDirection
        Select Case direction
            Case B3I_Direction.North
                Return ComDirection.North
            Case B3I_Direction.East
                Return ComDirection.East
            Case B3I_Direction.South
                Return ComDirection.South
            Case B3I_Direction.West
                Return ComDirection.West
            Case B3I_Direction.NotSetOrDefault
                Return ComDirection.NotSetOrDefault
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(direction))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any PairOrPlayerDirection deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertDeclaringSide(declarerOrDeclaringSide As PairOrPlayerDirection) As (ComDirection, ComScoringSide)
        ' Splits a combined pair-or-seat value into a seat and a side. A pair value picks the
        ' first seat of that pair as declarer (NorthSouth gives North, EastWest gives East), so
        ' after conversion a pair-level contract looks the same as one declared by North or East.
        ' Any unlisted value yields NotSetOrDefault for both parts instead of throwing.
        Dim declarer As ComDirection
        Dim declaringSide As ComScoringSide
        Select Case declarerOrDeclaringSide
            Case PairOrPlayerDirection.NorthSouth, PairOrPlayerDirection.North
                declarer = ComDirection.North
                declaringSide = ComScoringSide.NorthSouth
            Case PairOrPlayerDirection.EastWest, PairOrPlayerDirection.East
                declarer = ComDirection.East
                declaringSide = ComScoringSide.EastWest
            Case PairOrPlayerDirection.South
                declarer = ComDirection.South
                declaringSide = ComScoringSide.NorthSouth
            Case PairOrPlayerDirection.West
                declarer = ComDirection.West
                declaringSide = ComScoringSide.EastWest
            Case Else
                declarer = ComDirection.NotSetOrDefault
                declaringSide = ComScoringSide.NotSetOrDefault
        End Select

        Return (declarer, declaringSide)
    End Function
    'Do not make COM Visible - baseline may not expose any Direction deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertDeclarer(direction As ComDirection) As B3I_Direction
        ' Unlike its neighbours, this throws InvalidOperationException rather than
        ' ArgumentOutOfRangeException for an unknown value, so callers catching by type need to
        ' allow for both.
        Select Case direction
            Case ComDirection.North
                Return B3I_Direction.North
            Case ComDirection.East
                Return B3I_Direction.East
            Case ComDirection.South
                Return B3I_Direction.South
            Case ComDirection.West
                Return B3I_Direction.West
            Case ComDirection.NotSetOrDefault
                Return B3I_Direction.NotSetOrDefault
            Case Else
                Throw New InvalidOperationException("Invalid declarer or declaring side.")
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Direction deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertDeclaringSide(declaringSide As ComPairDirection) As B3I_ScoringSide
        ' NotSet maps to NotSetOrDefault, and unknown values throw.
        Select Case declaringSide
            Case ComPairDirection.NorthSouth
                Return B3I_ScoringSide.NorthSouth
            Case ComPairDirection.EastWest
                Return B3I_ScoringSide.EastWest
            Case ComPairDirection.NotSet
                Return B3I_ScoringSide.NotSetOrDefault
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(declaringSide))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Direction deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertTricksMade(tricksMade As ContractTricksMade) As Integer
        ' Returns the underlying number of ContractTricksMade unchanged.
        Return tricksMade
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertCardsToFlags(cards As CardFlags?) As ComCardFlags
        ' A missing hand converts to Empty, since a COM enum value cannot be null. Otherwise the
        ' flag bits pass through unchanged.
        If Not cards.HasValue Then
            Return ComCardFlags.Empty
        End If

        Return cards.Value
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertCardsToArray(cards As CardFlags?) As ComCardRank()
        ' Returns an empty array rather than Nothing, so COM callers can loop over the result
        ' without a null check.
        If Not cards.HasValue Then
            Return New List(Of ComCardRank)().ToArray()
        End If

        Dim individualCards As List(Of CardFlags) = cards.Value.ToIndividualCards()
        ' Sorting by the flag values puts the ranks in ascending flag order, whatever order
        ' ToIndividualCards produces. ConvertToCardRank keeps ToIndividualCards' order instead.
        Dim orderedList As List(Of CardFlags) = individualCards.OrderBy(Function(crd) crd).ToList()
        Dim converted = New List(Of ComCardRank)()
        For Each c In orderedList
            converted.Add(ConvertSingleFlagToRank(c))
        Next
        Return converted.ToArray()
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertSingleFlagToRank(card As CardFlags?) As ComCardRank
        ' A missing card gives NotSetOrDefault. So does any value matching no single rank, such as
        ' two flags combined, because Select Case compares for equality.
        If Not card.HasValue Then
            Return ComCardRank.NotSetOrDefault
        End If

        Select Case card.Value
            Case CardFlags.Two
                Return ComCardRank.Two
            Case CardFlags.Three
                Return ComCardRank.Three
            Case CardFlags.Four
                Return ComCardRank.Four
            Case CardFlags.Five
                Return ComCardRank.Five
            Case CardFlags.Six
                Return ComCardRank.Six
            Case CardFlags.Seven
                Return ComCardRank.Seven
            Case CardFlags.Eight
                Return ComCardRank.Eight
            Case CardFlags.Nine
                Return ComCardRank.Nine
            Case CardFlags.Ten
                Return ComCardRank.Ten
            Case CardFlags.Jack
                Return ComCardRank.Jack
            Case CardFlags.Queen
                Return ComCardRank.Queen
            Case CardFlags.King
                Return ComCardRank.King
            Case CardFlags.Ace
                Return ComCardRank.Ace
            Case Else
                Return ComCardRank.NotSetOrDefault
        End Select
    End Function

    <ComVisible(False)>
    Friend Shared Function ConvertRankToFlag(rank As ComCardRank) As CardFlags
        ' Unknown ranks map to CardFlags.Void instead of throwing.
        Select Case rank
            Case ComCardRank.Two
                Return CardFlags.Two
            Case ComCardRank.Three
                Return CardFlags.Three
            Case ComCardRank.Four
                Return CardFlags.Four
            Case ComCardRank.Five
                Return CardFlags.Five
            Case ComCardRank.Six
                Return CardFlags.Six
            Case ComCardRank.Seven
                Return CardFlags.Seven
            Case ComCardRank.Eight
                Return CardFlags.Eight
            Case ComCardRank.Nine
                Return CardFlags.Nine
            Case ComCardRank.Ten
                Return CardFlags.Ten
            Case ComCardRank.Jack
                Return CardFlags.Jack
            Case ComCardRank.Queen
                Return CardFlags.Queen
            Case ComCardRank.King
                Return CardFlags.King
            Case ComCardRank.Ace
                Return CardFlags.Ace
            Case Else
                Return CardFlags.Void
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any Cardrank deriving from integer - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertCards(cards As ComCardFlags) As B3I_CardRank
        ' Maps a single-card flag to a rank by its bit position: 0 means no card, and otherwise
        ' the base-2 logarithm is taken.
        If cards = 0 Then
            Return B3I_CardRank.NotSetOrDefault
        End If
        ' Example: 8 gives Math.Log(8, 2) = 3, so rank value 3. CType from Double rounds to the
        ' nearest whole number, which absorbs floating-point error in the logarithm; a combined
        ' value such as 12 gives about 3.58 and rounds to 4.
        Return CType(Math.Log(cards, 2), B3I_CardRank)
    End Function
    'Do not make COM Visible - baseline may not expose any Suit deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertSuit(suit As Suit) As ComDenomination
        ' NotSetOrDefault maps to NotSet, so an absent suit survives the trip to COM.
        Select Case suit
            Case Suit.NotSetOrDefault
                Return ComDenomination.NotSet
            Case Suit.Clubs
                Return ComDenomination.Clubs
            Case Suit.Diamonds
                Return ComDenomination.Diamonds
            Case Suit.Hearts
                Return ComDenomination.Hearts
            Case Suit.Spades
                Return ComDenomination.Spades
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(suit))
        End Select
    End Function
    'Do not make COM Visible - baseline may not expose any ArtificialScoreType deriving from Byte - and Enum's are Integer.

    <ComVisible(False)>
    Friend Shared Function ConvertArtificialResult(result As ArtificialScoreType) As ComSpecialResult
        ' Only the three average grades exist as artificial results. Any other value throws, and
        ' ExtractSpecialContract and ConvertContract pass that exception on to their callers.
        Select Case result
            Case ArtificialScoreType.AverageMinus
                Return ComSpecialResult.AverageMinus
            Case ArtificialScoreType.Average
                Return ComSpecialResult.Average
            Case ArtificialScoreType.AveragePlus
                Return ComSpecialResult.AveragePlus
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(result))
        End Select
    End Function

    <ComVisible(False)>
    Friend Shared Function ExtractSpecialContract(contract As BridgeContract) As ComSpecialResult
        ' The checks run in order. A natural contract that is not a pass yields NotSet; a pass
        ' yields Pass whether natural or not; NotPlayed and PassOutHack follow. A non-natural
        ' contract with any other level reaches the throw.
        If contract.IsNatural AndAlso contract.Level <> ContractLevel.Pass Then
            Return ComSpecialResult.NotSet
        End If

        If contract.Level = ContractLevel.Pass Then
            Return ComSpecialResult.Pass
        End If

        If contract.Level = ContractLevel.NotPlayed Then
            Return ComSpecialResult.NotPlayed
        End If

        If contract.Level = ContractLevel.PassOutHack Then
            ' Uses ArtificialResultLevel, while ConvertContract reads
            ' OpponentArtificialResultLevel separately for the opponents' result.
            Return ConvertArtificialResult(contract.ArtificialResultLevel)
        End If

        Throw New InvalidOperationException($"Contract {contract} cannot be parsed for special cases.")
    End Function
    <ComVisible(False)>
    Friend Shared Function ConvertToComConnectionMode(connectionMode As ConnectionMode) As ComConnectionMode
        ' Any mode other than Online or Offline, such as Unknown, goes to COM as -1, which
        ' ConvertToNetConnectionMode turns back into Unknown.
        Select Case connectionMode
            Case ConnectionMode.Online
                Return ComConnectionMode.Online
            Case ConnectionMode.Offline
                Return ComConnectionMode.Offline
            Case Else
                Return CType(-1, ComConnectionMode)
        End Select
    End Function
    <ComVisible(False)>
    Friend Shared Function ConvertToNetConnectionMode(mode As ComConnectionMode) As ConnectionMode
        ' Comparing as integers lets values with no ComConnectionMode member, such as the -1
        ' produced above, fall through to Unknown.
        Select Case CInt(mode)
            Case CInt(ComConnectionMode.Online)
                Return ConnectionMode.Online
            Case CInt(ComConnectionMode.Offline)
                Return ConnectionMode.Offline
            Case Else
                Return ConnectionMode.Unknown
        End Select
    End Function

#End Region

    ' Must include a creatable default instance in order to expose in COM.
    Public Sub New()
        ' Only code in this assembly can reach the Friend constructor, so COM clients must obtain
        ' instances through the factory named in the message.
        Throw New NotSupportedException("This class can only be created using the ComCommunicatorFactory.")
    End Sub

    Friend Sub New(client As BellaLin.Bridgemate3.Client.BM3)
        ' The client is checked here once, because every server operation dereferences _bm3Client
        ' without checking it again.
        If client Is Nothing Then
            Throw New ArgumentNullException(NameOf(client))
        End If

        _bm3Client = client
    End Sub

    ''' <summary>
    ''' Writable from COM as well, so a caller can clear or overwrite it. ClearErrors and the error
    ''' handlers write through this property.
    ''' </summary>
    Public Property LastError As String
        Get
            Return _lastError
        End Get
        Set(value As String)
            _lastError = value
        End Set
    End Property

    Public Property LastErrorCode As ComCommunicationResult
        Get
            Return _lastErrorCode
        End Get
        Set(value As ComCommunicationResult)
            _lastErrorCode = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from COM, so only in-process .NET code can reach the underlying client.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property BM3 As BellaLin.Bridgemate3.Client.BM3
        Get
            Return _bm3Client
        End Get
    End Property

    ''' <summary>
    ''' Command a HostCommander.
    ''' </summary>
    Public Function GetHostCommander() As ComHostCommander
        ' Each call creates a new commander around the same client instance that this communicator
        ' uses.
        Return New ComHostCommander(_bm3Client)

    End Function
    ''' <summary>
    ''' Just for future versions.
    ''' </summary>
    Public Function GetVersionInfo() As String
        ' Reports the version of the assembly that holds this class, not anything read from the
        ' server; GetServerInfo covers the server side.
        Return Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    Public Sub SetLoggingPath(path As String)
        Try
            DebugLogger.Debug($"Enter  {NameOf(SetLoggingPath)}: {path}")
            ' With no path given, logs go to a BCS.Net folder under the user's local application
            ' data folder.
            If path.IsNullOrEmpty() Then
                path = System.IO.Path.Combine($"{Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)}",
                                       ApplicationName)
            End If

            ' Points four named loggers at the same path. DebugLogger, BM3ByteLogger and
            ' ComHostCommander log from Debug upward, while ErrorLogger keeps only Warn and above.
            LoggingProvider.SetLoggingConfiguration(
                New List(Of (name As String, logPath As String, append As Boolean, minLogLevel As LogLevel,
                        cleanAfter As Boolean)) From
                {
                    ("DebugLogger", path, True, LogLevel.Debug, True),
                    ("ErrorLogger", path, True, LogLevel.Warn, True),
                    ("BM3ByteLogger", path, True, LogLevel.Debug, True),
                    ("ComHostCommander", path, True, LogLevel.Debug, True)
                })


            Dim config = NLog.LogManager.Configuration

        Catch ex As Exception
            ' Failures are only logged. LastError and LastErrorCode are left as they were, and the
            ' caller gets no indication.
            ErrorLogger.Error(ex)
            DebugLogger.Error(ex)
        End Try
    End Sub

    Public Sub EnableByteLogging()
        DebugLogger.Debug($"Enter {NameOf(EnableByteLogging)}")
        ' LogBytes is set on the client type, not on _bm3Client, so it switches byte logging for
        ' every client in the process, not just this one.
        Bridgemate3.LogBytes = True
    End Sub

    Public Sub DisableByteLogging()
        DebugLogger.Debug($"Enter {NameOf(DisableByteLogging)}")
        Bridgemate3.LogBytes = False

    End Sub

#Region "Public        Initialization and manual Updating"

    Public Function InitializeFromBwsFile(bwsFilePath As String, Optional includeResults As Boolean = False) _
        As ComCommunicationResult
        DebugLogger.Debug($"Enter {NameOf(InitializeFromBwsFile)}; {NameOf(bwsFilePath)}={bwsFilePath}, {NameOf(includeResults)}={includeResults},")
        ' The existence check sits outside the Try, so a missing file reaches the COM caller as an
        ' exception instead of being recorded in LastError.
        If Not File.Exists(bwsFilePath) Then
            Throw New FileNotFoundException(bwsFilePath)
        End If

        Try
            ClearErrors()
            ' This sets the code but leaves LastError empty, whereas most other NotImplemented
            ' paths also set the text "Not implemented".
            LastErrorCode = ComCommunicationResult.NotImplemented
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function UpdateFromBwsFile(bwsFilePath As String, resetUpdateFromRound As Boolean) _
        As ComCommunicationResult
        ' Same contract as InitializeFromBwsFile: the file check throws to the caller, and
        ' everything after it reports through the return value.
        If Not File.Exists(bwsFilePath) Then
            Throw New FileNotFoundException(bwsFilePath)
        End If

        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

#End Region

#Region "Public        Server related methods"

    <ComVisible(True)>
    Public Function Connect() As ComCommunicationResult
        DebugLogger.Debug($"Enter {NameOf(Connect)}")
        ClearErrors()
        ' .Result blocks the COM thread until the connect and clock-setting steps finish. That
        ' helper catches its own exceptions and returns them as a result code, so none surface
        ' here.
        Dim connectionResult = ConnectToServiceAsync().Result

        ' Only NoConnection and the fixed text "Connection failed" are passed on. The message from
        ' ConnectToServiceAsync, including any exception text, is not used.
        If connectionResult.Item1 <> CommunicationResult.Executed Then
            ' HandleError handles NoConnection in its last branch: it sets LastErrorCode to
            ' NoConnection and LastError to "Connection failed", then throws an "Unknown error"
            ' exception. Connect has no Try, so that exception goes back to the COM caller.
            Return HandleError((ResultCode.NoConnection, "Connection failed"))
        End If

        Return ComCommunicationResult.Executed

    End Function

    Public Function GetServerInfo() As ComServerInfoResponse2
        Try
            DebugLogger.Debug($"Enter {NameOf(GetWifiNetworks)}")
            ClearErrors()
            ' GetServerInfoAsync returns Nothing when the server reports a negative version. The
            ' property reads below then throw NullReferenceException, which the Catch turns into a
            ' Nothing result with LastErrorCode Error.
            Dim info = GetServerInfoAsync().Result

            ' The COM response takes ServerVersion.Minor, which holds the raw server version
            ' number. GetServerInfoAsync stores version 12 as Version(3, 12), so 12 is passed
            ' here.
            Dim response = New ComServerInfoResponse2(info.ServerVersion.Minor, info.CommandVersion,
                                                      info.HardwareVersion, info.FirmwareProperties, String.Empty)

            Return response

        Catch ex As Exception
            ErrorLogger.Error(ex)
            DebugLogger.Error(ex)
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return Nothing
        End Try

    End Function

    <ComVisible(True)>
    Public Function Heartbeat() As ComCommunicationResult
        Try

            DebugLogger.Debug($"Enter {NameOf(Heartbeat)}")
            ClearErrors()
            Dim result = HeartbeatAsync().Result

            ' HeartbeatAsync yields True only for an Executed reply, so any other transport result
            ' becomes NotExecuted and LastError stays empty.
            Return If(result, ComCommunicationResult.Executed, ComCommunicationResult.NotExecuted)

        Catch ex2 As AggregateException
            ErrorLogger.Error(ex2)
            DebugLogger.Error(ex2)
            Dim sehException As SEHException = ex2.InnerExceptions _
                .OfType(Of SEHException) _
                .FirstOrDefault
            Dim code = sehException?.ErrorCode
            LastError = ex2.Flatten().CreateFullErrorMessage
            If code.HasValue Then
                LastError &= $"{vbCrLf}Hresult:{code}"
            End If
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        Catch ex As Exception
            ErrorLogger.Error(ex)
            DebugLogger.Error(ex)
            LastError = ex.CreateFullErrorMessage
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function ResetServer() As ComCommunicationResult
        Try
            DebugLogger.Debug($"Enter {NameOf(ResetServer)}")
            ClearErrors()
            ' The reset type is fixed to KeepPersistentData; callers cannot choose another.
            Dim result = _bm3Client.SoftResetAsync(BellaLin.Bridgemate3.Client.Requests.SoftResetRequest.ResetType.KeepPersistentData).Result
            ' Result codes pass through two maps. For example, AlreadyBusy becomes
            ' ResultCode.NotExecuted in ConvertCommunicationResult, then
            ' ComCommunicationResult.NotExecuted in ConvertCommunicationResultCode, with the
            ' server's message in LastError. None or an unmapped value throws and ends in the
            ' Catch as Error.
            Return HandleCommunicationResult((ConvertCommunicationResult(result.Item1), result.Item2))
        Catch ex As Exception
            DebugLogger.Error(ex)
            ErrorLogger.Error(ex)
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error

        End Try
    End Function

    Public Function RebootServer(Optional exportDatabase As Boolean = False) _
        As ComCommunicationResult
        Try
            DebugLogger.Debug($"Enter {NameOf(RebootServer)}")
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            ' Both error properties are set, so COM callers can tell this outcome from a failure
            ' through LastErrorCode.
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function GetServerUpdateInformation(
        Optional updateMethod As SystemUpdateMethod = SystemUpdateMethod.MTP) _
        As ComSystemUpdateResponse

        ' The error properties are set before the log entry, and Nothing is returned, so callers
        ' must check LastErrorCode rather than expect a response object.
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"

        DebugLogger.Debug($"Enter {NameOf(GetServerUpdateInformation)}")
        Return Nothing
    End Function

    Public Function UpdateServer(
        Optional updateMethod As SystemUpdateMethod = SystemUpdateMethod.MTP,
        Optional fileName As String = "") _
        As ComCommunicationResult

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

#End Region

#Region "Public        Event queue methods"

    Public Function GetNewEventQueueItems(Optional fromId As Integer = 0) As ComEventQueueItem2()
        Try
            ClearErrors()


            Dim lijst = New List(Of ComEventQueueItem2)()
            ' The client's poll receives fromId, converted with ToNullable, and its task is waited
            ' on synchronously.
            Dim events = _bm3Client.PollNewEventDataAsync(fromId.ToNullable()).Result


            ' Sorting by Id puts the highest Id last, which is the value to hand to
            ' AcknowledgeEventQueueUpTo after processing the batch.
            For Each item In events.OrderBy(Function(i) i.Id)
                lijst.Add(ConvertEventQueItem(item))
            Next

            Return lijst.ToArray()

        Catch ex As Exception
            ' Any failure, including one item that cannot be converted, discards the whole batch.
            ' The caller gets an empty array with the reason in LastError, and nothing is
            ' acknowledged.
            Dim lijst = New List(Of ComEventQueueItem2)()
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return lijst.ToArray()
        End Try
    End Function

    Public Function AcknowledgeEventQueueUpTo(id As Integer) _
        As ComCommunicationResult
        Try
            ClearErrors()
            ' A failed acknowledgement is first mapped to a ResultCode.
            Dim result = _bm3Client.AckNewEventDataAsync(id).Result
            If result.Item1 <> CommunicationResult.Executed Then
                ' Only NoConnection, NotExecuted (from AlreadyBusy) and ResultError (from
                ' ReadWriteException) can come out of that mapping. HandleError returns for the
                ' last two, but throws for NoConnection, which the Catch below records as Error
                ' with the "Unknown error" text.
                Return HandleError((ConvertCommunicationResult(result.Item1), result.Item2))
            End If

            Return ComCommunicationResult.Executed
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error

        End Try
    End Function

#End Region

#Region "Public        Table-related methods"

    Public Function AddTable(
        sectionLetters As String,
        tableNumber As Integer,
        settings As Scripting.Dictionary) As ComCommunicationResult
        ' Returns NotImplemented with "Not implemented" in LastError, so COM callers can tell it
        ' from a real failure by LastErrorCode.
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented

    End Function

    Public Function DeleteTable(sectionLetters As String, tableNumber As Integer) _
        As ComCommunicationResult
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastError = CStr(ComCommunicationResult.Error)
            Return ComCommunicationResult.Error

        End Try

    End Function

    Public Function GetTables(Optional sectionLetters As String = "", Optional tableNumber As Integer = 0) _
        As ComGetTableResponse2()
        Dim result As List(Of ComGetTableResponse2)
        Try
            ClearErrors()
            result = New List(Of ComGetTableResponse2)()
            ' Lists the tables from the server, then asks separately for the entries at each
            ' table. Only tables for which GetBridgematesAsync returns exactly one item are
            ' included, each with that item attached.
            Dim tables = _bm3Client.GetBridgeTablesAsync(sectionLetters, tableNumber.ToNullable()).Result
            Dim ret = New BridgemateListModel
            For Each t In tables
                ' SingleOrDefault throws when a table reports more than one entry. The Catch then
                ' returns an empty array for the whole call, not just for that table.
                Dim bridgemate = _bm3Client.GetBridgematesAsync(t.SectionLetterId, t.TableNumberId, Nothing).Result.
                    SingleOrDefault()

                If bridgemate Is Nothing Then
                    'No bm's found, table can still remotely exist
                    Continue For
                End If

                ' The item is added to the table object from the server's list before wrapping, so
                ' ComGetTableResponse2 is built from the table with its entry attached.
                t.Bridgemates.Add(bridgemate)

                result.Add(New ComGetTableResponse2(t))
            Next
            Return result.ToArray

        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return New List(Of ComGetTableResponse2)().ToArray
        End Try
    End Function

    ''' <summary>
    ''' Does not delegate to GetTables. It returns Nothing with LastErrorCode NotImplemented.
    ''' </summary>
    Public Function GetTable(sectionLetters As String, tableNumber As Integer) As ComGetTableResponse2
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return Nothing
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return Nothing
        End Try
    End Function

    Public Function SetLock(
        sectionLetters As String, tableNumber As Integer, doLock As Boolean) _
        As ComCommunicationResult
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function LogOffBridgemate(sectionLetters As String, tableNumber As Integer) _
        As ComCommunicationResult
        Try
            ClearErrors()
            ' A non-Executed reply is mapped and recorded by HandleError as in
            ' AcknowledgeEventQueueUpTo, including the NoConnection case, which throws and ends in
            ' the Catch.
            Dim result = _bm3Client.LogoffBridgemateAsync(sectionLetters, tableNumber, Nothing).Result
            If result.Item1 <> CommunicationResult.Executed Then
                Return HandleError((ConvertCommunicationResult(result.Item1), result.Item2))
            End If
            Return ComCommunicationResult.Executed
        Catch ex As Exception

            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function SetBridgemateSettings(
        settings As Scripting.Dictionary,
        Optional sectionLetters As String = Nothing,
        Optional tableNumber As Integer = 0) _
        As ComCommunicationResult

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented

    End Function

    Public Function GetSingleBridgemateSettings(sectionLetters As String, tableNumber As Integer) _
        As ComBridgemateSettingsResponse2
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return Nothing
    End Function

    Public Function GetBridgemateSettings(
        Optional sectionLetters As String = "",
        Optional tableNumber As Integer = 0) _
        As ComBridgemateSettingsResponse2()
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return Nothing
    End Function

#End Region

#Region "Public        Round and Board related methods"

    Public Function AddRound(movement As ComMovement2) As ComCommunicationResult
        ' Unpacks the movement into the positional overload: board numbers come from
        ' movement.GetBoardNumbers, and the seat numbers are given in the order North, East,
        ' South, West.
        Return AddRound(movement.SectionLetters, movement.TableNumber, movement.RoundNumber, movement.NorthSouth,
                        movement.EastWest, movement.GetBoardNumbers,
                        movement.North, movement.East, movement.South, movement.West)
    End Function

    Public Function AddRound(
        sectionLetters As String,
        tableNumber As Integer,
        roundNumber As Integer,
        ns As Integer,
        ew As Integer,
        ByRef boards As Integer(),
        Optional north As Integer = 0,
        Optional east As Integer = 0,
        Optional south As Integer = 0,
        Optional west As Integer = 0) _
        As ComCommunicationResult

        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function SetParticipations(
        sectionLetters As String,
        tableNumber As Integer,
        roundNumber As Integer,
        Optional north As String = "",
        Optional east As String = "",
        Optional south As String = "",
        Optional west As String = "") _
        As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented

    End Function

    Public Function DeleteRound(
        fromRoundNumber As Integer,
        Optional sectionLetters As String = "",
        Optional tableNumber As Integer = 0) _
        As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented

    End Function

    Public Function GetMovement(
        sectionLetters As String, tableNumber As Integer, roundNumber As Integer) _
        As ComMovement2
        ' GetMovements swallows failures and returns an empty array, which gives Nothing here.
        ' More than one matching movement makes SingleOrDefault throw, and this method does not
        ' catch that.
        Return GetMovements(sectionLetters, tableNumber, roundNumber).SingleOrDefault()
    End Function

    Public Function GetMovements(
        Optional sectionLetters As String = "",
        Optional tableNumber As Integer = 0,
        Optional roundNumber As Integer = 0
        ) As ComMovement2()

        Try
            ClearErrors()

            ' Movements and boards are each fetched once with the same filters and matched in
            ' memory, so a call makes two server requests however many movements come back.
            Dim movements = _bm3Client.GetMovementsAsync(sectionLetters, tableNumber.ToNullable(),
                                                         roundNumber.ToNullable()).Result
            Dim boards = _bm3Client.GetBoardsAsync(sectionLetters, tableNumber.ToNullable(),
                                                   roundNumber.ToNullable()).Result
            Dim lijst = New List(Of ComMovement2)()

            For Each movement In movements

                ' Picks this movement's boards out of the full board list by section, table and
                ' round.
                Dim boardNumbers = boards.GetBoards(movement.SectionLetterId, movement.TableNumberId, movement.RoundId).
                                 GetBoardNumbers

                Dim bstart = boardNumbers.DefaultIfEmpty(0).Min
                Dim bstop = boardNumbers.DefaultIfEmpty(0).Max

                ' Each movement is wrapped together with only its own board numbers.
                lijst.Add(New ComMovement2(movement, boardNumbers))
            Next
            Return lijst.ToArray
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return New List(Of ComMovement2)().ToArray
        End Try
    End Function
    Public Function SetAllEmptyResultsToNotPlayed(Optional sectionLeters As String = "", Optional tableNumber As Integer = 0) As ComCommunicationResult
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception

            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function


    Public Function GetBoardResults(
        Optional sectionLetters As String = "",
        Optional tableNumber As Integer = 0,
        Optional roundNumber As Integer = 0,
        Optional boardNumber As Integer = 0
        ) _
        As ComBoardResult2()

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        ' Returns an empty array rather than Nothing, matching the other list getters, with
        ' NotImplemented in LastErrorCode.
        Return New List(Of ComBoardResult2)().ToArray()
    End Function

    Public Function DeleteBoardResults(
        Optional sectionLetters As String = "",
        Optional tableNumber As Integer = 0,
        Optional roundNumber As Integer = 0,
        Optional boardNumber As Integer = 0) _
        As ComCommunicationResult
        Try
            ClearErrors()

            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented

        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error
        End Try
    End Function

    Public Function SetBoardResult(
        sectionLetters As String,
        tableNumber As Integer,
        roundNumber As Integer,
        boardNumber As Integer,
        contract As ComContract2,
        Optional complete As Byte = 0) _
        As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented

        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

#End Region

#Region "Public        Scoring groups related methods"

    Public Function AddScoringroup(id As Integer, scoringMethod As ComScoringMethods) _
        As ComCommunicationResult
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error

        End Try
    End Function

    Public Function DeleteScoringgroup(id As Integer) As ComCommunicationResult
        Try
            ClearErrors()
            LastErrorCode = ComCommunicationResult.NotImplemented
            LastError = "Not implemented"
            Return ComCommunicationResult.NotImplemented
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error

        End Try
    End Function

    Public Function GetScoremethodForSection(
        sectionLetters As String) _
        As ComScoringMethods
        ClearErrors()

        ' GetScoringGroupIdForSection throws for an unknown section, and this method has no Catch,
        ' so the exception reaches the caller. For a known section the answer is NotSet, from
        ' GetScoremethodForScoringGroup.
        Dim scoringGroupId = GetScoringGroupIdForSection(sectionLetters)
        Return GetScoremethodForScoringGroup(scoringGroupId)

    End Function

    Public Function GetScoremethodForScoringGroup(id As Integer) _
        As ComScoringMethods
        ClearErrors()
        ' Returns NotSet for every id without contacting the server.
        Return ComScoringMethods.NotSet

    End Function

    Public Function GetScoringGroupIdForSection(sectionLetters As String) As Integer
        ClearErrors()

        ' Matches the section by string equality on SectionLetterId. SingleOrDefault throws if the
        ' server lists the same letters twice.
        Dim section = _bm3Client.GetSectionsAsync().Result.
            SingleOrDefault(Function(s) s.SectionLetterId = sectionLetters)

        If section Is Nothing Then
            Throw New ArgumentOutOfRangeException(
                $"There is no section '{sectionLetters}' known to the server.")
        End If

        Return section.ScoringGroupId
    End Function

    Public Function SetScoremethodForSection(
        sectionLetters As String,
        scoringMethod As ComScoringMethods) As ComCommunicationResult
        ClearErrors()
        Try
            ' Unlike GetScoremethodForSection, an unknown section is caught here and reported as
            ' Error, with the "no section" text in LastError.
            Dim scoringGroupId = GetScoringGroupIdForSection(sectionLetters)
            Return SetScoremethodForGroup(scoringGroupId, scoringMethod)
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return ComCommunicationResult.Error

        End Try
    End Function

    Public Function SetScoremethodForGroup(
        id As Integer,
        scoringMethod As ComScoringMethods) As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented

    End Function

#End Region

#Region "Public        HandRecord related methods"

    Public Function GetHandrecord(
        scoringgroupId As Integer, boardNumber As Integer) _
        As ComHandrecord2

        Try
            ClearErrors()
            ' GetHandrecords yields an empty array, so this returns Nothing with no error
            ' recorded.
            Return GetHandrecords(scoringgroupId, boardNumber).SingleOrDefault()
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return Nothing
        End Try

    End Function

    Public Function GetHandrecords(
        Optional scoringGroupId As Integer = 0,
        Optional boardNumber As Integer = 0
        ) As ComHandrecord2()

        ' Skips ClearErrors, so LastError still holds whatever the previous call left there;
        ' GetHandrecord clears it first.
        Return New List(Of ComHandrecord2)().ToArray()
    End Function

    Public Function SetHandrecord(scoringgroupId As Integer, boardNumber As Integer, handrecord As ComHandrecord2) _
        As ComCommunicationResult

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

    Public Function DeleteHandrecords(
        Optional scoringGroupId As Integer = 0,
        Optional boardNumber As Integer = 0) As ComCommunicationResult

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

#End Region

#Region "Public        Section related methods"

    Public Function GetSections() As ComSection2()
        ' An empty array without ClearErrors, like GetHandrecords; GetSection builds on this
        ' result.
        Return New List(Of ComSection2)().ToArray()
    End Function

    Public Function GetSection(sectionLetters As String) As ComSection2
        Try
            ClearErrors()
            ' GetSections returns an empty array, so this returns Nothing while LastErrorCode
            ' stays Executed from ClearErrors.
            Return GetSections().SingleOrDefault(Function(s) s.SectionLetters = sectionLetters)
        Catch ex As Exception
            LastError = ex.Message
            LastErrorCode = ComCommunicationResult.Error
            Return Nothing
        End Try
    End Function

    Public Function AddSection(section As ComSection2) As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

    Public Function UpdateSection(section As ComSection2) As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

    Public Function DeleteSection(sectionLetters As String) As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function

#End Region

#Region "Public        Wifi related methods"

    Public Function GetConnectedWifiNetworkName() As String
        ClearErrors()
        DebugLogger.Debug($"Enter {NameOf(GetConnectedWifiNetworkName)}")

        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"

        ' CStr of the enum yields its numeric value as text, not a network name, so LastErrorCode
        ' is the signal to check.
        Return CStr(ComCommunicationResult.NotImplemented)

    End Function

    Public Function GetConnectedWifiNetworkPassword() As String
        ClearErrors()
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        ' Same as above: the returned string is the enum's number as text.
        Return CStr(ComCommunicationResult.NotImplemented)
    End Function

    Public Function ConnectToWifiNetwork(accesspointName As String, Optional password As String = "") As ComCommunicationResult
        ClearErrors()
        LastErrorCode = ComCommunicationResult.NotImplemented
        LastError = "Not implemented"
        Return ComCommunicationResult.NotImplemented
    End Function


    Public Function GetWifiNetworks(
        Optional durationInSeconds As Byte = 0,
        Optional pollOnce As Boolean = False) _
        As ComWifiData()
        ' An empty array without ClearErrors, so error state from an earlier call remains.
        Return New List(Of ComWifiData)().ToArray
    End Function

#End Region

#Region "Public        Cardflag and rank conversion"
    ''' <summary>
    ''' Converts cardflags to  cardranks
    ''' </summary>
    Public Function ConvertToCardRank(flags As ComCardFlags) As ComCardRank()
        DebugLogger.Trace($"Enter {NameOf(ConvertToCardRank)}")
        ' Casts the COM flags to the domain type, splits them into single-card flags and maps each
        ' to a rank, keeping ToIndividualCards' order; ConvertCardsToArray sorts instead.
        Dim cards = CType(flags, CardFlags).ToIndividualCards
        Return cards.Select(Function(card) ConvertSingleFlagToRank(card)).ToArray

    End Function

    ''' <summary>
    ''' Converts cardarrays to comcardflags
    ''' </summary>
    Public Function ConvertToFlags(ByRef ranks As ComCardRank()) As ComCardFlags
        DebugLogger.Trace($"Enter {NameOf(ConvertToFlags)}")
        ' Each rank becomes one flag, with unknown ranks becoming CardFlags.Void through
        ' ConvertRankToFlag, and ToSuit combines them into one value. ByRef lets COM callers pass
        ' their array by reference, and the array is not modified.
        Return (From rank In ranks Select ConvertRankToFlag(rank)).ToSuit()
    End Function

#End Region

#Region "Conversion for interop"
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Function ConvertSettings(settings As Scripting.Dictionary) As Dictionary(Of String, String)
        DebugLogger.Trace($"Enter {NameOf(ConvertSettings)}")
        Dim d = New Dictionary(Of String, String)
        ' Enumerating a Scripting.Dictionary yields its keys, and each key and value is converted
        ' with CStr.
        For Each key As Object In settings

            Dim value = settings(key)
            ' Two keys that differ only in type, such as the number 1 and the string "1", both
            ' become "1" here, and the second Add throws ArgumentException.
            d.Add(CStr(key), CStr(value))
        Next

        Return d
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Function ConvertSettings(settings As Dictionary(Of String, String)) As Scripting.Dictionary
        DebugLogger.Trace($"Enter {NameOf(ConvertSettings)}")
        Dim d = New Scripting.Dictionary
        For Each keyvaluepair In settings
            ' Indexer assignment adds or overwrites, so a key collision cannot throw here.
            d(keyvaluepair.Key) = keyvaluepair.Value
        Next

        Return d
    End Function
#End Region

#Region "Internal use"

    ''' <summary>
    ''' Called first by most public operations so the error properties describe only the latest
    ''' call. Executed is the reset state, so a method that returns without setting a code leaves
    ''' success recorded.
    ''' </summary>
    Private Sub ClearErrors()
        DebugLogger.Trace($"Enter {NameOf(ClearErrors)}")
        LastError = String.Empty
        LastErrorCode = ComCommunicationResult.Executed
    End Sub

    Private Function HandleError(result As ServerUpdatedResult) As ComCommunicationResult
        ' A missing exception becomes an empty message before the tuple overload maps the code.
        Return HandleError((result.ResultCode, If(result.Exception?.Message, "")))
    End Function
    Private Function HandleError(result As (resultCode As ResultCode, message As String)) As ComCommunicationResult

        ' LastError is set and the message logged before the code is examined, so even the
        ' throwing branch leaves the message behind.
        LastError = result.message
        ErrorLogger.Error(result.message)
        DebugLogger.Error(result.message)
        ' EntryAlreadyPresent, NotExecuted, ResultError, NonConsecutiveUpdate and
        ' EntryDoesNotExist each set LastErrorCode and return the matching COM value, with
        ' ResultError becoming Error.
        If result.resultCode = ResultCode.EntryAlreadyPresent Then
            LastErrorCode = ComCommunicationResult.EntryAlreadyPresent
            Return ComCommunicationResult.EntryAlreadyPresent
        ElseIf result.resultCode = ResultCode.NotExecuted Then
            LastErrorCode = ComCommunicationResult.NotExecuted
            Return ComCommunicationResult.NotExecuted
        ElseIf result.resultCode = ResultCode.ResultError Then
            LastErrorCode = ComCommunicationResult.Error
            LastError = result.message
            Return ComCommunicationResult.Error
        ElseIf result.resultCode = ResultCode.NonConsecutiveUpdate Then
            LastErrorCode = ComCommunicationResult.NonConsecutiveUpdate
            LastError = result.message
            Return ComCommunicationResult.NonConsecutiveUpdate
        ElseIf result.resultCode = ResultCode.EntryDoesNotExist Then
            LastErrorCode = ComCommunicationResult.EntryDoesNotExist
            LastError = result.message
            Return ComCommunicationResult.EntryDoesNotExist
        Else
            ' Every other code ends in a throw. NoConnection and NotSupported first set
            ' LastErrorCode (NoConnection or NotImplemented) and a message, but wrappers whose own
            ' Catch sets both properties replace them with Error and the exception text.
            If result.resultCode = ResultCode.NoConnection Then
                LastErrorCode = ComCommunicationResult.NoConnection
                LastError = result.message
            End If
            If result.resultCode = ResultCode.NotSupported Then
                LastErrorCode = ComCommunicationResult.NotImplemented
                LastError = "The operation is not yet implemented or not supported on the intended platform."
            End If
            Throw New Exception($"Unknown error: '{result.message}'")
        End If


    End Function
    Private Function HandleError(result As (serverType As ServerInfo.BridgemateServerType, resultcode As ResultCode,
                                            message As String)) As ComCommunicationResult
        ' Drops the server type and defers to the two-field overload.
        Return HandleError((result.resultcode, result.message))

    End Function

    Private Function HandleCommunicationResult(result As (resultCode As ResultCode, message As String)) _
        As ComCommunicationResult
        ' Unlike HandleError, this path neither logs nor throws for mapped codes, and success
        ' leaves the error properties as ClearErrors set them. Unmapped codes throw from
        ' ConvertCommunicationResultCode.
        Dim communicationResult = ConvertCommunicationResultCode(result.resultCode)
        If communicationResult = ComCommunicationResult.Executed Then
            Return communicationResult
        Else
            LastError = result.message
            LastErrorCode = communicationResult
            Return communicationResult
        End If
    End Function
    Private Function HandleCommunicationResult(result As (serverType As ServerInfo.BridgemateServerType,
                                                          resultcode As ResultCode,
                                                          message As String)) As ComCommunicationResult
        Return HandleCommunicationResult((result.resultcode, result.message))
    End Function

    Private Function ConvertCommunicationResultCode(result As ResultCode) As ComCommunicationResult
        Select Case result
            ' EntryAlreadyPresent counts as success here, whereas HandleError reports it as
            ' EntryAlreadyPresent.
            Case ResultCode.EntryAlreadyPresent, ResultCode.OK
                Return ComCommunicationResult.Executed
            Case ResultCode.NoConnection,
                 ResultCode.NotAuthorized,
                 ResultCode.NotExecuted,
                 ResultCode.ResultError,
                 ResultCode.NotSupported
                ' All five failure codes collapse to NotExecuted, so only the message in LastError
                ' tells them apart.
                Return ComCommunicationResult.NotExecuted
            Case Else
                ' Codes such as NonConsecutiveUpdate or EntryDoesNotExist are not handled on this
                ' path and throw.
                Throw New ArgumentOutOfRangeException(NameOf(result))
        End Select
    End Function

    Private Async Function ConnectToServiceAsync() As Task(
        Of (resultCode As CommunicationResult, message As String))
        Try
            ' Exceptions from either step are caught below and returned as ReadWriteException with
            ' the full error text, so the returned task does not fault.
            Dim result As (resultCode As CommunicationResult, message As String) = Await _bm3Client.ConnectToServiceAsync.ConfigureAwait(False)

            If result.resultCode = CommunicationResult.Executed Then
                ' After a successful connect the server clock is set, and that call's result
                ' replaces the connect result, so Connect reports success only if both steps
                ' executed.
                result = Await _bm3Client.SetDateTime(Nothing, "")
            End If

            Return result
        Catch ex As Exception
            Return (CommunicationResult.ReadWriteException, ex.CreateFullErrorMessage)
        End Try
    End Function

    Private Async Function HeartbeatAsync() As Task(Of Boolean)
        Dim currentTime = DateTime.Now
        ' The local time's tick count goes out with each heartbeat; only whether the reply was
        ' Executed is kept.
        Dim tick = currentTime.Ticks
        Dim result = Await _bm3Client.HeartbeatAsync(tick).ConfigureAwait(False)
        Return result.Item1 = CommunicationResult.Executed
    End Function

    Private Async Function GetServerInfoAsync() As Task(Of ServerInfo)
        Dim serverResult As (version As Integer, commandVersion As Integer, hardwareVersion As Version,
            details As Dictionary(Of String, String), message As String)
        Try
            DebugLogger.Debug("Entering GetServerInfo in Bm3Adapter")
            serverResult = Await _bm3Client.GetServerInfoAsync().ConfigureAwait(False)
            ' A negative version signals failure. It is logged and Nothing is returned, which
            ' GetServerInfo then meets as a null object.
            If serverResult.version < 0 Then

                ErrorLogger.Error(
                    New Exception(
                        $"Could Not retrieve server info from {ServerInfo.BridgemateServerType.MBSService} with message '{serverResult.details}'"))
                Return Nothing
            End If

        Catch ex As Exception

            ' An exception from the call returns ServerInfo.Error() rather than Nothing, so the
            ' two failure paths give the caller different results.
            Return ServerInfo.Error()
        End Try
        ' Region and channel come from a second request, made only after the server info
        ' succeeded. Failures there do not abort; they produce fallback values.
        Dim regionChannel = Await GetRegionChannelAsync().ConfigureAwait(False)

        ' ServerVersion is built with major 3 and the raw version as minor, so version 12 becomes
        ' 3.12. Build falls back to "?" through SafeGet when the details lack it, and the whole
        ' details dictionary is also passed on as FirmwareProperties.
        Return (New ServerInfo() With
               {
                .ServerType = ServerInfo.BridgemateServerType.MBSService,
                .CommandVersion = serverResult.commandVersion,
                .HardwareVersion = serverResult.hardwareVersion,
                .NetVersion = New Version(6, 0),
                .ServerVersion = New Version(3, serverResult.version),
                .Build = serverResult.details.SafeGet("Build", "?"),
                .SerialNumber = serverResult.details.SafeGet("Serial"),
                .Channel = regionChannel.Item2,
                .Region = regionChannel.Item1,
                .FirmwareProperties = serverResult.details
                })


    End Function

    Private Async Function GetRegionChannelAsync() As Task(
        Of (ServerInfo.Regions, Integer))
        ' Both variables are requested in one call. The reply is read by position, index 0 as the
        ' channel and index 1 as the region, matching the request order.
        Dim result = Await _bm3Client.GetVariablesAsync(
            {
                "RfChannel",
                "RfRegion"
            }.ToList)
        ' A failed request, or any number of values other than two, gives (Default, -1).
        If Not result.Item1 OrElse result.Item3.Count <> 2 Then
            Return (ServerInfo.Regions.Default, -1)
        End If

        Dim channel As Integer
        ' When parsing fails, TryParse leaves channel at 0 and that is returned after the warning.
        ' A result of 0 and a result of -1 therefore come from different failures.
        If Not Integer.TryParse(result.Item3(0), channel) Then
            ErrorLogger.Warn($"The supposed value for the server channel '{result.Item3(0)}' could not be parsed.")
        End If

        Dim region As ServerInfo.Regions
        ' Enum.TryParse accepts a member name or a numeric string. On failure region stays at its
        ' default value, and only a warning is logged.
        If Not [Enum].TryParse(result.Item3(1), region) Then
            ErrorLogger.Warn($"The supposed value for the server channel '{result.Item3(1)}' could not be parsed.")
        End If

        Return (region, channel)
    End Function
    Private Function ConvertCommunicationResult(
        result As CommunicationResult, Optional isScalar As Boolean = False) _
        As ResultCode
        ' Maps transport results to ResultCode. None and any unlisted value throw
        ' ArgumentOutOfRangeException, which every caller in this class catches and reports as
        ' Error.
        Select Case result
            Case CommunicationResult.Executed
                Return ResultCode.OK
            Case CommunicationResult.NoConnection
                Return ResultCode.NoConnection
            Case CommunicationResult.AlreadyBusy
                Return ResultCode.NotExecuted
            Case CommunicationResult.ReadWriteException
                Return ResultCode.ResultError
            Case CommunicationResult.None
                Throw New ArgumentOutOfRangeException(NameOf(result))
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(result))
        End Select
    End Function


#End Region


End Class
