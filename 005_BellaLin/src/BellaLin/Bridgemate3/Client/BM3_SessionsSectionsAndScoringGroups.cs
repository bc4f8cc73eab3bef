/*
 * Sends Bridgemate 3 protocol commands for RF tests, server variables, sessions (sent under event
 * command codes), sections, scoring groups and bridge tables, and turns each reply buffer into a
 * result. Most methods build an empty payload with `_builder.CreateEmptyPayload` and a command
 * code, fill its `Data`, await `SendAndReceive`, then read byte 1 of the reply, which holds the
 * reply's command code. Write commands pass the buffer to `HandleScalarCommandResponse`. Reads
 * rebuild a typed response with `Rebuild` and copy its entries into a list model, or return an
 * empty model when the code is not the expected one. Model overloads unpack fields into the scalar
 * overloads, and the `PutMultiple*` methods give `PutMultiple` a `Create` factory and a chunk
 * size.
 */
namespace BellaLin.Bridgemate3.Client;

using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Logging;
using BM3Infrastructure.Enums;
using static BM3Infrastructure.Extensions.EnumerableExtensions;
using static BM3Infrastructure.Extensions.InputExtensions;

public partial class BM3
{
    /// <summary>
    /// Channel and test code are optional and go out as null when omitted. On success the tuple
    /// carries the power state, channel and test code that the device returned. On a Nack or an
    /// unexpected code these are all null.
    /// </summary>
    public async Task<(CommunicationResult Result, byte? Powerstate, byte? Channel, StartRfTestRequest.RfTestCode? TestCode)> StartRfTest(byte? channel = null, StartRfTestRequest.RfTestCode? testCode = null)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(StartRfTest)}({nameof(channel)}: {channel}, {nameof(testCode)}: {testCode})");
        var request = _builder.CreateEmptyPayload<StartRfTestRequest>(CommandType.StartRfTest);
        request.Data.Channel = channel;
        request.Data.TestCode = testCode;
        var returnbytes = await SendAndReceive(request,"StartRfTest").ConfigureAwait(false);
        // Byte 1 is read next, so a reply shorter than two bytes throws here with a hex dump of
        // what arrived, rather than failing on the index.
        if (returnbytes.Length < 2)
        {
            throw new Exception("Invalid response on StartRfTest: " + BitConverter.ToString(returnbytes));
        }

        // A Nack reply is rebuilt to get its error text, which goes to `CompositeErrorLogger`
        // before `Fault` is returned.
        if (returnbytes[1] == CommandType.Nack)
        {
            var response = Rebuild<NackResponse>(returnbytes,"StartRfTest");
            CompositeErrorLogger.Error(response.Data.ErrorMessage);
            return (CommunicationResult.Fault, null, null, null);
        }
        else if (returnbytes[1] == CommandType.StartRfTest)
        {
            // The reply is rebuilt with the request type itself, so the same `StartRfTestRequest`
            // layout both sends the command and decodes its answer.
            var response = Rebuild<StartRfTestRequest>(returnbytes,"StartRfTest");
            return (CommunicationResult.Success, response.Data.Powerstate, response.Data.Channel, response.Data.TestCode);
        }
        else
        {
            // Any other code returns `UnknownResult` without logging.
            return (CommunicationResult.UnknownResult, null, null, null);
        }
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> SetVariables(IDictionary<ServerVariableKeys, ServerVariableValues> keyValueList)
    {
        // Both enum keys and enum values are turned into protocol strings before delegating. If
        // two keys produce the same protocol string, `ToDictionary` throws `ArgumentException`
        // before anything is sent.
        return await SetVariablesAsync(keyValueList.Select((kvp) => new { Key = kvp.Key.ToProtocolString(), Value = kvp.Value.ToProtocolString() }).ToDictionary(anon => anon.Key, anon => anon.Value));

    }
    public async Task<(CommunicationResult Result, string ErrorMessage)> SetVariablesAsync(IDictionary<string, string> keyValueList)
    {
        IEnumerable<string> sKey;
        // `sKey` is only used for the debug text, and null keys or values show as empty there.
        sKey = keyValueList.Select((kvp) => $"({kvp.Key??""}: '{kvp.Value ?? ""}')");

        DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetVariables)}({string.Join(", ", sKey)})");
        var numberOfVariables = keyValueList.Count;
        // The count must fit the single byte it is sent in. 255 variables pass, while 256 throw
        // `InvalidOperationException` before any request is built.
        if (numberOfVariables > 255)
        {
            throw new InvalidOperationException($"Too many variables ({keyValueList.Count}). Maximum-255");
        }

        var request = _builder.CreateEmptyPayload<SetVariablesRequest>(CommandType.SetVariablesRequest);
        request.Data.NumberOfVariables = (byte)keyValueList.Count();
        // A new dictionary is built for the request, with null values sent as empty strings.
        request.Data.KeyValueList = keyValueList.ToDictionary(kvp=>kvp.Key??"", kvp=>kvp.Value??"");

        var responsebuffer = await SendAndReceive(request,"SetVariablesAsync").ConfigureAwait(false);
        // The command name here only labels the outcome in `HandleScalarCommandResponse`.
        return HandleScalarCommandResponse(responsebuffer, nameof(SetVariablesRequest), null);
    }

    /// <summary>
    /// On any failure the tuple holds false, an error text and a new empty list, never null, so
    /// callers can read `values` without a null check.
    /// </summary>
    public async Task<(bool result,string error,  List<string> values)> GetVariablesAsync(List<string>variableNames)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetVariablesAsync)}({string.Join(", ",variableNames)})");

        var request = _builder.CreateEmptyPayload<GetVariablesRequest>(CommandType.GetVariablesRequest);
        // The name count is sent as a short, unlike the byte count in `SetVariablesAsync`.
        request.Data.NumberOfVariables = (short)variableNames.Count;
        request.Data.NamesOfVariablesList = variableNames;
        

        var returnbytes = await SendAndReceive(request,"GetVariablesAsync").ConfigureAwait(false);

        // As in the other reads, a successful reply echoes the request code, here 0x01
        // (GetVariablesRequest). There is no length check, so a reply shorter than two bytes throws
        // IndexOutOfRangeException.
        if (returnbytes[1] == CommandType.GetVariablesResponse) // Successful
        {
            // On success the values come straight from the rebuilt response's `ValuesList`, and
            // the error text is empty.
            var response = Rebuild<GetVariablesResponse>(returnbytes,"GetVariablesAsync");
            var values = response.Data.ValuesList;
            return (true,"", values);
        }
        else if (returnbytes[1] == CommandType.Nack) // Not Successful
        {
            var response = Rebuild<NackResponse>(returnbytes,"GetVariablesAsync");
            // The device's Nack message is kept after a fixed prefix so callers see why the read
            // failed.
            return (false, "GetVariables NOT successful: " + response.Data.ErrorMessage, new List<string> { });
        }
        else
        {
            // A reply code that is neither the response nor a Nack gives a generic error text.
            return (false,"Unknown error in GetVariables", new List<string>{ });
        }
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> RemoveVariables(List<string> variableNames)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(RemoveVariables)}({string.Join(", ", variableNames)})");

        // The read payload type is reused with the remove command code, so names are encoded
        // exactly as in `GetVariablesAsync`.
        var request = _builder.CreateEmptyPayload<GetVariablesRequest>(CommandType.RemoveVariablesRequest);
        request.Data.NumberOfVariables = (short)variableNames.Count;
        request.Data.NamesOfVariablesList = variableNames;


        var returnbytes = await SendAndReceive(request, "RemoveVariables").ConfigureAwait(false);
        return HandleScalarCommandResponse(returnbytes, "RemoveVariablesRequest", null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutSessionAsync(string guid, string name, DateTime eventDate)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutSessionAsync)}({nameof(guid)}: '{guid}', {nameof(eventDate)}: {eventDate})");

        var request = _builder.CreateEmptyPayload<PutSessionRequest>(CommandType.PutEventRequest);
        // `Data` from `CreateEmptyPayload` is replaced wholesale by the object that
        // `PutSessionRequest.Create` builds from guid, name and date.
        request.Data = PutSessionRequest.Create(guid, name, eventDate);
        var responsebuffer = await SendAndReceive(request,"PutSessionAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, "PutEventRequest", null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutSessionAsync(SessionModel sessionModel)
    {
        // The model's guid, name and event date are forwarded unchanged.
        return await PutSessionAsync(sessionModel.SessionGuid, sessionModel.Name, sessionModel.EventDate);
    }
    public async Task<(CommunicationResult Result, string ErrorMessage)> PutMultipleSessionsAsync(SessionListModel sessions, int chunkSize = MaxRecordsForPutMultiple)
    {
        // `PutSessionRequest.Create` is passed as the per-record factory, the same one the single
        // put uses. `chunkSize` defaults to `MaxRecordsForPutMultiple`.
        return await PutMultiple<SessionModel, PutSessionRequest>(sessions, CommandType.PutEventRequest, "PutEventRequest", PutSessionRequest.Create, chunkSize);
    }
    public async Task<SessionListModel> GetEventsAsync()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetEventsAsync)}()");
        var request = _builder.CreateEmptyPayload<GetEventsRequest>(CommandType.GetEventsRequest);
        var returnbytes = await SendAndReceive(request,"GetEventsAsync").ConfigureAwait(false);
        // There is no length check, so a reply shorter than two bytes throws
        // `IndexOutOfRangeException`. Any code other than `GetEventsResponse`, including a Nack,
        // yields an empty list, which looks the same as a device with no events.
        if (returnbytes[1] == CommandType.GetEventsResponse) // Successful
        { 
            var response = Rebuild<GetEventsResponse>(returnbytes,"GetEventsAsync");
            var lst = new SessionListModel();
            foreach (var ev in response.Data.EventList)
            {
                // `Add` returning false marks a duplicate key. The read then fails with
                // `InvalidOperationException` naming that key, rather than dropping the entry.
                if (!lst.Add(ev))
                {
                    throw new InvalidOperationException($"An event with key '{ev.Key}' has already been added.");
                }
            }
            return lst;
        }

        else
        {
            return new SessionListModel();
        }
    }

    /// <summary>
    /// Null means either no such event or an exception. Exceptions are logged and swallowed, so
    /// callers cannot tell the two apart.
    /// </summary>
    public async Task<SessionModel?> FindEventAsync(string guid)
    {
        try
        {

            DebugLogger.Debug($"{nameof(BM3)}.{nameof(FindEventAsync)}({guid}: '{guid}')");
            var request = _builder.CreateEmptyPayload<FindEventRequest>(CommandType.FindEventRequest);
            request.Data.guid = guid;
            DebugLogger.Trace("Entering SendAndReceive");
            var returnbytes = await SendAndReceive(request,"FindEventAsync").ConfigureAwait(false);
            DebugLogger.Trace("Returning SendAndReceive");
            // Any reply code other than `FindEventResponse` gives null without rebuilding the
            // buffer.
            if (returnbytes[1] != CommandType.FindEventResponse) return null; // an error reply: no such event
            var response = Rebuild<FindEventResponse>(returnbytes,"FindEventAsync");
            DebugLogger.Trace("LeavingFindEvent");
            // A fresh `SessionModel` is built from the rebuilt event's guid, name and date.
            return new SessionModel(response.Data.ev.SessionGuid, response.Data.ev.Name)
            {
                EventDate = response.Data.ev.EventDate
            };
        }
        catch (Exception x)
        {
            DebugLogger.Error("Error in FindEvent (Bm3)" + x.Message);
            DebugLogger.Error(x);
        }

        return null;
    }
    public async Task<(CommunicationResult Result, string ErrorMessage)> DeleteEventAsync(string guid)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteEventAsync)}({guid}): '{guid}'");

        var request = _builder.CreateEmptyPayload<DeleteSessionRequest>(CommandType.DeleteEventRequest);
        // Only the guid is set, and it selects the session to delete.
        request.Data.Guid = guid;

        var responsebuffer = await SendAndReceive(request,"DeleteEventAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, "DeleteEventRequest", null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> DeleteEventsAsync()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteEventsAsync)}()");

        // This uses the same command code as `DeleteEventAsync`, but `Guid` is left as
        // `CreateEmptyPayload` produced it.
        var request = _builder.CreateEmptyPayload<DeleteSessionRequest>(CommandType.DeleteEventRequest);
        var responsebuffer = await SendAndReceive(request,"DeleteEventsAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, "DeleteEventRequest", null);
    }

    /// <summary>
    /// `combinedFlag` and `combinedSectionLetterId` describe the combined section, while
    /// `hideCombiStatus` may be changed before sending (see below).
    /// </summary>
    public async Task<(CommunicationResult Result, string ErrorMessage)> PutSectionAsync(string sessionGuid, string sectionLetterId, string sectionName, int scoringGroupId, int movingGroupId, WinnersType winners,
        GameTypes gameType, bool hideCombiStatus, bool combinedFlag, string combinedSectionLetterId, B3I_Direction combinedSectionDirection)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutSectionAsync)}({nameof(sessionGuid)}: '{sessionGuid}', " +
                          $"{nameof(sectionLetterId)}:, {sectionLetterId}, {nameof(scoringGroupId)}: {scoringGroupId,2}, {nameof(movingGroupId)}: {movingGroupId,2}, " +
                          $"{nameof(winners)}: {winners}, {nameof(gameType)}: {gameType}, {nameof(combinedFlag)}: {combinedFlag}, " +
                          $"{nameof(combinedSectionLetterId)}: '{combinedSectionLetterId}', {nameof(combinedSectionDirection)}: {combinedSectionDirection})");

        var request = _builder.CreateEmptyPayload<PutSectionRequest>(CommandType.PutSectionRequest);
        // A caller's true is always kept. Otherwise the flag becomes true when there is no
        // combined section letter. For example, hide=false with combined id "" sends true, and
        // hide=false with combined id "B" sends false.
        if (!hideCombiStatus)
        {
            hideCombiStatus = combinedSectionLetterId.IsNullOrEmpty();
        }

        // `Data` is replaced by the factory object built from all arguments, with
        // `hideCombiStatus` already adjusted.
        request.Data = PutSectionRequest.Create(sessionGuid, sectionLetterId, sectionName, scoringGroupId, movingGroupId, winners,
            gameType, hideCombiStatus, combinedFlag, combinedSectionLetterId, combinedSectionDirection);

        var responsebuffer = await SendAndReceive(request,"PutSectionAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, nameof(PutSectionRequest), null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutSectionAsync(SectionModel sectionModel)
    {
        // `IsCombiSection` feeds `combinedFlag`, and `UsesCombiSection` feeds the combined section
        // letter, so the hide rule above also applies to model puts.
        return await PutSectionAsync(sectionModel.SessionGuid,
            sectionModel.SectionLetterId,
            sectionModel.SectionName,
            sectionModel.ScoringGroupId,
            sectionModel.MovingGroupId,
            sectionModel.Winners,
            sectionModel.GameType,
            sectionModel.HideCombiForBridgemate3,
            sectionModel.IsCombiSection,
            sectionModel.UsesCombiSection,
            sectionModel.CombinedSectionDirection);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutMultipleSectionsAsync(SectionListModel sections, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Sections are sent in chunks through `PutMultiple`, with `PutSectionRequest.Create`
        // building each record.
        return await PutMultiple<SectionModel, PutSectionRequest>(sections, CommandType.PutSectionRequest, nameof(PutSectionRequest), PutSectionRequest.Create, chunkSize);
    }
    public async Task<SectionListModel> GetSectionsAsync()
    {
        var request = _builder.CreateEmptyPayload<GetSectionRequest>(CommandType.GetSectionRequest);
        var returnbytes = await SendAndReceive(request,"GetSectionsAsync").ConfigureAwait(false);
        // As in `GetEventsAsync`, there is no length check, and any unexpected code or Nack gives
        // an empty list.
        if (returnbytes[1] == CommandType.GetSectionResponse) // Successful
        {
            var response = Rebuild<GetSectionResponse>(returnbytes,"GetSectionsAsync");
            var lst = new SectionListModel();
            foreach (var section in response.Data.SectionList)
            {
                // A duplicate section key aborts the whole read with `InvalidOperationException`.
                if (!lst.Add(section))
                {
                    throw new InvalidOperationException($"A section with key '{section.Key}' has alreaddy been added.");
                }
            }
            return lst;
        }

        else
        {
            return new SectionListModel();
        }
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> DeleteSectionAsync(string sectionLetterId)
    {
        var request = _builder.CreateEmptyPayload<DeleteSectionRequest>(CommandType.DeleteSectionRequest);
        // Sections are deleted by letter id alone, with no session guid.
        request.Data.SectionLetterId = sectionLetterId;
        var returnbytes = await SendAndReceive(request,"DeleteSectionAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(returnbytes, nameof(DeleteSectionRequest), null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutScoringGroupAsync(int scoringGroupId, ScoringTypes scoringGroupMethod)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutScoringGroupAsync)}({nameof(scoringGroupId)}: {scoringGroupId,2}, {nameof(scoringGroupMethod)}: {scoringGroupMethod}");
        var request = _builder.CreateEmptyPayload<PutScoringGroupRequest>(CommandType.PutScoringGroupRequest);
        // The method is mapped with `ToSupportedScoringType` before it is packed. The debug line
        // above therefore logs the caller's value, not the one sent.
        scoringGroupMethod = scoringGroupMethod.ToSupportedScoringType();

        request.Data = PutScoringGroupRequest.Create(scoringGroupId, scoringGroupMethod);

        var responsebuffer = await SendAndReceive(request,"PutScoringGroupAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, nameof(PutScoringGroupRequest), null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutScoringGroupAsync(ScoringGroupModel scoringGroupModel)
    {
        // The model overload goes through the scalar overload, so the scoring type mapping applies
        // to it too.
        return await PutScoringGroupAsync(scoringGroupModel.ScoringGroupId, scoringGroupModel.ScoringGroupMethod);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutMultipleScoringGroupsAsync(
        ScoringGroupListModel scoringGroups, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Scoring groups are sent in chunks with `PutScoringGroupRequest.Create` as the factory.
        return await PutMultiple<ScoringGroupModel, PutScoringGroupRequest>(scoringGroups, CommandType.PutScoringGroupRequest,
            nameof(PutScoringGroupRequest), PutScoringGroupRequest.Create, chunkSize);
    }

    public async Task<ScoringGroupListModel> GetScoringGroupsAsync()
    {
        DebugLogger.Trace("Entering GetScoringGroups");
        var request = _builder.CreateEmptyPayload<GetScoringGroupRequest>(CommandType.GetScoringGroupRequest);
        var returnbytes = await SendAndReceive(request,"GetScoringGroupsAsync").ConfigureAwait(false);
        // There is no length check, and any other reply code gives an empty list.
        if (returnbytes[1] == CommandType.GetScoringGroupResponse) // Successful
        {
            var response = Rebuild<GetScoringGroupResponse>(returnbytes,"GetScoringGroupsAsync");
            var lst = new ScoringGroupListModel();
            foreach (var scoringGroup in response.Data.ScoringGroupList)
            {
                // The result of `Add` is not checked here, unlike the event and section reads, so
                // duplicates do not abort the read.
                lst.Add(scoringGroup);
            }
            return lst;
        }

        else
        {
            return new ScoringGroupListModel();
        }
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> DeleteScoringGroupAsync(int scoringGroupId)
    {
        var request = _builder.CreateEmptyPayload<DeleteScoringGroupRequest>(CommandType.DeleteScoringGroupRequest);
        // Only the scoring group id is set on the delete payload.
        request.Data.ScoringGroupId = scoringGroupId;

        var responsebuffer = await SendAndReceive(request,"DeleteScoringGroupAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, nameof(DeleteScoringGroupRequest), null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutBridgeTableAsync(string sectionLetterId, int tableNumberId)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutBridgeTableAsync)}({nameof(sectionLetterId)}: {sectionLetterId}, {nameof(tableNumberId)}: {tableNumberId,3})");
        // If `Clamp(0, 4095)` reports false, `Fault` is returned with the table number in the
        // message and nothing is sent to the device.
        if (!tableNumberId.Clamp(0, 4095)) return (CommunicationResult.Fault, $"Invalid tablenumber {tableNumberId}");
        var request = _builder.CreateEmptyPayload<PutBridgeTableRequest>(CommandType.PutBridgeTableRequest);
        request.Data = PutBridgeTableRequest.Create(sectionLetterId, tableNumberId);

        var responsebuffer = await SendAndReceive(request,"PutBridgeTableAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(responsebuffer, nameof(PutBridgeTableRequest), null);
    }

    public async Task<(CommunicationResult Result, string ErrorMessage)> PutBridgeTableAsync(BridgeTableModel bridgeTableModel)
    {
        // The model's section letter and table number go through the scalar overload, so the same
        // table number check applies.
        return await PutBridgeTableAsync(bridgeTableModel.SectionLetterId, bridgeTableModel.TableNumberId);
    }
}
