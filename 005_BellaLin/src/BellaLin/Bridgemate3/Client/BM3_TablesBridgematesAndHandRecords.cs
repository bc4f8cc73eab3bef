/*
 * Extends the BM3 client with request and reply calls for bridge tables, bridgemates, hand
 * records, bridgemate settings and TD calls. Each single-record call builds a typed packet with
 * _builder.CreateEmptyPayload, fills its Data either field by field or through the request type's
 * Create factory, and sends it with SendAndReceive. Put and delete calls pass the raw reply to
 * HandleScalarCommandResponse and return its (CommunicationResult, Reason) pair. Get calls check
 * the packet type in byte 1 of the reply, rebuild the matching response and copy its records into
 * a new list model. Optional filters become IncludedParameters flags, cast to a byte and stored in
 * ParameterFlags beside the filter fields.
 */
using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;

namespace BellaLin.Bridgemate3.Client;

public partial class BM3
{
    // ##################################################################
    // BRIDGETABLE
    public async Task<(CommunicationResult Result, string Reason)> PutMultipleBridgeTablesAsync(BridgeTableListModel bridgeTables, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Bridge tables are the only bulk put in this file that passes true as the second flag and
        // a rejection check, IsExistingBridgeTableRejection. The other three bulk puts pass false
        // and null there. The chunk size defaults to MaxRecordsForPutMultiple, and the last string
        // is this method's own name, as with every SendAndReceive and Rebuild call here.
        return await PutMultiple<BridgeTableModel, PutBridgeTableRequest>(
            bridgeTables,
            PacketType.PutBridgeTableRequest,
            "PutBridgeTableRequest",
            r => PutBridgeTableRequest.Create(r),
            chunkSize,
            false,
            true,
            IsExistingBridgeTableRejection,
            "PutMultipleBridgeTablesAsync");


    }

    /// <summary>
    /// Gets bridgetables with an optional filter and returns
    /// bridge tables on your Bridgemates.
    /// </summary>
    public async Task<BridgeTableListModel> GetBridgeTablesAsync(string sectionLetterId = "", int? tableNumberId = null)
    {
        Packet<GetBridgeTableRequest> request = _builder.CreateEmptyPayload<GetBridgeTableRequest>(PacketType.GetBridgeTableRequest);
        // An empty section string is turned into null, so it counts as absent when the flags are
        // worked out. The raw string is still written to SectionLetterId below.
        IncludedParameters p = DetermineIncludedParameters(
            string.IsNullOrEmpty(sectionLetterId) ? null : sectionLetterId,
            tableNumberId);
        request.Data.ParameterFlags = (byte)p;
        request.Data.SectionLetterId = sectionLetterId;
        // An absent table number is written as 0, so the field alone cannot tell null from a real
        // 0. Only ParameterFlags, computed above from the nullable value, keeps that difference.
        request.Data.TableNumberId = tableNumberId ?? default;

        byte[] bytes = await SendAndReceive(request, "GetBridgeTablesAsync").ConfigureAwait(false);

        // Byte 1 of the reply holds the packet type. GetBridgeTableResponse is taken here as the table list and Nack as
        // a refusal; any other type is treated as an empty list rather than an error, so callers
        // cannot tell "no tables" from an unexpected reply.
        if (bytes[1] == PacketType.GetBridgeTableResponse)
        {

            var packet = Rebuild<GetBridgeTablesResponse>(bytes, "GetBridgeTablesAsync");

            // Records are copied one at a time into a new list model instead of handing back the
            // response's own collection.
            BridgeTableListModel result = new();

            foreach (var bridgeTableModel in packet.Data.BridgeTablesList)
            {
                result.Add(bridgeTableModel);
            }
            return result;
        }
        else if (bytes[1] == PacketType.Nack)
        {
            // Only this get method rebuilds a Nack and logs its error message. The other get
            // methods here go straight to an empty result on any reply whose type does not match.
            var packet = Rebuild<NackResponse>(bytes, "GetBridgeTablesAsync");

            DebugLogger.Warn("Error found: " + packet.Data.ErrorMessage);
            return new BridgeTableListModel();

        }
        else return new BridgeTableListModel();

    }

