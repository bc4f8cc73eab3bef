' Exposes Bridgemate 3 operations on tables, bridgemates, hand records, bridgemate settings,
' timers, TD calls and players as synchronous methods that take and return COM-friendly types.
' Each public method first logs its name and arguments through DebugLogger and converts its inputs
' to the client's models. It then hands a lambda calling the shared _bm3 client to ExecuteAsync
' for commands, which yield a ComCommunicationResult, or to GetAsync for queries, and waits on
' .Result. Query results are wrapped one by one in Com* classes and returned as arrays. Most
' integer filters pass through ToNullable and ComDirection values are cast to the client's
' B3I_Direction, so empty strings, 0 and NotSetOrDefault serve as the parameter defaults.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Threading
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Bridgemate3.Client.Options
Imports BellaLin.Bridgemate3.Infrastructure
Imports BellaLin.Bridgemate3.Infrastructure.Extensions
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Extensions
Imports BellaLin.Bridgemate3.Infrastructure.Events
Imports BellaLin.Framework.Net5.Extensions
Imports BellaLin.Framework.Net5.Interfaces
Imports PlayerModel = BellaLin.Bridgemate3.Infrastructure.Models.PlayerModel
Imports HandRecordModel = BellaLin.Bridgemate3.Infrastructure.Models.HandRecordModel

Partial Public Class ComHostCommander

