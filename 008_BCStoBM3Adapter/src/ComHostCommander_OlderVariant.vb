' Presents BM3 data operations to BCS as synchronous calls, as part of the ComHostCommander
' partial class. Each method forwards its arguments to the _bm3 object, blocks on the returned
' task through Result, and passes the outcome to CharEncoder. Writes and deletes return
' ConvertFromBM3's integer status for the (CommunicationResult, httpResponse) tuple. Reads return
' ConvertToBCS's array of BCS objects built from the list model. Bulk uploads wrap the incoming
' sequence in the matching list model and send pairId unchanged, while most numeric read and
' delete filters go through ToNullable(0). Overloads that take only key values rather than a model
' sequence send delete requests, even when named Put.
Imports BellaLin
Imports BellaLin.Bridgemate3.Infrastructure
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Bridgemate3.Infrastructure.Models.AccessTokens
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Framework.Net5
Imports BellaLin.Framework.Net5.Extensions
Imports BM3Infrastructure.Enums
Imports NLog
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices

Partial Class ComHostCommander
#Region "Bridgemates"

    ''' <summary>
    ''' Delete a bridgateTable from the BM3 database.Extensions
    ''' Works like "Reset" in BCS:
    ''' BridgeMates and HandRecords will be deleted as well.
    ''' Movement and BoardResults will update their BridgeTable reference to 0/null.
    ''' Will be communicated to all Bridgemates (if connected) with a LogOff.
    ''' </summary>
    ''' <param name="pvtName">The name of the BridgeTable to be deleted.</param>
    ''' <param name="pvtPairId">PairId is an optional parameter, to be used for Stationary bridge.</param>
    Public Function PutBridgetable(pvtName As String, Optional pvtPairId As Integer = -1) As Integer

        ' Result blocks until the request finishes. If the task faults, Result throws an
        ' AggregateException, so ConvertFromBM3 never runs and no status code is returned. The
        ' optional pvtPairId defaults to -1, which is mapped to 0 before ToNullable(0) so no pair id is sent.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteBridgeTableAsync(pvtName, If(pvtPairId = -1, 0, pvtPairId).ToNullable(0)).Result
        ' ConvertFromBM3 turns the result tuple into the integer BCS receives, and every other
        ' write and delete in this class returns through the same conversion.
        Return CharEncoder.ConvertFromBM3(result)

    End Function

    ''' <summary>
    ''' Bulk upload: the sequence is wrapped in a BridgemateListModel and sent in one call. pairId
    ''' is passed as given rather than through ToNullable(0), so a 0 is not converted here.
    ''' </summary>
    Public Function PutBridgemate(ip As IEnumerable(Of BridgemateModel), pairId As Integer) As Integer
        PutBridgemate = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleBridgematesAsync(New BridgemateListModel(ip), pairId).Result
        PutBridgemate = CharEncoder.ConvertFromBM3(result)
    End Function

    ''' <summary>
    ''' Selects Bridgemates by table name, pair id and direction. The number and the enum are
    ''' converted to nullable filters before the request, and ConvertToBCS maps the returned list
    ''' model to BCS Bridgemate objects.
    ''' </summary>
    Public Function GetBridgemate(pvtName As String, pairId As Integer, direction As Enums.ComDirection) As Bridgemate()
        GetBridgemate = Nothing
        Dim bmList As BridgemateListModel = _bm3.GetBridgematesAsync(pvtName, pairId.ToNullable(0), direction.ToNullable).Result
        Return CharEncoder.ConvertToBCS(bmList)
    End Function

    Public Function GetBridgemate(MAC As String) As Bridgemate()
        GetBridgemate = Nothing
        ' The lookup by MAC yields a single model. BridgemateListModel.Create wraps it in a list
        ' so that the same ConvertToBCS overload used by the filtered lookup builds the array.
        Dim foundBridgemate As BridgemateModel = _bm3.GetBridgemateByMacAsync(MAC).Result
        Dim bmList As BridgemateListModel = BridgemateListModel.Create(foundBridgemate)
        Return CharEncoder.ConvertToBCS(bmList)
    End Function

    ''' <summary>
    ''' This overload deletes rather than uploads. The two PutBridgemate overloads differ only in
    ''' their first parameter: a String MAC selects DeleteBridgemateAsync, and a model sequence
    ''' selects the bulk upload.
    ''' </summary>
    Public Function PutBridgemate(mac As String, pairId As Integer) As Integer
        PutBridgemate = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteBridgemateAsync(mac, pairId.ToNullable(0)).Result

        Return CharEncoder.ConvertFromBM3(result)

    End Function

    Public Function LogOff(pvtName As String, pairId As Integer, direction As Enums.ComDirection) As Integer
        LogOff = -3
        ' LogOff sends ForceBridgemateRefreshAsync. The logoff request itself is sent by
        ' LogOffBridgemate in the Timerstates region.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.ForceBridgemateRefreshAsync(pvtName, pairId.ToNullable(0), direction.ToNullable).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

#End Region

#Region "HandRecords"
    Public Function PutHandRecord(ip As IEnumerable(Of HandRecordModel), pairId As Integer) As Integer
        PutHandRecord = -3
        ' Uses the same pattern as the bulk PutBridgemate: a list-model wrapper, an unconverted
        ' pairId and a status from ConvertFromBM3.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleHandrecordsAsync(New HandRecordListModel(ip), pairId).Result
        PutHandRecord = CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetHandRecord(boardNr As Integer, pairId As Integer) As HandRecord()
        GetHandRecord = Nothing

        ' Both the board number and the pair id go through ToNullable(0) before hand records are
        ' read.
        Dim handRecords As HandRecordListModel = _bm3.GetHandRecordsAsync(boardNr.ToNullable(0), pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(handRecords)

    End Function

    ''' <summary>
    ''' Key-only overload: boardNr and pairId select the hand records that DeleteHandRecordAsync
    ''' removes.
    ''' </summary>
    Public Function PutHandRecord(boardNr As Integer, pairId As Integer) As Integer
        PutHandRecord = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteHandRecordAsync(boardNr.ToNullable(0), pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function
#End Region

#Region "BridgemateSettings"

    Public Function PutSetting(pvtName As String, pairId As Integer, direction As Enums.ComDirection, settings As Dictionary(Of String, String)) As Integer
        PutSetting = -3
        ' Unlike GetSetting and DeleteSetting, direction is passed as the enum itself rather than
        ' through ToNullable. The settings dictionary is forwarded unchanged.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutBridgemateSettingsAsync(pvtName, pairId.ToNullable(0), direction, settings).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetSetting(pvtName As String, settingName As String, pairId As Integer, direction As Enums.ComDirection) As BridgemateSettings()
        ' settingName is the last argument of GetBridgemateSettingsListAsync, although it is the
        ' second parameter of this method. Keep the client's order when editing the call.
        Dim listBridgemateSettingsModel As BridgemateSettingsListModel = _bm3.GetBridgemateSettingsListAsync(pvtName, pairId.ToNullable(0), direction.ToNullable, settingName).Result
        Return CharEncoder.ConvertToBCS(listBridgemateSettingsModel)
    End Function

    Public Function DeleteSetting(pvtName As String, pairId As Integer, direction As Enums.ComDirection) As Integer
        DeleteSetting = -3
        ' Removes settings for the same selection that PutSetting and GetSetting use: table name,
        ' pair id and direction.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteBridgemateSettingsAsync(pvtName, pairId.ToNullable(0), direction.ToNullable).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function
#End Region

#Region "Timerstates"
    Public Function LogOffBridgemate(pvtName As String, pairId As Integer, direction As Enums.ComDirection) As Integer
        LogOffBridgemate = -3
        ' Sends the logoff request for the selected Bridgemates. pairId and direction are
        ' converted to nullable filters, as in the other selection-based calls.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.LogoffBridgemateAsync(pvtName, pairId.ToNullable(0), direction.ToNullable).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function LogOn(pvtName As String, pairId As Integer, direction As Enums.ComDirection, login As Boolean) As Integer
        LogOn = -3
        ' LogOn sends a lock request rather than a logon request. The login flag is passed
        ' unchanged as the last argument of PutBridgemateLockAsync.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutBridgemateLockAsync(pvtName, pairId.ToNullable(0), direction.ToNullable, login).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function SetTimerState(tS As ComTimerState) As Integer
        SetTimerState = -3
        ' GetNetState converts the BCS timer state into the form SetTimerStateAsync takes. No
        ' table name or pair id is passed separately, so everything the request carries comes from
        ' tS.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.SetTimerStateAsync(tS.GetNetState()).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetTimerState(pvtName As String, pairId As Integer) As ComTimerState()
        GetTimerState = Nothing

        ' pairId is passed as a plain Integer, without the ToNullable(0) conversion that most
        ' other reads apply.
        Dim listTimerStateModel = _bm3.GetTimerStatesAsync(pvtName, pairId).Result
        Return CharEncoder.ConvertToBCS(listTimerStateModel)
    End Function

#End Region

#Region "TDCalls"
    Public Function GetTDCalls(pvtName As String, pairId As Integer) As ComTDCall()
        GetTDCalls = Nothing
        ' GetTDCalls has no Async suffix but is still read through Result, so this call blocks
        ' like the others.
        Dim tdCallList = _bm3.GetTDCalls(pvtName, pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(tdCallList)
    End Function
#End Region

#Region "Players"

    Public Function PutPlayer(ip As List(Of PlayerModel), pairId As Integer) As Integer
        PutPlayer = -3
        ' Takes a List(Of PlayerModel), as PutParticipation does, while the other bulk uploads
        ' accept any IEnumerable. pairId is sent unconverted.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultiplePlayersAsync(New PlayerListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    ''' <summary>
    ''' Get Players from BM3 database.
    ''' This gets called from BCS through bmGetPlayer.
    ''' </summary>
    ''' <param name="pvtName">The bridgeTable-name.</param>
    Public Function GetPlayer(pvtName As String) As Player()
        GetPlayer = Nothing
        ' Only the table name filters this read; the pair/team and table filters are sent as
        ' Nothing.
        Dim players = _bm3.GetPlayersAsync(pvtName, Nothing, Nothing).Result
        Return CharEncoder.ConvertToBCS(players)
    End Function

    ''' <summary>
    ''' Get Players from BM3 database.
    ''' This gets called from BCS NameFile gets loaded when a bridgetable is initiated (BCS-Solo).
    ''' </summary>
    Public Function GetPlayer(pairOrTeam As Integer, table As Integer) As Player()
        GetPlayer = Nothing
        ' Selects by pair or team number and by table, with an empty string for the table name.
        ' Both numbers are passed as they are, without ToNullable(0).
        Dim players = _bm3.GetPlayersAsync("", pairOrTeam, table).Result
        Return CharEncoder.ConvertToBCS(players)
    End Function

    Public Function DeletePlayer(pvtName As String) As Integer
        DeletePlayer = -3
        ' Deletes players by table name alone; there is no pair or board filter.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeletePlayersAsync(pvtName).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

