Imports BM3Infrastructure.Enums
Imports BellaLin.Bridgemate3.Infrastructure.Models

''' <summary>
''' The converters ComHostCommander uses for movements, board results and participations. The Com
''' enums keep the numbers of their B3I counterparts, so the enum fields are assigned by number.
''' </summary>
Partial Public Class ComCommunicator2

    ''' <summary>
    ''' The board numbers are not part of the model: PutBoard sends them. A seat given as 0 is
    ''' stored as no player.
    ''' </summary>
    Friend Shared Function ConvertMovement(movement As ComMovement2) As MovementModel
        Return New MovementModel(movement.SectionLetters, movement.TableNumber, movement.RoundNumber, movement.Moment) With {
            .PairNorthSouth = movement.NorthSouth, .PairEastWest = movement.EastWest,
            .North = movement.North, .East = movement.East, .South = movement.South, .West = movement.West,
            .TeamNS = movement.TeamsNS, .TeamEW = movement.TeamEW, .TeamOpponentSection = movement.TeamOpponentSection,
            .TeamOpponentTable = movement.TeamOpponentTable, .TeamOpponentRound = movement.TeamOpponentRound}
    End Function

    Friend Shared Function ConvertBoardResult(result As ComGetBoardResultResponse) As BoardResultModel
        Return New BoardResultModel(DateTime.Now.Ticks, BoardResultModel.NoDatabaseId, result.SectionLetterID, result.TableNumberID,
                                    result.RoundID, result.BoardID, result.ScoringSide, B3I_Source.BCS, result.PairSwitch) With {
            .PairPlayer = result.PairPlayer, .DeclarerDirection = result.DeclarerDirection, .Denomination = result.Denomination,
            .Level = result.Level, .Stake = result.Stake, .Tricks = result.Tricks, .LeadCardSuit = result.LeadCardSuit,
            .LeadCardRank = result.LeadCardRank, .Complete = result.Complete}
    End Function

    Friend Shared Function ConvertBoardResultResponse(result As BoardResultModel) As ComGetBoardResultResponse
        Return New ComGetBoardResultResponse With {
            .SectionLetterID = result.SectionLetterId, .TableNumberID = result.TableNumberId, .RoundID = result.RoundId,
            .BoardID = result.BoardId, .ScoringSide = result.ScoringSide, .PairPlayer = result.PairPlayer,
            .PairSwitch = result.PairSwitch, .DeclarerDirection = result.DeclarerDirection, .Denomination = result.Denomination,
            .Level = result.Level, .Stake = result.Stake, .Tricks = result.Tricks, .LeadCardSuit = result.LeadCardSuit,
            .LeadCardRank = result.LeadCardRank, .Complete = result.Complete}
    End Function

    ''' <summary>
    ''' Names and country code go along only when both includePlayerDetails and IncludePlayerDetails are set.
    ''' </summary>
    Friend Shared Function ConvertParticipation(participation As ComGetParticipationResponse, includePlayerDetails As Boolean) As ParticipationModel
        With participation
            Dim details = includePlayerDetails AndAlso .IncludePlayerDetails
            Return New ParticipationModel(.PlayerNumberID, .SectionLetterID, .TableNumberID, .RoundID, .Position, B3I_Source.BCS,
                                          .Moment, If(details, .FirstName, ""), If(details, .LastName, ""),
                                          If(details, .CountryCode, ""))
        End With
    End Function

    Friend Shared Function ConvertParticipationResponse(participation As ParticipationModel) As ComGetParticipationResponse
        Return New ComGetParticipationResponse(participation)
    End Function

End Class