#Region "BridgeTable"

    ''' <summary>
    ''' Deletes tables chosen by section letter and table number, with the empty string and 0 as
    ''' defaults. The call blocks until the work handed to ExecuteAsync completes, then returns its
    ''' ComCommunicationResult to the COM caller.
    ''' </summary>
    Public Function DeleteBridgeTable(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBridgeTable)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID})")
        Return ExecuteAsync(Function() _bm3.DeleteBridgeTableAsync(SectionLetterID, TableNumberID.ToNullable())).Result
    End Function

#End Region

#Region "BridgeMate"

    ''' <summary>
    ''' Uploads all given bridgemates in one client call, sending only each element's
    ''' BridgemateModel and forwarding chunkSize unchanged, 0 by default. The array is taken ByRef
    ''' but never reassigned, so the caller's array stays as it was. A Nothing array already fails
    ''' at the Length read in the log line, before anything is sent.
    ''' </summary>
    Public Function PutBridgemate(ByRef bridgemates As ComBridgemateResponse2(), Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBridgemate)}({NameOf(bridgemates)}.Count:={bridgemates.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' Select is lazy, so each model is read only when the BridgemateListModel is filled inside
        ' the call passed to ExecuteAsync.
        Dim bridgemateModels = bridgemates.Select(Function(bm As ComBridgemateResponse2) bm.BridgemateModel)
        Return ExecuteAsync(Function() _bm3.PutMultipleBridgematesAsync(New BridgemateListModel(bridgemateModels), chunkSize)).Result
    End Function

    ''' <summary>
    ''' Reads bridgemates filtered by section, table and direction, and wraps each returned
    ''' BridgemateModel in a ComBridgemate, keeping the order the client returns them in.
    ''' </summary>
    Public Function GetBridgemate(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As ComBridgemate()
        DebugLogger.Debug($"{NameOf(GetBridgemate)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction})")
        ' CType between the two direction enums maps by underlying numeric value. ComDirection and
        ' B3I_Direction must therefore keep the same numbers for each direction. 0 and NotSetOrDefault
        ' leave that filter out.
        Dim bridgematesList = GetAsync(Function() _bm3.GetBridgematesAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?))).Result
        Dim wrappedBridgemates = bridgematesList.Select(Function(bm As BridgemateModel) New ComBridgemate(bm))
        ' ToArray runs the lazy Select once, so each ComBridgemate is created exactly once for the
        ' returned array.
        Return wrappedBridgemates.ToArray
    End Function

    ''' <summary>
    ''' Looks up a single bridgemate by its MAC string and wraps whatever GetAsync yields in a
    ''' ComBridgemate, without further checks.
    ''' </summary>
    Public Function GetBridgemateByMac(mac As String) As ComBridgemate
        DebugLogger.Debug($"{NameOf(GetBridgemateByMac)}({NameOf(mac)}:='{mac}')")
        Dim bridgemate = GetAsync(Function() _bm3.GetBridgemateByMacAsync(mac)).Result
        Return New ComBridgemate(bridgemate)
    End Function

    ''' <summary>
    ''' Selects by section and table only; unlike the settings, lock and log-off methods, there is
    ''' no direction argument here.
    ''' </summary>
    Public Function DeleteBridgemate(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBridgemate)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID})")
        Return ExecuteAsync(Function() _bm3.DeleteBridgemateAsync(SectionLetterID, TableNumberID.ToNullable())).Result
    End Function

    ''' <summary>
    ''' Builds the section, table and direction arguments exactly as GetBridgemate does, so equal
    ''' arguments reach both client calls in the same form.
    ''' </summary>
    Public Function ForceBridgemateRefresh(Optional SectionletterID As String = "", Optional TableNumberID As Integer = 0, Optional BridgemateDirection As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(ForceBridgemateRefresh)}({NameOf(SectionletterID)}:='{SectionletterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(BridgemateDirection)}:={BridgemateDirection})")
        Return ExecuteAsync(Function() _bm3.ForceBridgemateRefreshAsync(SectionletterID, TableNumberID.ToNullable(), CType(BridgemateDirection.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?))).Result
    End Function

#End Region

#Region "HandRecords"

    ''' <summary>
    ''' Copies each ComHandRecordResponse into a client HandRecordModel: scoring group, board
    ''' number, every seat's four suits, and the double-dummy value for every seat and strain,
    ''' mapping the DoubleDummy* properties onto the dd_* fields. The properties must stay matched
    ''' pair by pair; a field left out of the initializer keeps the model's default value.
    ''' </summary>
    Public Function PutHandRecord(ByRef handrecords As ComHandRecordResponse(), Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutHandRecord)}({NameOf(handrecords)}.Count:={handrecords.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' This projection is lazy as well. The field-by-field copy runs only when the
        ' HandRecordListModel is filled from it, and each enumeration builds new HandRecordModel
        ' instances.
        Dim handrecordModels = handrecords.Select(Function(hr As ComHandRecordResponse) New HandRecordModel With {
                                                      .ScoringGroupId = hr.ScoringGroupId, .BoardNumberId = hr.BoardNumberId,
                                                      .NorthSpades = hr.NorthSpades, .NorthHearts = hr.NorthHearts, .NorthDiamonds = hr.NorthDiamonds, .NorthClubs = hr.NorthClubs,
                                                      .EastSpades = hr.EastSpades, .EastHearts = hr.EastHearts, .EastDiamonds = hr.EastDiamonds, .EastClubs = hr.EastClubs,
                                                      .SouthSpades = hr.SouthSpades, .SouthHearts = hr.SouthHearts, .SouthDiamonds = hr.SouthDiamonds, .SouthClubs = hr.SouthClubs,
                                                      .WestSpades = hr.WestSpades, .WestHearts = hr.WestHearts, .WestDiamonds = hr.WestDiamonds, .WestClubs = hr.WestClubs,
                                                      .dd_NorthNoTrump = hr.DoubleDummyNorthNoTrump, .dd_NorthSpades = hr.DoubleDummyNorthSpades, .dd_NorthHearts = hr.DoubleDummyNorthHearts, .dd_NorthDiamonds = hr.DoubleDummyNorthDiamonds, .dd_NorthClubs = hr.DoubleDummyNorthClubs,
                                                      .dd_EastNoTrump = hr.DoubleDummyEastNoTrump, .dd_EastSpades = hr.DoubleDummyEastSpades, .dd_EastHearts = hr.DoubleDummyEastHearts, .dd_EastDiamonds = hr.DoubleDummyEastDiamonds, .dd_EastClubs = hr.DoubleDummyEastClubs,
                                                      .dd_SouthNoTrump = hr.DoubleDummySouthNoTrump, .dd_SouthSpades = hr.DoubleDummySouthSpades, .dd_SouthHearts = hr.DoubleDummySouthHearts, .dd_SouthDiamonds = hr.DoubleDummySouthDiamonds, .dd_SouthClubs = hr.DoubleDummySouthClubs,
                                                      .dd_WestNoTrump = hr.DoubleDummyWestNoTrump, .dd_WestSpades = hr.DoubleDummyWestSpades, .dd_WestHearts = hr.DoubleDummyWestHearts, .dd_WestDiamonds = hr.DoubleDummyWestDiamonds, .dd_WestClubs = hr.DoubleDummyWestClubs
                                                  }
                                              )
        Return ExecuteAsync(Function() _bm3.PutMultipleHandrecordsAsync(New HandRecordListModel(handrecordModels), chunkSize)).Result
    End Function

    ''' <summary>
    ''' Both filters default to 0 and pass through ToNullable. Each HandRecordModel is wrapped in
    ''' ComHandRecordResponse, the same type PutHandRecord accepts, so records read here can be
    ''' passed straight back to it.
    ''' </summary>
    Public Function GetHandRecord(Optional ScoringGroupID As Integer = 0, Optional BoardNumberID As Integer = 0) As ComHandRecordResponse()
        DebugLogger.Debug($"{NameOf(GetHandRecord)}({NameOf(ScoringGroupID)}:={ScoringGroupID}, {NameOf(BoardNumberID)}:={BoardNumberID})")
        Dim handrecordsList = GetAsync(Function() _bm3.GetHandRecordsAsync(ScoringGroupID.ToNullable(), BoardNumberID.ToNullable())).Result
        Dim wrappedHandrecords = handrecordsList.Select(Function(hr As HandRecordModel) New ComHandRecordResponse(hr))
        Return wrappedHandrecords.ToArray
    End Function

    ''' <summary>
    ''' Uses the same ScoringGroupID and BoardNumberID conversion as GetHandRecord, so a given pair
    ''' of arguments reaches the delete call in the same form as the read.
    ''' </summary>
    Public Function DeleteHandRecord(Optional ScoringGroupID As Integer = 0, Optional BoardNumberID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteHandRecord)}({NameOf(ScoringGroupID)}:={ScoringGroupID}, {NameOf(BoardNumberID)}:={BoardNumberID})")
        Return ExecuteAsync(Function() _bm3.DeleteHandRecordAsync(ScoringGroupID.ToNullable(), BoardNumberID.ToNullable())).Result
    End Function

