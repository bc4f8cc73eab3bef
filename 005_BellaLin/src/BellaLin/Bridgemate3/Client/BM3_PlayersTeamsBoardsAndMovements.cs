/*
 * Wraps the Bridgemate player, team, team-member, board and movement commands as async request and
 * reply calls on the shared BM3 client. Each method builds a typed payload with
 * _builder.CreateEmptyPayload and a command code, fills its Data, and sends it with
 * SendAndReceive. The second byte of the reply holds the response command code. Put and delete
 * calls pass the raw reply to HandleScalarCommandResponse, which returns a result and an error
 * message. Get calls compare that byte with the expected response code, Rebuild the typed response
 * and copy its records into a list model, or return an empty list if the code does not match. Bulk
 * puts go through PutMultiple with a per-record factory and a chunk size.
 */
#nullable enable
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Threading.Tasks;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

// ReSharper disable InconsistentNaming

namespace BellaLin.Bridgemate3.Client
{
	public partial class BM3
	{
		#region Player

		/// <summary>
		/// Sends one player as a single PutPlayerRequest. The body comes from
		/// CreatePutPlayerRequest, the same factory PutMultiplePlayersAsync hands to PutMultiple,
		/// so single and bulk puts encode a player the same way.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutPlayerAsync(string playerId, string firstName, string lastName, string countryCode)
		{
			var toSend = _builder.CreateEmptyPayload<PutPlayerRequest>(CommandCode.PutPlayerRequest);
			var data = PutPlayerRequest.CreatePutPlayerRequest(playerId, firstName, lastName, countryCode);
			toSend.Data=data;
			var response = await SendAndReceive<PutPlayerRequest>(toSend, nameof(PutPlayerAsync)).ConfigureAwait(false);
			// The second argument names the request and the last names the calling method; every
			// scalar call in this class passes null as the third argument.
			return HandleScalarCommandResponse(response, nameof(PutPlayerRequest), null, nameof(PutPlayerAsync));
		}

		/// <summary>
		/// Unpacks the model's PlayerNumberId, names and country code into the field-based
		/// overload, so both overloads send identical requests.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutPlayerAsync(PlayerModel player)
			=> await PutPlayerAsync(player.PlayerNumberId, player.FirstName, player.LastName, player.CountryCode);

		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultiplePlayersAsync(PlayerListModel players, int chunkSize = MaxRecordsForPutMultiple)
		{
			NameLogger.Debug($"Put {players.Count} players in chuncks of size {chunkSize}.");
			// Splits the players into chunks of chunkSize, which defaults to
			// MaxRecordsForPutMultiple, and builds each record with CreatePutPlayerRequest; this
			// is the only PutMultiple call in the class whose seventh argument is true.
			return await PutMultiple<PlayerModel, PutPlayerRequest>(players, CommandCode.PutPlayerRequest, nameof(PutPlayerRequest), PutPlayerRequest.CreatePutPlayerRequest, chunkSize, false, true, null, nameof(PutMultiplePlayersAsync)).ConfigureAwait(false);
		}