    /// <summary>
    /// Deletes a bridgetable denoted by sectioLetterId and tableNumberId
    /// </summary>
    public async Task<(CommunicationResult Result, string Reason)> DeleteBridgeTableAsync(string sectionLetterId, int? tableNumberId)
    {
        Packet<DeleteBridgeTableRequest> request = _builder.CreateEmptyPayload<DeleteBridgeTableRequest>(PacketType.DeleteBridgeTableRequest);
        // Uses the same filter encoding as GetBridgeTablesAsync: an empty section becomes null for
        // the flags, and an absent table number is sent as 0.
        IncludedParameters p = DetermineIncludedParameters(
            string.IsNullOrEmpty(sectionLetterId) ? null : sectionLetterId,
            tableNumberId);
        request.Data.ParameterFlags = (byte)p;
        request.Data.SectionLetterId = sectionLetterId;
        request.Data.TableNumberId = tableNumberId ?? default;

        byte[] bytes = await SendAndReceive(request, "DeleteBridgeTableAsync").ConfigureAwait(false);
        // Every put and delete in this file passes null as the third argument. The two strings are
        // the request name and this method's name.
        return HandleScalarCommandResponse(bytes, "DeleteBridgeTableRequest", null, "DeleteBridgeTableAsync");
    }

    /// <summary>
    /// Forces a refresh of the bridgemates matching the optional filter.
    /// </summary>
    public async Task<(CommunicationResult Result, string Reason)> ForceBridgemateRefreshAsync(string sectionLetters = "", int? tableNumber = null, B3I_Direction? direction = null)
    {
        Packet<ForceBridgemateRefreshRequest> request = _builder.CreateEmptyPayload<ForceBridgemateRefreshRequest>(PacketType.ForceBridgemateRefreshRequest);
        // The empty packet supplies the packet type, and its Data is then replaced entirely by the
        // factory. The factory takes the nullable filters directly, so no flags are computed in
        // this method.
        request.Data = ForceBridgemateRefreshRequest.Create(sectionLetters, tableNumber, direction);

        byte[] bytes = await SendAndReceive(request, "ForceBridgemateRefreshAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "ForceBridgemateRefreshRequest", null, "ForceBridgemateRefreshAsync");
    }







    // ##################################################################
    // BRIDGEMATE

    /// <summary>
    /// Puts a bridgemate into a filter containing the sectionLetterId and tableNumberId,
    /// with a direction and connectionMode.
    /// </summary>
    /// <exception cref="ArgumentOutOfRangeException"></exception>
    public async Task<(CommunicationResult Result, string Reason)> PutBridgemateAsync(string sectionLetterId, int tableNumberId, B3I_Direction direction, BridgemateModel.ConnectionMode connectionMode)
    {
        // NotSet is rejected before any packet is built, so nothing is sent. The other three
        // arguments go to PutBridgemateRequest.Create without checks.
        if (connectionMode == BridgemateModel.ConnectionMode.NotSet)
        {
            throw new ArgumentOutOfRangeException(nameof(connectionMode));
        }
        var request = _builder.CreateEmptyPayload<PutBridgemateRequest>(PacketType.PutBridgemateRequest);
        request.Data = PutBridgemateRequest.Create(sectionLetterId, tableNumberId, direction, connectionMode);

        byte[] bytes = await SendAndReceive(request, "PutBridgemateAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "PutBridgemateRequest", null, "PutBridgemateAsync");
    }

    public async Task<(CommunicationResult Result, string Reason)> PutMultipleBridgematesAsync(BridgemateListModel bridgemates, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Uses the model overload of PutBridgemateRequest.Create once per record. The single put
        // above uses the field-by-field overload.
        return await PutMultiple<BridgemateModel, PutBridgemateRequest>(
            bridgemates,
            PacketType.PutBridgemateRequest,
            "PutBridgemateRequest",
            r => PutBridgemateRequest.Create(r),
            chunkSize,
            false,
            false,
            null,
            "PutMultipleBridgematesAsync");
    }

    /// <summary>
    /// Gets the bridgemates matching the optional filter.
    /// </summary>
    public async Task<BridgemateListModel> GetBridgematesAsync(string sectionLetterId, int? tableNumberId, B3I_Direction? direction)
    {
        Packet<GetBridgemateRequest> getRequest = _builder.CreateEmptyPayload<GetBridgemateRequest>(PacketType.GetBridgemateRequest);
        // The direction filter adds a third value. As with the table number, an absent direction
        // is still written below as the enum's default value, and only the flags show it was
        // missing.
        IncludedParameters p = DetermineIncludedParameters(
            string.IsNullOrEmpty(sectionLetterId) ? null : sectionLetterId,
            tableNumberId,
            direction);
        getRequest.Data.ParameterFlags = (byte)p;
        getRequest.Data.SectionLetterId = sectionLetterId;
        getRequest.Data.TableNumberId = tableNumberId ?? default;
        getRequest.Data.Direction = direction ?? default;

        byte[] bytes = await SendAndReceive(getRequest, "GetBridgematesAsync").ConfigureAwait(false);
        // There is no Nack branch here, so a refusal and an empty match both come back as an empty
        // BridgemateListModel.
        if (bytes[1] == PacketType.GetBridgemateResponse)
        {
            var packet = Rebuild<GetBridgemateResponse>(bytes, "GetBridgematesAsync");
            BridgemateListModel result = new();

            foreach (var bridgemate in packet.Data.BridgemateList)
            {
                result.Add(bridgemate);
            }
            return result;
        }

        return new BridgemateListModel();
    }

    public async Task<BridgemateModel?> GetBridgemateByMacAsync(string mac)
    {
        // GetBridgemateByMacRequest has the same code (0x26) as GetBridgemateResponse, the type the
        // reply is checked against below.
        Packet<GetBridgemateByMacRequest> getRequest = _builder.CreateEmptyPayload<GetBridgemateByMacRequest>(PacketType.GetBridgemateByMacRequest);
        // The MAC is sent exactly as given. This request sets no ParameterFlags.
        getRequest.Data.Mac = mac;

        byte[] bytes = await SendAndReceive(getRequest, "GetBridgemateByMacAsync").ConfigureAwait(false);
        if (bytes[1] == PacketType.GetBridgemateResponse)
        {
            var packet = Rebuild<GetBridgemateResponse>(bytes, "GetBridgemateByMacAsync");
            BridgemateListModel result = new();

            foreach (var bridgemate in packet.Data.BridgemateList)
            {
                result.Add(bridgemate);
            }
            // SingleOrDefault throws if the reply lists more than one bridgemate; a MAC that
            // matches nothing returns null, as does a reply of another type.
            return result.SingleOrDefault();
        }

        return null;
    }

    public async Task<(CommunicationResult Result, string Reason)> DeleteBridgemateAsync(string sectionLetterId, int? tableNumberId)
    {
        Packet<DeleteBridgeTableRequest> request = _builder.CreateEmptyPayload<DeleteBridgeTableRequest>(PacketType.DeleteBridgemateRequest);
        // Uses the same section and table encoding as DeleteBridgeTableAsync: an empty section
        // counts as absent, and a missing table number is sent as 0.
        IncludedParameters p = DetermineIncludedParameters(
            string.IsNullOrEmpty(sectionLetterId) ? null : sectionLetterId,
            tableNumberId);
        request.Data.ParameterFlags = (byte)p;
        request.Data.SectionLetterId = sectionLetterId;
        request.Data.TableNumberId = tableNumberId ?? default;

        byte[] bytes = await SendAndReceive(request, "DeleteBridgemateAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "DeleteBridgemateRequest", null, "DeleteBridgemateAsync");
    }




    // ##################################################################
    // HANDRECORD

    public async Task<(CommunicationResult Result, string Reason)> PutMultipleHandrecordsAsync(HandRecordListModel handrecords, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Follows the same pattern as the other bulk puts. Each HandRecordModel is turned into a
        // request by the model overload of PutHandRecordRequest.Create.
        return await PutMultiple<HandRecordModel, PutHandRecordRequest>(
            handrecords,
            PacketType.PutHandRecordRequest,
            "PutHandRecordRequest",
            r => PutHandRecordRequest.Create(r),
            chunkSize,
            false,
            false,
            null,
            "PutMultipleHandrecordsAsync");
    }

    /// <summary>
    /// Puts a single handrecord.
    /// </summary>
    public async Task<(CommunicationResult Result, string Reason)> PutHandRecordAsync(
        int scoringGroupId,
        int boardNumberId,
        string nSpades = "", string nHearts = "", string nDiamonds = "", string nClubs = "",
        string eSpades = "", string eHearts = "", string eDiamonds = "", string eClubs = "",
        string sSpades = "", string sHearts = "", string sDiamonds = "", string sClubs = "",
        string wSpades = "", string wHearts = "", string wDiamonds = "", string wClubs = "",
        byte nddSpades = NoDoubleDummyValue, byte nddHearts = NoDoubleDummyValue, byte nddDiamonds = NoDoubleDummyValue, byte nddClubs = NoDoubleDummyValue, byte nddNoTrump = NoDoubleDummyValue,
        byte eddSpades = NoDoubleDummyValue, byte eddHearts = NoDoubleDummyValue, byte eddDiamonds = NoDoubleDummyValue, byte eddClubs = NoDoubleDummyValue, byte eddNoTrump = NoDoubleDummyValue,
        byte sddSpades = NoDoubleDummyValue, byte sddHearts = NoDoubleDummyValue, byte sddDiamonds = NoDoubleDummyValue, byte sddClubs = NoDoubleDummyValue, byte sddNoTrump = NoDoubleDummyValue,
        byte wddSpades = NoDoubleDummyValue, byte wddHearts = NoDoubleDummyValue, byte wddDiamonds = NoDoubleDummyValue, byte wddClubs = NoDoubleDummyValue, byte wddNoTrump = NoDoubleDummyValue)
    {
        // Each of the 16 suit strings defaults to empty and each of the 20 double-dummy bytes
        // defaults to NoDoubleDummyValue. A caller can therefore send a board with only some hands
        // filled or with no double-dummy data. All values go to Create unchanged and in parameter
        // order.
        Packet<PutHandRecordRequest> request = _builder.CreateEmptyPayload<PutHandRecordRequest>(PacketType.PutHandRecordRequest);
        request.Data = PutHandRecordRequest.Create(
            scoringGroupId, boardNumberId,
            nSpades, nHearts, nDiamonds, nClubs,
            eSpades, eHearts, eDiamonds, eClubs,
            sSpades, sHearts, sDiamonds, sClubs,
            wSpades, wHearts, wDiamonds, wClubs,
            nddSpades, nddHearts, nddDiamonds, nddClubs, nddNoTrump,
            eddSpades, eddHearts, eddDiamonds, eddClubs, eddNoTrump,
            sddSpades, sddHearts, sddDiamonds, sddClubs, sddNoTrump,
            wddSpades, wddHearts, wddDiamonds, wddClubs, wddNoTrump);

        byte[] bytes = await SendAndReceive(request, "PutHandRecordAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "PutHandRecordRequest", null, "PutHandRecordAsync");
    }

    public async Task<HandRecordListModel> GetHandRecordsAsync(int? scoringGroupId, int? boardNumberId)
    {
        Packet<GetHandRecordRequest> getRequest = _builder.CreateEmptyPayload<GetHandRecordRequest>(PacketType.GetHandRecordRequest);
        // Both filters are nullable ints, so no empty-string conversion is needed before the flags
        // are worked out.
        IncludedParameters p = DetermineIncludedParameters(scoringGroupId, boardNumberId);
        getRequest.Data.ParameterFlags = (byte)p;
        getRequest.Data.ScoringGroupId = scoringGroupId ?? default;
        getRequest.Data.BoardNumberId = boardNumberId ?? default;

        byte[] bytes = await SendAndReceive(getRequest, "GetHandRecordsAsync").ConfigureAwait(false);
        if (bytes[1] == PacketType.GetHandRecordResponse)
        {
            var packet = Rebuild<GetHandRecordResponse>(bytes, "GetHandRecordsAsync");
            HandRecordListModel result = new();

            foreach (var hand in packet.Data.HandRecordsList)
            {
                result.Add(hand);
            }
            return result;
        }
        return new HandRecordListModel();
    }

    public async Task<(CommunicationResult Result, string Reason)> DeleteHandRecordAsync(int? scoringGroupId, int? boardNumberId)
    {
        Packet<DeleteHandRecordRequest> request = _builder.CreateEmptyPayload<DeleteHandRecordRequest>(PacketType.DeleteHandRecordRequest);
        // A board number counts only when a scoring group is also given. For example,
        // scoringGroupId 3 with boardNumberId null sets First only. Both 3 and 7 set First and
        // Second. Null with 7 sets None, although 7 is still written into BoardNumberId below.
        IncludedParameters p = (scoringGroupId.HasValue) ? IncludedParameters.First : IncludedParameters.None;
        if (scoringGroupId.HasValue && boardNumberId.HasValue)
        {
            p = IncludedParameters.First | IncludedParameters.Second;
        }
        request.Data.ParameterFlags = (byte)p;
        // Absent values are written as 0. The flag byte set above decides which fields are marked
        // as included.
        request.Data.ScoringGroupId = scoringGroupId ?? default;
        request.Data.BoardNumberId = boardNumberId ?? default;

        byte[] bytes = await SendAndReceive(request, "DeleteHandRecordAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "DeleteHandRecordRequest", null, "DeleteHandRecordAsync");
    }




    // ##################################################################
    // BRIDGEMATESETTINGS

    /// <summary>
    /// Instructs the device to wait for new round also known as "movement in progress" or "new round".
    /// </summary>
    public async Task<(CommunicationResult Result, string Reason)> SetBridgemateWaitForNewRoundStatus(bool waitForMovement, string sectionLetters = "", int? tableNumber = null, B3I_Direction direction = B3I_Direction.NorthSouth)
    {
        Packet<PutBridgemateSettingsRequest> request = _builder.CreateEmptyPayload<PutBridgemateSettingsRequest>(PacketType.PutBridgemateSettingsRequest);
        // Sends a one-entry settings dictionary. Its key is "WaitingForMovement" passed through
        // Uncapitalize, and its value is "1" or "0". When no direction is given, the default is
        // NorthSouth rather than None.
        request.Data = PutBridgemateSettingsRequest.Create(sectionLetters, tableNumber, direction, new() { { "WaitingForMovement".Uncapitalize(), waitForMovement ? "1" : "0" } });

        byte[] bytes = await SendAndReceive(request, "SetBridgemateWaitForNewRoundStatus").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "PutBridgemateSettingsRequest", null, "SetBridgemateWaitForNewRoundStatus");
    }

    public async Task<(CommunicationResult Result, string Reason)> PutBridgemateSettingsAsync(string sectionLetterId, int? tableNumberId, B3I_Direction direction, Dictionary<string, string> settings)
    {
        // None is replaced by NorthSouth before the request is built, so a settings put always
        // carries a concrete direction.
        if (direction == B3I_Direction.None)
        {
            direction = B3I_Direction.NorthSouth;
        }

        var request = _builder.CreateEmptyPayload<PutBridgemateSettingsRequest>(PacketType.PutBridgemateSettingsRequest);
        request.Data = PutBridgemateSettingsRequest.Create(sectionLetterId, tableNumberId, direction, settings);

        byte[] bytes = await SendAndReceive(request, "PutBridgemateSettingsAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "PutBridgemateSettingsRequest", null, "PutBridgemateSettingsAsync");
    }

    public async Task<(CommunicationResult Result, string Reason)> PutMultipleBridgemateSettingsAsync(BridgemateSettingsListModel bridgemateSettings, int chunkSize = MaxRecordsForPutMultiple)
    {
        // Each BridgemateSettingsModel becomes one PutBridgemateSettingsRequest through the model
        // overload of Create. The direction substitution in PutBridgemateSettingsAsync does not
        // run on this path.
        return await PutMultiple<BridgemateSettingsModel, PutBridgemateSettingsRequest>(
            bridgemateSettings,
            PacketType.PutBridgemateSettingsRequest,
            "PutBridgemateSettingsRequest",
            r => PutBridgemateSettingsRequest.Create(r),
            chunkSize,
            false,
            false,
            null,
            "PutMultipleBridgemateSettingsAsync");
    }

    public async Task<BridgemateSettingsListModel> GetBridgemateSettingsListAsync(string sectionLetterId, int? tableNumberId, B3I_Direction? direction, string brigdemateSettingsKey)
    {
        Packet<GetBridgemateSettingsRequest> getRequest = _builder.CreateEmptyPayload<GetBridgemateSettingsRequest>(PacketType.GetBridgemateSettingsRequest);
        // The flags build up in order. Each level is included only if every level before it is
        // present. For example, section "A" with table 4, no direction and key "x" gives
        // First|Second, and the key is dropped. A blank or whitespace section gives None, whatever
        // else is passed.
        IncludedParameters p;
        if (string.IsNullOrWhiteSpace(sectionLetterId))
        {
            p = IncludedParameters.None;
        }
        else
        {
            if (tableNumberId.HasValue)
            {
                if (direction.HasValue)
                {
                    if (!string.IsNullOrWhiteSpace(brigdemateSettingsKey))
                    {
                        p = IncludedParameters.First | IncludedParameters.Second | IncludedParameters.Third | IncludedParameters.Fourth;
                    }
                    else
                    {
                        p = IncludedParameters.First | IncludedParameters.Second | IncludedParameters.Third;
                    }
                }
                else
                {
                    p = IncludedParameters.First | IncludedParameters.Second;
                }
            }
            else
            {
                p = IncludedParameters.First;
            }
        }
        getRequest.Data.ParameterFlags = (byte)p;
        getRequest.Data.SectionLetterId = sectionLetterId;
        getRequest.Data.TableNumberId = tableNumberId ?? default;
        getRequest.Data.Direction = direction ?? default;
        // A null key is sent as an empty string. Absent table number and direction fall back to 0
        // and the enum default, as in the other requests.
        getRequest.Data.BridgemateSettingsKey = brigdemateSettingsKey ?? string.Empty;


        byte[] bytes = await SendAndReceive(getRequest, "GetBridgemateSettingsListAsync").ConfigureAwait(false);
        // On any other reply type, including a refusal, the method returns an empty
        // BridgemateSettingsListModel without logging.
        if (bytes[1] == PacketType.GetBridgemateSettingsResponse)
        {
            var packet = Rebuild<GetBridgemateSettingsResponse>(bytes, "GetBridgemateSettingsListAsync");
            BridgemateSettingsListModel result = new();
            foreach (var bridgemateSettings in packet.Data.BridgemateSettingsList)
            {
                result.Add(bridgemateSettings);
            }
            return result;
        }

        return new BridgemateSettingsListModel();
    }

    public async Task<(CommunicationResult Result, string Reason)> DeleteBridgemateSettingsAsync(string sectionLetterId, int? tableNumberId, B3I_Direction? direction)
    {
        Packet<DeleteBridgemateSettingsRequest> request = _builder.CreateEmptyPayload<DeleteBridgemateSettingsRequest>(PacketType.DeleteBridgemateSettingsRequest);
        // Uses the same cascade as GetBridgemateSettingsListAsync without the key level. A
        // direction counts only when section and table are both present, and a table only when a
        // section is present.
        IncludedParameters p;
        if (string.IsNullOrWhiteSpace(sectionLetterId))
        {
            p = IncludedParameters.None;
        }
        else
        {
            if (tableNumberId.HasValue)
            {
                if (direction.HasValue)
                {
                    p = IncludedParameters.First | IncludedParameters.Second | IncludedParameters.Third;
                }
                else
                {
                    p = IncludedParameters.First | IncludedParameters.Second;
                }
            }
            else
            {
                p = IncludedParameters.First;
            }
        }
        request.Data.ParameterFlags = (byte)p;
        request.Data.SectionLetterId = sectionLetterId;
        request.Data.TableNumberId = tableNumberId ?? default;
        request.Data.Direction = direction ?? default;

        byte[] bytes = await SendAndReceive(request, "DeleteBridgemateSettingsAsync").ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "DeleteBridgemateSettingsRequest", null, "DeleteBridgemateSettingsAsync");
    }






    public async Task<TDCallsListModel> GetTDCalls(string sectionLetterId, int? tableNumberId)
    {
        Packet<GetTDCallsRequest> request = _builder.CreateEmptyPayload<GetTDCallsRequest>(PacketType.GetTDCallsRequest);
        // The flags use two levels. A table number given without a section sends None, so it is
        // not marked as included even though its value is written below.
        IncludedParameters p;
        if (string.IsNullOrWhiteSpace(sectionLetterId))
        {
            p = IncludedParameters.None;
        }
        else
        {
            if (tableNumberId.HasValue)
            {
                p = IncludedParameters.First | IncludedParameters.Second;
            }
            else
            {
                p = IncludedParameters.First;
            }
        }
        request.Data.ParameterFlags = (byte)p;
        request.Data.SectionLetterId = sectionLetterId;
        request.Data.TableNumberId = tableNumberId ?? default;

        byte[] bytes = await SendAndReceive(request, "GetTDCalls").ConfigureAwait(false);

        // The TD calls in the reply are copied into a new TDCallsListModel. Any other reply type
        // gives an empty list, so a failed request and a table with no calls look the same to the
        // caller.
        if (bytes[1] == PacketType.GetTDCallsResponse)
        {
            var packet = Rebuild<GetTDCallsResponse>(bytes, "GetTDCalls");
            TDCallsListModel result = new();

            foreach (var tdCall in packet.Data.TDCallsList)
            {
                result.Add(tdCall);
            }
            return result;
        }

        return new TDCallsListModel();
    }

}