#End Region

#Region "BridgemateSettings"

    ''' <summary>
    ''' Settings is a flat array of alternating keys and values. ConvertSettingsToDictionary turns
    ''' it into a dictionary before any client call, so if that conversion throws, nothing is sent.
    ''' </summary>
    Public Function PutBridgemateSettings(ByRef Settings As String(), Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBridgemateSettings)}({NameOf(Settings)}.Count:={Settings.Length}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction})")
        Dim settingsDictionary = ConvertSettingsToDictionary(Settings)
        ' Here the direction is cast straight to the non-nullable B3I_Direction, not through
        ' ToNullable as in the other methods. The client therefore receives the numeric value even
        ' for NotSetOrDefault.
        Return ExecuteAsync(Function() _bm3.PutBridgemateSettingsAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction, BM3Infrastructure.Enums.B3I_Direction), settingsDictionary)).Result
    End Function

    ''' <summary>
    ''' Builds a dictionary from an array laid out as key, value, key, value. For {"A","1","B","2"},
    ''' the even-index elements give the keys A and B, the odd-index elements give the values 1 and
    ''' 2, and Zip pairs them in order into A=1 and B=2.
    ''' </summary>
    Private Shared Function ConvertSettingsToDictionary(Settings() As String) As Dictionary(Of String, String)
        ' Zip stops at the shorter sequence, so an odd count would silently drop the last key.
        ' This check rejects such input with InvalidOperationException before any pairing happens.
        If Not (Settings.Count.IsEven) Then
            Throw New InvalidOperationException($"The {NameOf(Settings)} array must have an even number of elements ")
        End If

        Dim keys = Settings.Where(Function(setting, index) index.IsEven)
        Dim values = Settings.Where(Function(setting, index) index.IsOdd)
        Dim keyValuePairs = keys.Zip(values, Function(key, value) New KeyValuePair(Of String, String)(key, value))
        ' ToDictionary throws ArgumentException when a key appears twice and ArgumentNullException
        ' for a Nothing key, so duplicate or missing keys also abort the whole put.
        Return keyValuePairs.ToDictionary(Of String, String)(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Function

    ''' <summary>
    ''' Reads settings filtered by section, table, direction and Key, where the empty Key is the
    ''' default. Each entry's Settings is converted by ComCommunicator2.ConvertSettings and packed
    ''' into a ComBridgemateSettingsResponse2 together with the entry's section and table; the
    ''' direction is not carried into the response.
    ''' </summary>
    Public Function GetBridgemateSettings(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault, Optional Key As String = "") As ComBridgemateSettingsResponse2()
        DebugLogger.Debug($"{NameOf(GetBridgemateSettings)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction}, {NameOf(Key)}:='{Key}')")

        Dim settingsListModel = GetAsync(Function() _bm3.GetBridgemateSettingsListAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?), Key)).Result

        Dim settingsList = New List(Of ComBridgemateSettingsResponse2)
        ' One response is built per returned entry, keeping the client's order.
        For Each setting In settingsListModel
            Dim settingsCollection = ComCommunicator2.ConvertSettings(setting.Settings)
            settingsList.Add(New ComBridgemateSettingsResponse2(setting.SectionLetterId, setting.TableNumberId, settingsCollection))
        Next
        Return settingsList.ToArray
    End Function

    ''' <summary>
    ''' Passes the section, table and direction the same way as GetBridgemateSettings, with the
    ''' direction as a nullable, unlike PutBridgemateSettings.
    ''' </summary>
    Public Function DeleteBridgemateSettings(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBridgemateSettings)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction})")

        Return ExecuteAsync(Function() _bm3.DeleteBridgemateSettingsAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?))).Result
    End Function

    ''' <summary>
    ''' DoLock goes to PutBridgemateLockAsync as its last argument. The target is selected from
    ''' section, table and direction in the same form as in LogOffBridgemate and
    ''' DeleteBridgemateSettings.
    ''' </summary>
    Public Function LockBridgemate(DoLock As Boolean, Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(LockBridgemate)}({NameOf(DoLock)}:={DoLock}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction})")

        Return ExecuteAsync(Function() _bm3.PutBridgemateLockAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?), DoLock)).Result
    End Function

    ''' <summary>
    ''' With all defaults, the client receives an empty section and the ToNullable forms of 0 and
    ''' NotSetOrDefault.
    ''' </summary>
    Public Function LogOffBridgemate(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional Direction As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(LogOffBridgemate)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(Direction)}:={Direction})")

        Return ExecuteAsync(Function() _bm3.LogoffBridgemateAsync(SectionLetterID, TableNumberID.ToNullable(), CType(Direction.ToNullable(), BM3Infrastructure.Enums.B3I_Direction?))).Result
    End Function