		/// <summary>
		/// returns a list (empty of nor found) of players matching the playerId.
		/// When the playerId is empty or null, all players will be returned.
		/// </summary>
		public async Task<PlayerListModel> GetPlayersAsync(string playerId, int? singlePageNumber = null, int? customPageSize = null)
		{
			DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetPlayersAsync)}({nameof(playerId)}: {playerId}, {nameof(singlePageNumber)}: {singlePageNumber}), {nameof(customPageSize)}: {customPageSize}");
			try
			{
				// The page size defaults to the same limit used for bulk puts. It sets both the
				// Offset step and the MaxNumberOfPlayers cap of each paged request.
				var pageSize = customPageSize??MaxRecordsForPutMultiple;
				// Stays 0 when looking up one player, so the loop below sends one request only if
				// singlePageNumber is null or 0. A larger singlePageNumber combined with a
				// playerId starts the loop past its end and returns an empty list.
				var maxPageNumber = 0;
				IncludedParameters includedParameters;
				var findSpecificPlayer = false;
				// A non-blank playerId asks only for that player by flagging PlayerNumberId; a
				// blank or null one pages through the whole store.
				if (!string.IsNullOrWhiteSpace(playerId))
				{
					includedParameters = IncludedParameters.PlayerNumberId;
					findSpecificPlayer = true;
				}
				else
				{
					// The page count comes from a separate total query, so listing all players
					// costs one extra round trip. A failed total gives 0 and still one page.
					// Example: 250 players with a page size of 100 gives 250 / 100 = 2, so pages
					// 0, 1 and 2 are requested; a given singlePageNumber replaces that bound.
					var totalNumberOfPlayers = await GetTotalNumberOfPlayersAsync();
					// if singlePageNumber is specified, only get that page
					maxPageNumber  = singlePageNumber ?? totalNumberOfPlayers / pageSize;
					// A full listing flags the names and country code, while a single-player
					// lookup flags only the id.
					includedParameters = IncludedParameters.FirstName | IncludedParameters.LastName | IncludedParameters.CountryCode;
				}

				// Gathers the players of every page in request order. The loop runs inclusively
				// from singlePageNumber, or 0, through maxPageNumber, so a given singlePageNumber
				// yields exactly one request.
				var allPlayers = new PlayerListModel();
				// if singlePageNumber is specified, only get that page, otherwise start at the beginning
				for (var pageNumber = singlePageNumber??0; pageNumber <= maxPageNumber; pageNumber++)
				{
					var toSend = _builder.CreateEmptyPayload<GetPlayerRequest>(CommandCode.GetPlayerRequest);
					toSend.Data.ParameterFlags = (byte)includedParameters;
					toSend.Data.PlayerId       = playerId;
					// Offset counts records, not pages: page 2 with a size of 100 starts at record
					// 200.
					toSend.Data.Offset         = (uint)(pageNumber*pageSize);
					// A single-player lookup sends no count limit, while a paged listing caps each
					// reply at pageSize.
					toSend.Data.MaxNumberOfPlayers = findSpecificPlayer?null:(uint)pageSize;
					var response   = await SendAndReceive<GetPlayerRequest>(toSend, nameof(GetPlayersAsync)).ConfigureAwait(false);
					// A null reply throws, and the catch below turns that into an empty list,
					// discarding any pages already gathered.
					if (response is null) throw new ArgumentNullException("Response is null");
					// A NACK is rebuilt only so that its error text can be logged.
					if (response[1] == CommandCode.NackResponse)
					{
						var nack = Rebuild<NackResponse>(response, nameof(GetPlayersAsync));
						CompositeErrorLogger.Error($"{nameof(BM3)}.{nameof(GetPlayersAsync)}: {nack.Data.ErrorMessage}");
					}

					// Any reply other than GetPlayerResponse, including a NACK, stops paging but
					// keeps the players collected from earlier pages.
					if (response[1] != CommandCode.GetPlayerResponse) break;
					var inbound       = Rebuild<GetPlayerResponse>(response, nameof(GetPlayersAsync));
					var retrievedPlayersList = new PlayerListModel();
					var numberOfPlayersInList = inbound.Data.NumberOfPlayers;
					// Copies the players in the order of the reply's PlayerList; each page's list
					// is then appended after the previous pages.
					foreach (var player in inbound.Data.PlayerList) retrievedPlayersList.Add(player);
					allPlayers.AddRange(retrievedPlayersList);
				}
				return allPlayers;
			}
			catch (Exception ex)
			{
				// Every exception is logged and reported as an empty list, including one from the
				// total count or the null-reply check above. Callers therefore cannot tell a
				// failure from an empty store.
				CompositeErrorLogger.Error(ex);
				return new PlayerListModel();
			}
		}

		/// <summary>
		/// Removes the player with the id <param name="playerId"></param> from the stored players.
		/// When the playerId is empty, all players are deleted.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> DeletePlayersAsync(string playerId="")
		{
			DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeletePlayersAsync)}({nameof(playerId)}: {playerId})");
			// Logs the same call text to a second logger as well as the debug logger.
			NameLogger.Debug($"{nameof(BM3)}.{nameof(DeletePlayersAsync)}({nameof(playerId)}: {playerId})");
			var toSend = _builder.CreateEmptyPayload<DeletePlayerRequest>(CommandCode.DeletePlayerRequest);
			// A blank playerId sends no parameter flags, which per the summary deletes every
			// player. PlayerId is copied either way, so the flags, not the string, set the scope.
			toSend.Data.ParameterFlags = (byte)(string.IsNullOrWhiteSpace(playerId) ? IncludedParameters.None : IncludedParameters.PlayerNumberId);
			toSend.Data.PlayerId = playerId;
			var response = await SendAndReceive<DeletePlayerRequest>(toSend, nameof(DeletePlayersAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(DeletePlayerRequest), null, nameof(DeletePlayersAsync));
		}

		/// <summary>
		/// Returns the total number of players stored in the Bridgemate
		/// </summary>
		public async Task<int> GetTotalNumberOfPlayersAsync()
		{
			// Returns 0 whenever the reply code is not GetTotalNumberOfPlayersResponse, so a
			// rejected query looks like an empty store. GetPlayersAsync turns that 0 into a single
			// page request.
			var toSend = _builder.CreateEmptyPayload<GetTotalNumberOfPlayersRequest>(CommandCode.GetTotalNumberOfPlayersRequest);
			var response = await SendAndReceive<GetTotalNumberOfPlayersRequest>(toSend, nameof(GetTotalNumberOfPlayersAsync)).ConfigureAwait(false);
			if (response[1] == CommandCode.GetTotalNumberOfPlayersResponse)
			{
				var inbound = Rebuild<GetTotalNumberOfPlayersResponse>(response, nameof(GetTotalNumberOfPlayersAsync));
				return inbound.Data.TotalNumberOfPlayers;
			}

			return 0;
		}

		#endregion Player

		#region Team

		/// <summary>
		/// Builds the body with PutTeamRequest.Create, the same factory the bulk team put uses.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutTeamAsync(int teamId, string teamName, string countryCode)
		{
			var toSend = _builder.CreateEmptyPayload<PutTeamRequest>(CommandCode.PutTeamRequest);
			toSend.Data = PutTeamRequest.Create(teamId, teamName, countryCode);
			var response = await SendAndReceive<PutTeamRequest>(toSend, nameof(PutTeamAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(PutTeamRequest), null, nameof(PutTeamAsync));
		}

		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultipleTeamsAsync(TeamListModel teams, int chunkSize = MaxRecordsForPutMultiple)
		{
			// Chunks the teams through PutMultiple, using PutTeamRequest.Create as the per-record
			// factory.
			return await PutMultiple<TeamModel, PutTeamRequest>(teams, CommandCode.PutTeamRequest, nameof(PutTeamRequest), PutTeamRequest.Create, chunkSize, false, false, null, nameof(PutMultipleTeamsAsync));
		}

		public async Task<TeamListModel> GetTeamAsync(int? teamId)
		{
			var toSend = _builder.CreateEmptyPayload<GetTeamRequest>(CommandCode.GetTeamRequest);
			// A null teamId sends no flags, and TeamId becomes a placeholder 0 that no flag marks.
			// With a value, the TeamId flag marks the field as set.
			toSend.Data.ParameterFlags = (byte)(teamId is null ? IncludedParameters.None : IncludedParameters.TeamId);
			toSend.Data.TeamId = teamId??0;

			var response = await SendAndReceive<GetTeamRequest>(toSend, nameof(GetTeamAsync)).ConfigureAwait(false);
			// Only a GetTeamResponse is rebuilt. A NACK or any other code falls through to an
			// empty list without logging.
			if(response[1]==CommandCode.GetTeamResponse)
			{
				var inbound = Rebuild<GetTeamResponse>(response, nameof(GetTeamAsync));
				var        teamsList         = new TeamListModel();
				var        numberOfTeamsInList = inbound.Data.NumberOfTeams;
				foreach(var team in inbound.Data.TeamList) teamsList.Add(team);
				return teamsList;
			}

			return new TeamListModel();
		}

		public async Task<(CommunicationResult communicationResult, string errorMessage)> DeleteTeamAsync(int? teamId)
		{
			var toSend = _builder.CreateEmptyPayload<DeleteTeamRequest>(CommandCode.DeleteTeamRequest);
			toSend.Data.ParameterFlags = (byte)(teamId is null ? IncludedParameters.None : IncludedParameters.TeamId);
			toSend.Data.TeamId = teamId??0;
			var response = await SendAndReceive<DeleteTeamRequest>(toSend, nameof(DeleteTeamAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(DeleteTeamRequest), null, nameof(DeleteTeamAsync));
		}

		#endregion Team

		#region TeamMember

		/// <summary>
		/// Captain stays nullable and goes with the names and country code into
		/// PutTeamMemberRequest.Create, so each member record carries its own name fields next to
		/// the team and player ids.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutTeamMember(int teamId, string playerId, string firstName, string lastName, string countryCode, bool? captain)
		{
			var toSend = _builder.CreateEmptyPayload<PutTeamMemberRequest>(CommandCode.PutTeamMemberRequest);
			toSend.Data = PutTeamMemberRequest.Create(teamId, playerId, firstName, lastName, countryCode, captain);
			var response = await SendAndReceive<PutTeamMemberRequest>(toSend, nameof(PutTeamMember)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(PutTeamMemberRequest), null, nameof(PutTeamMember));
		}

		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultipleTeamMembersAsync(TeamMemberListModel teamMembers, int chunkSize = MaxRecordsForPutMultiple)
		{
			// Chunks the team members through PutMultiple, using PutTeamMemberRequest.Create as
			// the per-record factory.
			return await PutMultiple<TeamMemberModel, PutTeamMemberRequest>(teamMembers, CommandCode.PutTeamMemberRequest, nameof(PutTeamMemberRequest), PutTeamMemberRequest.Create, chunkSize, false, false, null, nameof(PutMultipleTeamMembersAsync));
		}

		public async Task<TeamMemberListModel> GetTeamMemberAsync(int? teamId)
		{
			var toSend = _builder.CreateEmptyPayload<GetTeamMemberRequest>(CommandCode.GetTeamMemberRequest);
			// Follows GetTeamAsync: a null teamId leaves the flags at None and sends 0 as the
			// unmarked TeamId.
			toSend.Data.ParameterFlags = (byte)(teamId is null ? IncludedParameters.None : IncludedParameters.TeamId);
			toSend.Data.TeamId=teamId??0;
			var response = await SendAndReceive<GetTeamMemberRequest>(toSend, nameof(GetTeamMemberAsync)).ConfigureAwait(false);
			// Any reply code other than GetTeamMemberResponse returns an empty list.
			if(response[1]==CommandCode.GetTeamMemberResponse)
			{
				var inbound               = Rebuild<GetTeamMemberResponse>(response, nameof(GetTeamMemberAsync));
				var teamMembersList                = new TeamMemberListModel();
				var numberOfTeamMembersInList = inbound.Data.NumberOfTeamMembers;
				foreach(var teamMember in inbound.Data.TeamMemberList) teamMembersList.Add(teamMember);
				return teamMembersList;
			}

			return new TeamMemberListModel();
		}

		public async Task<(CommunicationResult communicationResult, string errorMessage)> DeleteTeamMembersAsync(int? teamId)
		{
			// Sends the DeleteTeamMemberRequest code with a DeleteTeamMembersRequest body. A null
			// teamId sends no flags, the same unfiltered form the other team calls use.
			var toSend = _builder.CreateEmptyPayload<DeleteTeamMembersRequest>(CommandCode.DeleteTeamMemberRequest);
			toSend.Data.ParameterFlags = (byte)(teamId is null ? IncludedParameters.None : IncludedParameters.TeamId);
			toSend.Data.TeamId = teamId??0;
			var response = await SendAndReceive<DeleteTeamMembersRequest>(toSend, nameof(DeleteTeamMembersAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(DeleteTeamMembersRequest), null, nameof(DeleteTeamMembersAsync));
		}

		#endregion TeamMember

		#region Board

		/// <summary>
		/// Adds or updates a set of boards to the Bridgemate with optional chunking.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultipleBoardsAsync(BoardListModel boards, int chunkSize = MaxRecordsForPutMultiple)
		{
			// Chunks the boards through PutMultiple, using PutBoardRequest.Create as the
			// per-record factory.
			return await PutMultiple<BoardModel, PutBoardRequest>(boards, CommandCode.PutBoardRequest, nameof(PutBoardRequest), PutBoardRequest.Create, chunkSize, false, false, null, nameof(PutMultipleBoardsAsync));
		}

		/// <returns>success or rejection of the command</returns>
		/// Adds or updates a board to the Bridgemate
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutBoardAsync(string sectionLetterId, int tableNumberId, int roundId, List<int> boardNumbers)
		{
			var toSend     = _builder.CreateEmptyPayload<PutBoardRequest>(CommandCode.PutBoardRequest);
			// One board record ties a section, table and round to a list of board numbers, passed
			// unchanged to PutBoardRequest.Create.
			toSend.Data    = PutBoardRequest.Create(sectionLetterId, tableNumberId, roundId, boardNumbers);
			var response   = await SendAndReceive<PutBoardRequest>(toSend, nameof(PutBoardAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(PutBoardRequest), null, nameof(PutBoardAsync));
		}

		/// <returns>success or rejection of the command</returns>
		/// Adds or updates a board to the Bridgemate with a boardModel
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutBoardAsync(BoardModel boardModel) => await PutBoardAsync(boardModel.SectionLetterId, boardModel.TableNumberId, boardModel.RoundId, boardModel.BoardIds);

		/// <summary>
		/// Retrieves a list of boards from the Bridgemate based on the specified parameters.
		/// </summary>
		public async Task<BoardListModel> GetBoardsAsync(string sectionLetterId, int? tableNumberId, int? roundId)
		{
			var toSend     = _builder.CreateEmptyPayload<GetBoardRequest>(CommandCode.GetBoardRequest);
			// An empty section letter becomes null before DetermineIncludedParameters, so "" and
			// null both leave the section unflagged. The raw sectionLetterId is still copied into
			// the request.
			var includedParameters = DetermineIncludedParameters(string.IsNullOrEmpty(sectionLetterId)?null:sectionLetterId, tableNumberId, roundId);
			toSend.Data.ParameterFlags    = (byte)includedParameters;
			toSend.Data.SectionLetterId   = sectionLetterId;
			// A missing table or round is sent as 0, and only the flags mark which of the two was
			// given.
			toSend.Data.TableNumberId     = tableNumberId??0;
			toSend.Data.RoundId           = roundId??0;
			var response   = await SendAndReceive<GetBoardRequest>(toSend, nameof(GetBoardsAsync)).ConfigureAwait(false);
			// Any other reply code returns an empty board list without logging.
			if(response[1]==CommandCode.GetBoardResponse)
			{
				var inbound          = Rebuild<GetBoardResponse>(response, nameof(GetBoardsAsync));
				var boardsList       = new BoardListModel();
				var numberOfInRecord = inbound.Data.NumberOfRecords;
				foreach(var board in inbound.Data.BoardList) boardsList.Add(board);
				return boardsList;
			}

			return new BoardListModel();
		}

		/// <summary>
		/// Deletes a specific board or all boards stored in the Bridgemate, depending on the parameters passed.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> DeleteBoard(string sectionLetterId, int? tableNumberId, int? roundId, bool? subsequentBoardsFlag, int? boardId)
		{
			var toSend                = _builder.CreateEmptyPayload<DeleteBoardRequest>(CommandCode.DeleteBoardRequest);
			// The flags cover only section, table and round. boardId and the subsequent flag are
			// sent without appearing in the computed flags.
			var includedParameters = DetermineIncludedParameters(string.IsNullOrEmpty(sectionLetterId)?null:sectionLetterId, tableNumberId, roundId);
			toSend.Data.ParameterFlags = (byte)includedParameters;
			toSend.Data.SectionLetterId    = sectionLetterId;
			// Unlike GetBoardsAsync, table and round stay nullable here instead of being replaced
			// by 0.
			toSend.Data.TableNumberId      = tableNumberId;
			toSend.Data.RoundId            = roundId;
			// A missing subsequentBoardsFlag is sent as false.
			toSend.Data.SubsequentFlag     = subsequentBoardsFlag ?? false;
			toSend.Data.BoardId            = boardId;
			var response              = await SendAndReceive<DeleteBoardRequest>(toSend, nameof(DeleteBoard)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, nameof(DeleteBoardRequest), null, nameof(DeleteBoard));
		}

		#endregion Board

		#region Movement

		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultipleMovementsAsync(MovementListModel movements, int chunkSize = MaxRecordsForPutMultiple)
		{
			// Bulk movements use the PutMovementsRequest command code and are named by the literal
			// "PutMovementsRequest".
			return await PutMultiple<MovementModel, PutMovementRequest>(movements, CommandCode.PutMovementsRequest, "PutMovementsRequest", PutMovementRequest.Create, chunkSize, false, false, null, nameof(PutMultipleMovementsAsync));
		}

		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMovementAsync(string sectionLetterId, int tableNumberId, int roundId, B3I_Moment moment,
			int pairNorthSouth, int pairEastWest, int? north, int? south, int? east, int? west, int teamNS, int teamEW, string teamOpponentSection, int teamOpponentTable, int teamOpponentRound)
		{
			var toSend                              = _builder.CreateEmptyPayload<PutMovementRequest>(CommandCode.PutMovementRequest);
			// The body packs the seat players, pair numbers, team numbers and the opposing team's
			// section, table and round into one record for the given section, table, round and
			// moment.
			toSend.Data                             = PutMovementRequest.Create(sectionLetterId, tableNumberId, roundId, moment, pairNorthSouth, pairEastWest, north, east, south, west, teamNS, teamEW, teamOpponentSection, teamOpponentTable, teamOpponentRound);
			var response                            = await SendAndReceive<PutMovementRequest>(toSend, nameof(PutMovementAsync)).ConfigureAwait(false);
			return HandleScalarCommandResponse(response, "PutMovementsRequest", null, nameof(PutMovementAsync));
		}

		/// <summary>
		/// TeamOpponentTable and TeamOpponentRound go through ToInteger with 0 as its argument,
		/// because the field-based overload takes plain ints.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage)> PutMovementAsync(MovementModel movementModel)
			=> await PutMovementAsync(movementModel.SectionLetterId, movementModel.TableNumberId, movementModel.RoundId, movementModel.Moment, movementModel.PairNorthSouth, movementModel.PairEastWest, movementModel.North, movementModel.South, movementModel.East, movementModel.West, movementModel.TeamNS, movementModel.TeamEW, movementModel.TeamOpponentSection, movementModel.TeamOpponentTable.ToInteger(0), movementModel.TeamOpponentRound.ToInteger(0));

		public async Task<MovementListModel> GetMovementsAsync(string sectionLetterId, int? tableNumberId, int? roundId)
		{
			DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetMovementsAsync)}({nameof(sectionLetterId)}: {sectionLetterId}, {nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId})");
			// As in GetBoardsAsync, an empty section letter counts as absent when the flags are
			// chosen, and a missing table or round is sent as 0.
			var includedParameters = DetermineIncludedParameters(string.IsNullOrEmpty(sectionLetterId)?null:sectionLetterId, tableNumberId, roundId);
			var toSend            = _builder.CreateEmptyPayload<GetMovementRequest>(CommandCode.GetMovementRequest);
			toSend.Data.ParameterFlags = (byte)includedParameters;
			toSend.Data.SectionLetterId    = sectionLetterId;
			toSend.Data.TableNumberId      = tableNumberId??0;
			toSend.Data.RoundId            = roundId??0;
			var response          = await SendAndReceive<GetMovementRequest>(toSend, nameof(GetMovementsAsync)).ConfigureAwait(false);
			// The list exists before the reply code is checked, so any reply other than
			// GetMovementResponse returns it empty.
			var movements         = new MovementListModel();
			if(response[1]==CommandCode.GetMovementResponse)
			{
				var inbound         = Rebuild<GetMovementResponse>(response, nameof(GetMovementsAsync));
				var numberOfMovements = inbound.Data.NumberOfMovements;
				foreach(var movementModel in inbound.Data.MovementResponseList) movements.Add(movementModel);
			}

			return movements;
		}

		#endregion Movement
	}
}