#End Region

#Region "Teams"
    Public Function PutTeam(ip As IEnumerable(Of TeamModel), pairId As Integer) As Integer
        PutTeam = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleTeamsAsync(New TeamListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetTeam(number As Integer) As Team()
        GetTeam = Nothing
        ' Teams are read by number alone, and the number goes through ToNullable(0) like the other
        ' numeric filters.
        Dim model As TeamListModel = _bm3.GetTeamAsync(number.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

    ''' <summary>
    ''' Key-only overload: the team number selects the team that DeleteTeamAsync removes, so no
    ''' upload takes place.
    ''' </summary>
    Public Function PutTeam(number As Integer) As Integer
        PutTeam = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteTeamAsync(number.ToNullable(0)).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function
#End Region

#Region "TeamMembers"
    Public Function PutTeamMember(ip As IEnumerable(Of TeamMemberModel), pairId As Integer) As Integer
        PutTeamMember = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleTeamMembersAsync(New TeamMemberListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetTeamMember(teamNumber As Integer) As TeamMember()
        GetTeamMember = Nothing
        ' Reads the members of the given team, with the team number converted through
        ' ToNullable(0).
        Dim model As TeamMemberListModel = _bm3.GetTeamMemberAsync(teamNumber.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

    ''' <summary>
    ''' Key-only overload: deletes the members of the given team through DeleteTeamMembersAsync.
    ''' </summary>
    Public Function PutTeamMember(teamNumber As Integer) As Integer
        PutTeamMember = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteTeamMembersAsync(teamNumber.ToNullable(0)).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function
#End Region

#Region "Boards"

    Public Function PutBoard(ip As IEnumerable(Of BoardModel), pairId As Integer) As Integer
        PutBoard = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleBoardsAsync(New BoardListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetBoard(pvtName As String, boardNr As Integer, pairId As Integer) As Board()
        GetBoard = Nothing
        ' Boards are filtered by table name, board number and pair id, and each number goes
        ' through ToNullable(0).
        Dim model As BoardListModel = _bm3.GetBoardsAsync(pvtName, boardNr.ToNullable(0), pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

    Public Function DeleteBoard(ip As String, boardNr As Integer, pairId As Integer, deleteRelatedScores As Boolean, deleteRoundNr As Integer) As Integer
        DeleteBoard = -3
        ' The table name arrives in the parameter ip. The round number goes through ToNullable(0)
        ' like the board number and pair id, and deleteRelatedScores is forwarded unchanged.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteBoard(ip, boardNr.ToNullable(0), pairId.ToNullable(0), deleteRelatedScores, deleteRoundNr.ToNullable(0)).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

#End Region

#Region "Movements"
    Public Function PutMovement(ip As IEnumerable(Of MovementModel), pairId As Integer) As Integer
        PutMovement = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleMovementsAsync(New MovementListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetMovement(pvtName As String, lastRoundNr As Integer, pairId As Integer) As Movement()
        GetMovement = Nothing
        ' lastRoundNr and pairId both go through ToNullable(0) before the movements are read.
        Dim model As Models.MovementListModel = _bm3.GetMovementsAsync(pvtName, lastRoundNr.ToNullable(0), pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

    ''' <summary>
    ''' In BCS 2:
    ''' IF boardNr then remove one board from movement
    ''' Eles remove the whole movement
    ''' </summary>
    Public Function DeleteMovement(pvtName As String, boardNr As Integer, pairId As Integer, deleteRelatedScores As Boolean, roundNr As Integer) As Integer
        DeleteMovement = -3
        ' The request sent is DeleteRoundAsync, keyed by table name, pair id and roundNr. roundNr
        ' is passed without ToNullable(0).
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteRoundAsync(pvtName, pairId.ToNullable(0), roundNr, deleteRelatedScores).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    ''' <summary>
    ''' In BCS 3:
    ''' Remove one board from movement
    ''' </summary>
    Public Function PutMovement(pvtName As String, boardNr As Integer, pairId As Integer, deleteRelatedScores As Boolean, tableNr As Integer) As Integer
        PutMovement = -3
        ' The PutMovement overloads differ by their first parameter: a model sequence uploads, and
        ' a table name removes boardNr from the movement through DeleteMovementAsync. boardNr is
        ' passed without ToNullable(0).
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteMovementAsync(pvtName, pairId.ToNullable(0), boardNr, deleteRelatedScores).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function
#End Region

#Region "BoardResults"
    Public Function PutBoardResult(ip As IEnumerable(Of BoardResultModel), pairId As Integer) As Integer
        PutBoardResult = -3
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleBoardResultsAsync(New BoardResultListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    Public Function GetBoardResult(pvtName As String, boardNr As Integer, pairId As Integer, tableNr As Integer) As BoardResult()
        GetBoardResult = Nothing
        ' Reads with four filters: table name, board number, pair id and table number. Each number
        ' is converted through ToNullable(0).
        Dim model As BoardResultListModel = _bm3.GetBoardResultsAsync(pvtName, boardNr.ToNullable(0), pairId.ToNullable(0), tableNr.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

    ''' <summary>
    ''' in BCS 2:
    ''' if tableNr>0 then
    '''     IF boardNr>0 then
    '''         we remove all relevant scores resulting from the removal
    '''     IF movementDelete
    '''         we remove only the given board from the movement
    '''     ELSE
    '''         we remove a board from a given board result and its related scores.
    '''     end
    ''' ELSE
    '''     IF boardNr>0 then
    '''         we remove only given board from the movement 
    '''     ELSE
    '''         Program error!
    '''     END of boardNr
    ''' END of tableNR
    ''' 
    ''' In BCS 3:
    ''' if tableNr>0 then
    '''     IF boardNr>0 then
    '''         we remove all relevant scores resulting from the removal
    '''     IF movementDelete
    '''         we remove only the given board from the movement
    '''     ELSE
    '''         we remove a board from a given board result and its related scores.
    '''     end
    ''' Else
    '''     Program error!
    ''' End of tableNr check
    ''' </summary>
    Public Function DeleteBoardResult(pvtName As String, boardNr As Integer, pairId As Integer, roundNr As Integer, deleteRelatedScores As Boolean) As Integer
        DeleteBoardResult = -3
        ' The argument order changes here. The client takes pair id, round and then board, while
        ' this method takes the board before the pair id and the round. deleteRelatedScores is
        ' forwarded unchanged.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteBoardResultAsync(pvtName, pairId.ToNullable(0), roundNr.ToNullable(0), boardNr.ToNullable(0), deleteRelatedScores).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function


#End Region

#Region "BoardScores"

    Public Function GetBoardScore(pvtName As String, boardNr As Integer, pairId As Integer, tableNr As Integer) As BoardScore()
        GetBoardScore = Nothing
        ' Board scores are only read in this region, filtered the same way as board results.
        Dim model As BoardScoreListModel = _bm3.GetBoardScoresAsync(pvtName, boardNr.ToNullable(0), pairId.ToNullable(0), tableNr.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(model)
    End Function

#End Region

#Region "Participations"
    Public Function PutParticipation(ip As List(Of ParticipationModel), pairId As Integer) As Integer
        PutParticipation = -3
        ' Bulk participation upload: the List is wrapped in a ParticipationsListModel, and pairId
        ' is sent unconverted.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.PutMultipleParticipationsAsync(New ParticipationsListModel(ip), pairId).Result
        Return CharEncoder.ConvertFromBM3(result)

    End Function

    Public Function GetParticipation(pvtName As String, roundNr As Integer, pairId As Integer) As Participation()
        GetParticipation = Nothing
        ' Reads participations by table name, round and pair id, with both numbers converted
        ' through ToNullable(0).
        Dim participationListModel As ParticipationsListModel = _bm3.GetParticipationsAsync(pvtName, roundNr.ToNullable(0), pairId.ToNullable(0)).Result
        Return CharEncoder.ConvertToBCS(participationListModel)
    End Function

    Public Function DeleteParticipation(pvtName As String, boardNr As Integer, roundNr As Integer, pairId As Integer, direction As Enums.ComDirection, storeResult As Boolean, storeMoment As Enums.ComMoment, tableServerName As String) As Integer
        DeleteParticipation = -3
        ' The client takes table name, pair id, board, direction, storeResult, storeMoment and
        ' tableServerName, which differs from this method's parameter order. direction and
        ' storeMoment use ToNullable without a default argument.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteParticipationAsync(pvtName, pairId.ToNullable(0), boardNr.ToNullable(0), direction.ToNullable, storeResult, storeMoment.ToNullable, tableServerName).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

    ''' <summary>
    ''' This combined with many more parameters is called from BCS2 when the bridge table is reset 
    ''' </summary>
    Public Function DeleteParticipation(boardNr As Integer, storeResult As Boolean, tableServerName As String) As Integer
        DeleteParticipation = -3
        ' Only the board number, storeResult and tableServerName are set. The table name, pair id,
        ' direction and store moment are all sent as Nothing.
        Dim result As (communicationResult As CommunicationResult, httpResponse As String) = _bm3.DeleteParticipationAsync(Nothing, Nothing, boardNr.ToNullable(0), Nothing, storeResult, Nothing, tableServerName).Result
        Return CharEncoder.ConvertFromBM3(result)
    End Function

#End Region

End Class