#End Region

#Region "Timercontrol"

    ''' <summary>
    ''' <para>If the timer of a table has expired, but the Bridgemate has not yet responded with a message, 
    ''' setting a new OOB will not expire the timer immediately but wait for the response of the Bridgemate.</para>
    ''' <para>Calling the SetTimer method on BM3/TD however will immediately expire the timer: BM3/TD will send its message.</para>
    ''' </summary>
    Public Function SetTimerState(timerState As ComTimerState) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(SetTimerState)}({NameOf(timerState)}:={timerState})")
        ' GetNetState converts the COM timer state into the client's form inside the lambda handed
        ' to ExecuteAsync, not before that call.
        Return ExecuteAsync(Function() _bm3.SetTimerStateAsync(timerState.GetNetState())).Result
    End Function

    ''' <summary>
    ''' tableNumber defaults to 1, not the 0 used elsewhere, and is passed as a plain Integer
    ''' without ToNullable, so the client always receives a concrete table number.
    ''' </summary>
    Public Function GetTimerState(Optional sectionLetters As String = "", Optional tableNumber As Integer = 1) As ComTimerState()
        DebugLogger.Debug($"{NameOf(GetTimerState)}({NameOf(sectionLetters)}:='{sectionLetters}', {NameOf(tableNumber)}:={tableNumber})")

        Dim listModel = GetAsync(Function() _bm3.GetTimerStatesAsync(sectionLetters, tableNumber)).Result
        ' A Nothing result from the client becomes an empty array rather than Nothing, so COM
        ' callers can always read its Length.
        If listModel Is Nothing Then
            Return {}
        End If
        Dim lst = New List(Of ComTimerState)
        For Each model In listModel
            lst.Add(New ComTimerState(model))
        Next
        Return lst.ToArray
    End Function

    ''' <summary>
    ''' Runs through GetAsync like the other queries, although the client method called is
    ''' GetTDCalls, and wraps each TDCallModel in a ComTDCall.
    ''' </summary>
    Public Function GetTDCalls(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0) As ComTDCall()
        DebugLogger.Debug($"{NameOf(GetTDCalls)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID})")
        Dim tdCallsList = GetAsync(Function() _bm3.GetTDCalls(SectionLetterID, TableNumberID.ToNullable())).Result
        Dim wrappedTdCalls = tdCallsList.Select(Function(tdCall As TDCallModel) New ComTDCall(tdCall))
        Return wrappedTdCalls.ToArray
    End Function

#End Region

#Region "Player"
    Public Function PutPlayer(ByRef players As ComPlayer(), Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutPlayer)}({NameOf(players)}.Count:={players.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' Unlike PutBridgemate and PutHandRecord, this projection is materialized with ToList, so
        ' every PlayerModel exists before ExecuteAsync runs. Only PlayersID, copied as
        ' PlayerNumberId, the first and last name, and the country code are taken from each
        ' ComPlayer.
        Dim playerModels As List(Of PlayerModel) = players.Select(Function(player As ComPlayer) New PlayerModel With {
                           .PlayerNumberId = player.PlayersID,
                           .FirstName = player.FirstName,
                           .LastName = player.LastName,
                           .CountryCode = player.CountryCode
                       }).ToList
        Return ExecuteAsync(Function() _bm3.PutMultiplePlayersAsync(New PlayerListModel(playerModels), chunkSize)).Result
    End Function

    Public Function GetPlayer(Optional PlayerID As String = "") As ComPlayer()
        DebugLogger.Debug($"{NameOf(GetPlayer)}({NameOf(PlayerID)}:='{PlayerID}')")
        ' The empty default PlayerID is passed on as is; the client then reads all players. No
        ' filtering is done here.
        Dim playersList As PlayerListModel = GetAsync(Function() _bm3.GetPlayersAsync(PlayerID)).Result
        Dim wrappedPlayers = playersList.Select(Function(player As PlayerModel) New ComPlayer(player))
        Return wrappedPlayers.ToArray
    End Function

    ''' <summary>
    ''' The parameters reach GetPlayersAsync in reverse order, pageNumber before pageSize, after an
    ''' empty player filter. Keeping that order matters, because swapping them would request a
    ''' different page.
    ''' </summary>
    Public Function GetPlayerPage(pageSize As Integer, pageNumber As Integer) As ComPlayer()
        DebugLogger.Debug($"{NameOf(GetPlayerPage)}({NameOf(pageSize)}:={pageSize}, {NameOf(pageNumber)}:={pageNumber})")
        Dim playersList = GetAsync(Function() _bm3.GetPlayersAsync("", pageNumber, pageSize)).Result
        Dim wrappedPlayers = playersList.Select(Function(player As PlayerModel) New ComPlayer(player))
        Return wrappedPlayers.ToArray
    End Function

    Public Function DeletePlayer(Optional PlayerID As String = "") As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeletePlayer)}({NameOf(PlayerID)}:='{PlayerID}')")
        ' Passes PlayerID as GetPlayer does, so a given PlayerID selects the same players for
        ' reading and for deleting.
        Return ExecuteAsync(Function() _bm3.DeletePlayersAsync(PlayerID)).Result
    End Function

    Public Function GetTotalPlayerNumber() As Integer
        DebugLogger.Debug($"{NameOf(GetTotalPlayerNumber)}()")
        ' The client's count is returned unchanged; being a plain Integer, it needs no wrapping.
        Return GetAsync(Function() _bm3.GetTotalNumberOfPlayersAsync()).Result
    End Function

#End Region

End Class
