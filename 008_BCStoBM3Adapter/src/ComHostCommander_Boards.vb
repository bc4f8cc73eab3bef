' Exposes team, team member, board, movement, board result, board score, participation and
' event-queue operations as blocking methods over the _bm3 client. Each method logs its name and
' arguments through DebugLogger and wraps a single _bm3 call in a lambda. Writes and deletes hand
' that lambda to ExecuteAsync, reads hand it to GetAsync, and every method then waits on .Result.
' Put methods turn caller arrays into list models, either by object initializers or by
' ComCommunicator2 converters, and forward chunkSize unchanged. Get methods turn returned models
' back into Com types. No method here stores results, so any order of calls is accepted by this
' code itself.
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Framework.Net5

Partial Public Class ComHostCommander

#Region "Teams"

    ''' <summary>
    ''' The teams array is taken ByRef but only read, so the caller's reference is never replaced.
    ''' chunkSize goes to PutMultipleTeamsAsync untouched, so the meaning of the default 0 is
    ''' decided there.
    ''' </summary>
    Public Function PutTeam(ByRef teams() As ComTeam, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutTeam)}({NameOf(teams)}.Count:={teams.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' The Select is deferred: TeamModel objects are built only when the TeamListModel is filled
        ' from the query, and built again on each further enumeration.
        Dim teamModels = teams.Select(Function(team) New TeamModel With {.TeamId = team.TeamID, .TeamName = team.TeamName, .CountryCode = team.CountryCode})
        ' .Result blocks the calling thread until the task finishes. A faulted task surfaces here
        ' as an AggregateException wrapping the original error.
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleTeamsAsync(New TeamListModel(teamModels), chunkSize)).Result
    End Function

    Public Function GetTeam(Optional TeamID As Integer = 0) As ComTeam()
        DebugLogger.Debug($"{NameOf(GetTeam)}({NameOf(TeamID)}:={TeamID})")
        ' TeamID is passed through CatchNull(Of Integer) before GetTeamAsync sees it. The same
        ' wrapping is used for the optional integer filters of the other Get and Delete methods.
        Dim response = Me.GetAsync(Function() _bm3.GetTeamAsync(CatchNull(Of Integer)(TeamID))).Result
        ' Each returned model becomes one ComTeam through its constructor. ToArray runs the query
        ' at once, so callers receive a fixed array rather than a lazy sequence.
        Return response.Select(Function(team) New ComTeam(team)).ToArray()
    End Function

    Public Function DeleteTeam(Optional TeamID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteTeam)}({NameOf(TeamID)}:={TeamID})")
        Return Me.ExecuteAsync(Function() _bm3.DeleteTeamAsync(CatchNull(Of Integer)(TeamID))).Result
    End Function

#End Region

#Region "TeamMembers"

    Public Function PutTeamMember(ByRef teamMembers() As ComTeamMember, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutTeamMember)}({NameOf(teamMembers)}.Count:={teamMembers.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' Fields are copied one by one in the initializer. A property added to ComTeamMember or
        ' TeamMemberModel stays at its default on the wire unless it is also added here.
        Dim teamMemberModels = teamMembers.Select(Function(tm) New TeamMemberModel With {.TeamId = tm.TeamID, .PlayerId = tm.PlayerID, .FirstName = tm.FirstName, .LastName = tm.LastName, .CountryCode = tm.CountryCode, .Captain = tm.Captain})
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleTeamMembersAsync(New TeamMemberListModel(teamMemberModels), chunkSize)).Result
    End Function

    Public Function GetTeamMember(Optional TeamID As Integer = 0) As ComTeamMember()
        DebugLogger.Debug($"{NameOf(GetTeamMember)}({NameOf(TeamID)}:={TeamID})")
        Dim response = Me.GetAsync(Function() _bm3.GetTeamMemberAsync(CatchNull(Of Integer)(TeamID))).Result
        Return response.Select(Function(member) New ComTeamMember(member)).ToArray()
    End Function

    Public Function DeleteTeamMembers(Optional TeamID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteTeamMembers)}({NameOf(TeamID)}:={TeamID})")
        ' Only TeamID narrows this delete; no member-level filter is passed to
        ' DeleteTeamMembersAsync.
        Return Me.ExecuteAsync(Function() _bm3.DeleteTeamMembersAsync(CatchNull(Of Integer)(TeamID))).Result
    End Function

#End Region

#Region "Boards"

    Public Function PutBoard(ByRef boards() As ComBoardResponse, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBoard)}({NameOf(boards)}.Count:={boards.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' BoardModel takes its values positionally: section, table, round, then the board ID
        ' collection. Reordering the constructor arguments silently swaps them.
        Dim boardModels = boards.Select(Function(brd) New BoardModel(brd.SectionLetterID, brd.TableNumberID, brd.RoundID, brd.BoardIDs))
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleBoardsAsync(New BoardListModel(boardModels), chunkSize)).Result
    End Function

    Public Function GetBoard(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0) As ComBoardResponse
        DebugLogger.Debug($"{NameOf(GetBoard)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID})")
        ' SectionLetterID is passed as given, without CatchNull, while the table and round numbers
        ' are wrapped.
        Dim response = Me.GetAsync(Function() _bm3.GetBoardsAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID))).Result
        ' A fresh ComBoardResponse is returned even when nothing matches, so callers get an object
        ' with unset fields rather than Nothing.
        Dim returnBoard = New ComBoardResponse()
        If response.Any() Then
            ' Section, table and round come only from the first element. If the query returns
            ' elements from, say, rounds 1 and 2, the result reports round 1 while BoardIDs may
            ' span both.
            Dim firstBoard = response.First()
            returnBoard.SectionLetterID = firstBoard.SectionLetterId
            returnBoard.TableNumberID = firstBoard.TableNumberId
            returnBoard.RoundID = firstBoard.RoundId
            ' GetBoardNumbers gathers board numbers from the whole response, not just from the
            ' first element.
            returnBoard.BoardIDs = response.GetBoardNumbers()
        End If
        Return returnBoard
    End Function

    Public Function DeleteBoard(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0, Optional BoardID As Integer = 0, Optional SubSequentFlag As Boolean = False) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBoard)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID}, {NameOf(BoardID)}:={BoardID}, {NameOf(SubSequentFlag)}:={SubSequentFlag})")
        ' The client call takes SubSequentFlag before BoardID, the reverse of this method's own
        ' parameter order. Keep the two in step when editing either signature.
        Return Me.ExecuteAsync(Function() _bm3.DeleteBoard(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID), SubSequentFlag, CatchNull(Of Integer)(BoardID))).Result
    End Function

#End Region

#Region "Movement"

    Public Function PutMovement(ByRef movements() As ComMovement2, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutMovement)}({NameOf(movements)}.Count:={movements.Length}, {NameOf(chunkSize)}:={chunkSize})")
        ' ConvertMovement is passed as a method group, so each element is converted by
        ' ComCommunicator2 only when the sequence is enumerated.
        Dim movementModels = movements.Select(AddressOf ComCommunicator2.ConvertMovement)
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleMovementsAsync(New MovementListModel(movementModels), chunkSize)).Result
    End Function

    Public Function GetMovement(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0) As ComMovement2()
        DebugLogger.Debug($"{NameOf(GetMovement)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID})")
        Dim response = Me.GetAsync(Function() _bm3.GetMovementsAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID))).Result
        ' Each ComMovement2 receives its own new empty List(Of Integer), so no list instance is
        ' shared between results.
        Return response.Select(Function(mov) New ComMovement2(mov, New List(Of Integer))).ToArray()
    End Function

    ''' <summary>
    ''' This sends exactly the same DeleteMovementAsync call as DeleteMovement, so the two methods
    ''' cannot diverge unless edited separately.
    ''' </summary>
    Public Function DeleteRound(RoundID As Integer, Optional SubsequentDelete As Boolean = True, Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteRound)}({NameOf(RoundID)}:={RoundID}, {NameOf(SubsequentDelete)}:={SubsequentDelete}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID})")
        Return Me.ExecuteAsync(Function() _bm3.DeleteMovementAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), RoundID, SubsequentDelete)).Result
    End Function

    ''' <summary>
    ''' Unlike DeleteBoard, where the subsequent flag defaults to False, SubsequentDelete defaults
    ''' to True here. A plain DeleteMovement(3) therefore passes round 3 with the flag set.
    ''' </summary>
    Public Function DeleteMovement(RoundID As Integer, Optional SubsequentDelete As Boolean = True, Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteMovement)}({NameOf(RoundID)}:={RoundID}, {NameOf(SubsequentDelete)}:={SubsequentDelete}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID})")
        ' RoundID is required and is passed raw, not through CatchNull like TableNumberID.
        Return Me.ExecuteAsync(Function() _bm3.DeleteMovementAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), RoundID, SubsequentDelete)).Result
    End Function

#End Region

#Region "BoardResult"

    Public Function PutBoardResult(ByRef boardResults() As ComGetBoardResultResponse, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBoardResult)}({NameOf(boardResults)}.Count:={boardResults.Length}, {NameOf(chunkSize)}:={chunkSize})")
        Dim boardResultModels = boardResults.Select(AddressOf ComCommunicator2.ConvertBoardResult)
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleBoardResultsAsync(New BoardResultListModel(boardResultModels), chunkSize)).Result
    End Function

    Public Function GetBoardResult(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0, Optional BoardID As Integer = 0) As ComGetBoardResultResponse()
        DebugLogger.Debug($"{NameOf(GetBoardResult)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID}, {NameOf(BoardID)}:={BoardID})")
        Dim response = Me.GetAsync(Function() _bm3.GetBoardResultsAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID), CatchNull(Of Integer)(BoardID))).Result
        ' The whole response-to-Com conversion lives in
        ' ComCommunicator2.ConvertBoardResultResponse.
        Return response.Select(AddressOf ComCommunicator2.ConvertBoardResultResponse).ToArray()
    End Function

    Public Function DeleteBoardResult(Subsequent As Boolean, Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0, Optional BoardID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBoardResult)}({NameOf(Subsequent)}:={Subsequent}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID}, {NameOf(BoardID)}:={BoardID})")
        ' Subsequent is the first parameter of this method but the last argument of
        ' DeleteBoardResultAsync.
        Return Me.ExecuteAsync(Function() _bm3.DeleteBoardResultAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID), CatchNull(Of Integer)(BoardID), Subsequent)).Result
    End Function

#End Region

#Region "BoardScore"

    Public Function GetBoardScore(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0, Optional BoardID As Integer = 0) As ComGetBoardScoreResponse()
        DebugLogger.Debug($"{NameOf(GetBoardScore)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID}, {NameOf(BoardID)}:={BoardID})")
        Dim response = Me.GetAsync(Function() _bm3.GetBoardScoresAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID), CatchNull(Of Integer)(BoardID))).Result
        ' The score is copied property by property. A new field on the score model is dropped from
        ' the Com result unless it is added to this initializer.
        Return response.Select(Function(score) New ComGetBoardScoreResponse() With {.SectionLetterId = score.SectionLetterId, .TableNumberId = score.TableNumberId, .RoundId = score.RoundId, .BoardId = score.BoardId, .ScoringSide = score.ScoringSide, .PairSwitch = score.PairSwitch, .ScoreValue = score.ScoreValue, .Complete = score.Complete}).ToArray()
    End Function

#End Region

#Region "Participations"

    Public Function PutParticipation(ByRef participations() As ComGetParticipationResponse, Optional includePlayerDetails As Boolean = False, Optional chunkSize As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutParticipation)}({NameOf(participations)}.Count:={participations.Length}, {NameOf(includePlayerDetails)}:={includePlayerDetails}, {NameOf(chunkSize)}:={chunkSize})")
        ' ToList runs ConvertParticipation for every element here, before ExecuteAsync is entered.
        ' Any conversion exception is therefore thrown outside ExecuteAsync, unlike in the other
        ' Put methods, where the Select is evaluated only inside the lambda.
        Dim participationModels = participations.Select(Function(p) ComCommunicator2.ConvertParticipation(p, includePlayerDetails)).ToList()
        Return Me.ExecuteAsync(Function() _bm3.PutMultipleParticipationsAsync(New ParticipationsListModel(participationModels), chunkSize)).Result
    End Function

    Public Function GetParticipation(Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0) As ComGetParticipationResponse()
        DebugLogger.Debug($"{NameOf(GetParticipation)}({NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID})")
        Dim response = Me.GetAsync(Function() _bm3.GetParticipationsAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID))).Result
        Return response.Select(AddressOf ComCommunicator2.ConvertParticipationResponse).ToArray()
    End Function

    Public Function DeleteParticipation(DeleteSubsequent As Boolean, Optional SectionLetterID As String = "", Optional TableNumberID As Integer = 0, Optional RoundID As Integer = 0, Optional Position As Enums.ComDirection = Enums.ComDirection.NotSetOrDefault, Optional Moment As Enums.ComMoment = Enums.ComMoment.NotSet, Optional PlayerNumber As String = "") As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteParticipation)}({NameOf(DeleteSubsequent)}:={DeleteSubsequent}, {NameOf(SectionLetterID)}:='{SectionLetterID}', {NameOf(TableNumberID)}:={TableNumberID}, {NameOf(RoundID)}:={RoundID}, {NameOf(Position)}:={Position}, {NameOf(Moment)}:={Moment}, {NameOf(PlayerNumber)}:='{PlayerNumber}')")
        ' Position and Moment reach the client through ToNullable, and their defaults are the enum
        ' values NotSetOrDefault and NotSet.
        Return Me.ExecuteAsync(Function() _bm3.DeleteParticipationAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID), CatchNull(Of Integer)(RoundID), Position.ToNullable(), DeleteSubsequent, Moment.ToNullable(), PlayerNumber)).Result
    End Function

    ''' <summary>
    ''' A call with a Boolean and one String positionally fits both overloads, because the second
    ''' parameter is SectionLetterID in the overload above and playerNumber here. Naming
    ''' SectionLetterID:= matches only the one above.
    ''' </summary>
    Public Function DeleteParticipation(deleteSubsequent As Boolean, playerNumber As String, Optional roundID As Integer = 0) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteParticipation)}({NameOf(deleteSubsequent)}:={deleteSubsequent}, {NameOf(playerNumber)}:='{playerNumber}', {NameOf(roundID)}:={roundID})")
        ' Section, table, position and moment are sent as Nothing, so only the round, the player
        ' number and the subsequent flag narrow the delete.
        Return Me.ExecuteAsync(Function() _bm3.DeleteParticipationAsync(Nothing, Nothing, CatchNull(Of Integer)(roundID), Nothing, deleteSubsequent, Nothing, playerNumber)).Result
    End Function

#End Region

#Region "EventQueueItem"

    Public Function PollNewEventData(Optional FirstID As Integer = 0) As ComEventQueueItem2()
        DebugLogger.Debug($"{NameOf(PollNewEventData)}({NameOf(FirstID)}:={FirstID})")
        ' FirstID is wrapped by CatchNull, and each queue item is mapped through
        ' ConvertEventQueItem.
        Dim response = Me.GetAsync(Function() _bm3.PollNewEventDataAsync(CatchNull(Of Integer)(FirstID))).Result
        Return response.Select(Function(item) ComCommunicator2.ConvertEventQueItem(item)).ToArray()
    End Function

    Public Function AckEventData(LastAckedID As Integer) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(AckEventData)}({NameOf(LastAckedID)}:={LastAckedID})")
        ' LastAckedID goes to AckNewEventDataAsync raw. Nothing here records which IDs were
        ' polled, so the caller must carry the ID from PollNewEventData to this call.
        Return Me.ExecuteAsync(Function() _bm3.AckNewEventDataAsync(LastAckedID)).Result
    End Function
#End Region

End Class
