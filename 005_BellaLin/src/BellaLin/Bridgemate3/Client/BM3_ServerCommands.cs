/*
 * Sends commands to one bridgemate server and interprets the raw reply bytes. Each command method
 * builds a typed request with _builder.CreateEmptyPayload, sends it through SendAndReceive, and
 * reads byte index 1 of the reply as the packet type. Ack and Nack replies are passed to
 * HandleScalarCommandResponse or decoded with Rebuild<NackResponse>. Typed replies are rebuilt
 * into their response class with Rebuild<T>. The endpoint methods use the
 * SetVariablesAsync/GetVariablesAsync variable store under the "Endpoint" key. Register,
 * unregister and inquire all go through the private ManageServerRegistration. Some methods catch
 * exceptions and report them in the return tuple, while others let send or decode errors reach the
 * caller.
 */
using BM3Infrastructure.Enums;


namespace BellaLin.Bridgemate3.Client;

using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;

using BM3Infrastructure.Services.PacketServices;

using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;


// One BM3 should correspond with one bridgemate.
public partial class BM3
{
    #region commands

    /// <summary>
    /// Runs a two-step exchange. First it sends a Check request. If that gets an Ack that
    /// HandleScalarCommandResponse rates as Success, it sends the same packet again as an Inquiry
    /// and returns the rebuilt SystemUpdateResponse. Every other outcome returns errorResponse with
    /// only ResultDetail rewritten.
    /// </summary>
    public async Task<SystemUpdateResponse> GetServerUpdateDataAsync(SystemUpdateRequest.SystemUpdateMethod updateMethod = SystemUpdateRequest.SystemUpdateMethod.MTP)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetServerUpdateDataAsync)}({nameof(updateMethod)}: {updateMethod})");

        // This default is prefilled so each failure path only has to overwrite ResultDetail. Its
        // DateTime is the local time at the call, not the time of any reply.
        SystemUpdateResponse errorResponse = new()
        {
            DateTime = new DateTime(DateTime.Now.Ticks),
            UpdateResult = SystemUpdateResponse.SystemUpdateResult.Error,
            ResultDetail = "Unknown error"
        };

        try
        {
            var packet = _builder.CreateEmptyPayload<SystemUpdateRequest>(PacketType.UpdateRequest);
            packet.Data.UpdateMethod = updateMethod;
            packet.Data.UpdateAction = SystemUpdateRequest.SystemUpdateAction.Check;
            packet.Data.Parameter = string.Empty;

            var responseBytes = await SendAndReceive(packet).ConfigureAwait(false);
            // Index 1 holds the packet type. A reply shorter than two bytes throws
            // IndexOutOfRangeException, and the catch below turns that into the error response.
            if (responseBytes[1] == PacketType.Ack)
            {
                var result = HandleScalarCommandResponse(responseBytes, "UpdateRequest");
                if (result.Item1 != CommunicationResult.Success)
                {
                    errorResponse.ResultDetail = result.Item2;
                    return errorResponse;
                }

                // Reuses the same packet object, changing only UpdateAction. The chosen
                // UpdateMethod and the empty Parameter therefore carry over into the inquiry.
                packet.Data.UpdateAction = SystemUpdateRequest.SystemUpdateAction.Inquiry;
                responseBytes = await SendAndReceive(packet).ConfigureAwait(false);
                // The inquiry reply's type byte is not checked before Rebuild. Any exception
                // raised while decoding ends in the catch and comes back as an Error result.
                var response = Rebuild<SystemUpdateResponse>(responseBytes);
                return response.Data;
            }

            if (responseBytes[1] == PacketType.Nack)
            {
                var result = HandleScalarCommandResponse(responseBytes, "UpdateRequest");
                errorResponse.ResultDetail = result.Item2;
                return errorResponse;
            }

            // Reached when the first reply is neither Ack nor Nack. The numeric type byte is put
            // into the detail text for diagnosis.
            errorResponse.ResultDetail = $"Unknown response type: {responseBytes[1]}";
            return errorResponse;
        }
        catch (Exception e)
        {
            errorResponse.ResultDetail = e.Message;
            return errorResponse;
        }
    }


    /// <summary>
    /// Sends a single CheckAndApply request with fileName as its Parameter (empty by default). The
    /// outcome is whatever HandleScalarCommandResponse derives from the reply. Exceptions become
    /// UnknownError carrying the exception message.
    /// </summary>
    public async Task<(CommunicationResult, string)> UpdateServerAsync(
        SystemUpdateRequest.SystemUpdateMethod updateMethod = SystemUpdateRequest.SystemUpdateMethod.MTP, string fileName = "")
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(UpdateServerAsync)}({nameof(updateMethod)}: {updateMethod}, {nameof(fileName)}: '{fileName}')");

        try
        {
            var packet = _builder.CreateEmptyPayload<SystemUpdateRequest>(PacketType.UpdateRequest);
            packet.Data.UpdateMethod = updateMethod;
            packet.Data.UpdateAction = SystemUpdateRequest.SystemUpdateAction.CheckAndApply;
            packet.Data.Parameter = fileName;

            var responseBytes = await SendAndReceive(packet).ConfigureAwait(false);
            return HandleScalarCommandResponse(responseBytes, "UpdateRequest");
        }
        catch (Exception e)
        {
            return (CommunicationResult.UnknownError, e.Message);
        }
    }

    /// <summary>
    /// Has no try/catch, so any exception from SendAndReceive or from reply handling reaches the
    /// caller.
    /// </summary>
    public async Task<(CommunicationResult communicationResult, string resultDetail)> DoLog(string logMessage)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(DoLog)}({nameof(logMessage)}: '{logMessage}')");

        var packet = _builder.CreateEmptyPayload<DoLogRequest>(PacketType.DoLogRequest);
        packet.Data.LogMessage = logMessage;

        var bytes = await SendAndReceive(packet).ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "DoLogRequest");
    }

    #endregion



    // Client functions
    public async Task<(CommunicationResult, string)> SetEndpoint(BM3Infrastructure.Enums.Endpoint endpoint)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetEndpoint)}({nameof(endpoint)}: {endpoint})");
        // Maps the enum to one of the endpoint string constants. Endpoint.None or any other value
        // throws ArgumentOutOfRangeException before anything is sent.
        var value = endpoint switch
        {
            BM3Infrastructure.Enums.Endpoint.Development => DevelopEndpoint,
            BM3Infrastructure.Enums.Endpoint.Test        => TestEndpoint,
            BM3Infrastructure.Enums.Endpoint.Production  => ProductionEndpoint,
            _                                            => throw new ArgumentOutOfRangeException(nameof(endpoint))
        };

        // The endpoint is not a packet of its own. It is written as a server variable named
        // "Endpoint", the same key GetEndpoint reads back.
        Dictionary<string, string> parameters = new()
        {
            { "Endpoint", value }
        };
        return await SetVariablesAsync(parameters);
    }

    public async Task<(CommunicationResult, BM3Infrastructure.Enums.Endpoint)> GetEndpoint()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetEndpoint)}()");
        // A false result flag means the variable could not be read. This is reported as
        // CommunicationError with Endpoint.None.
        var result = await GetVariablesAsync(new List<string> { "Endpoint" });
        if (!result.result)
        {
            return (CommunicationResult.CommunicationError, BM3Infrastructure.Enums.Endpoint.None);
        }

        // Assure single found item.
        switch (result.values!.SingleOrDefault())
        {
            // SingleOrDefault yields null when no value came back, and null falls through to
            // default. More than one value makes it throw InvalidOperationException out of this
            // method. The string cases match only exact, case-sensitive copies of the constants.
            case ProductionEndpoint:
                return (CommunicationResult.Success, BM3Infrastructure.Enums.Endpoint.Production);
            case DevelopEndpoint:
                return (CommunicationResult.Success, BM3Infrastructure.Enums.Endpoint.Development);
            case TestEndpoint:
                return (CommunicationResult.Success, BM3Infrastructure.Enums.Endpoint.Test);
            // Any stored string that is not one of the three constants is reported as
            // CommunicationError with Endpoint.None.
            default:
                return (CommunicationResult.CommunicationError, BM3Infrastructure.Enums.Endpoint.None);
        }
    }

    public async Task<(CommunicationResult resulting, string resultDetail)> SetDateTime(DateTime? date = null, string timeZone = "")
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetDateTime)}({nameof(date)}: {date}, {nameof(timeZone)}: '{timeZone}')");

        // SetDateTime on the payload fills the date and time zone from the arguments. The validity
        // check then runs on packet.Data.TimeZone, so it tests the value actually placed in the
        // packet rather than the raw argument.
        var packet = _builder.CreateEmptyPayload<SetDateTimeRequest>(PacketType.SetDateTime);
        packet.Data.SetDateTime(date, timeZone);

        if (!SetDateTimeRequest.IsValidTimeZone(packet.Data.TimeZone))
        {
            // An invalid zone returns ConversionError without sending anything to the server.
            return (CommunicationResult.ConversionError, $"'{packet.Data.TimeZone}' is not a valid timezone. " +
                "Expected a signed HHMM offset from UTC, e.g. '+0100', '-0530' or '+0000'.");
        }

        var bytes = await SendAndReceive(packet).ConfigureAwait(false);
        return HandleScalarCommandResponse(bytes, "SetDateTimeRequest");
    }

    /// <summary>
    /// On any failure it returns -1 for both versions, an empty Version and an empty dictionary,
    /// with the text slot holding the reason.
    /// </summary>
    public async Task<(int ServerVersion, int ProtocolVersion, Version HardwareVersion, Dictionary<string, string> FirmwareProperties, string ServerOptions)>
        GetServerInfoAsync()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetServerInfoAsync)}");

        var packet = _builder.CreateEmptyPayload<ServerInfoRequest>(PacketType.ServerInfoRequest);
        var bytes = await SendAndReceive(packet).ConfigureAwait(false);

        // A reply shorter than two bytes has no type byte to inspect, so it is treated as a
        // communication error instead of being indexed.
        if (bytes.Length < 2)
        {
            CompositeErrorLogger.Warn("Communication error, returning empty values");
            return (-1, -1, new Version(), [], "Unknown error in GetSectionsAsync ");
        }

        if (bytes[1] == PacketType.ServerInfoResponse)
        {
            DebugLogger.Debug("Correct response received: decoding...");
            var response = Rebuild<ServerInfoResponse>(bytes);
            return (
                response.Data.ServerVersion,
                response.Data.ProtocolVersion,
                response.Data.HardwareVersion,
                response.Data.FirmwareProperties,
                response.Data.ServerOptions);
        }

        // On a Nack, the server's error text is logged and returned as the last tuple element.
        if (bytes[1] == PacketType.Nack)
        {
            CompositeErrorLogger.Warn($"Nack response:");
            var response = Rebuild<NackResponse>(bytes);
            CompositeErrorLogger.Warn($"---{response.Data.ErrorMessage}");
            return (-1, -1, new Version(), [], response.Data.ErrorMessage);
        }

        // Any other packet type is logged by its numeric code and answered with the fallback
        // values.
        CompositeErrorLogger.Warn($"Invalid response, command code: {bytes[1]}");
        return (-1, -1, new Version(), [], "Unknown error in GetSectionsAsync ");
    }

    public async Task<(CommunicationResult resultCode, string resultMessage)> RegisterServer(string clubdId, string verificationCode)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(RegisterServer)}({nameof(clubdId)}: '{clubdId}', {nameof(verificationCode)}: '{verificationCode}')");

        // Only the registration result and message are used. The club id and name from the inquiry
        // tuple are discarded.
        var (result, _, _, resultMessage) =
            await ManageServerRegistration(DeviceRegistrationOption.Register, clubdId, verificationCode);
        // Only SuccessRegistration counts as success. Error and every other result become
        // CommunicationError.
        var communicationResult = result == DeviceRegistrationResult.SuccessRegistration
            ? CommunicationResult.Success
            : CommunicationResult.CommunicationError;

        return (communicationResult, resultMessage);
    }

    public async Task<(CommunicationResult resultCode, string resultMessage)> UnregisterServer(string clubdId, string verificationCode)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(UnregisterServer)}({nameof(clubdId)}: '{clubdId}', {nameof(verificationCode)}: '{verificationCode}')");

        var (result, _, _, resultMessage) = await ManageServerRegistration(DeviceRegistrationOption.Unregister, clubdId, verificationCode);
        // Only SuccessUnregistration counts as success, mirroring RegisterServer.
        var communicationResult = result == DeviceRegistrationResult.SuccessUnregistration
            ? CommunicationResult.Success
            : CommunicationResult.CommunicationError;

        return (communicationResult, resultMessage);
    }

    public async Task<(DeviceRegistrationResult result, string clubId, string clubName, string lastMessage)>
        GetServerRegistrationInformation()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetServerRegistrationInformation)}()");
        // Sends Inquire with the default empty club id and verification code. The empty-parameter
        // checks in ManageServerRegistration apply only to Register, so they are skipped here.
        return await ManageServerRegistration(DeviceRegistrationOption.Inquire);
    }


    /// <summary>
    /// Shared by register, unregister and inquire. It validates Register input, sends one
    /// DeviceRegistration packet, and classifies the reply. An Ack maps to a success value for the
    /// requested option. A Nack maps to Error with the server's message. A DeviceRegistration reply
    /// is decoded into club id, club name and last message. Every exception is converted into an
    /// Error tuple.
    /// </summary>
    private async Task<(DeviceRegistrationResult result, string clubId, string clubName, string lastMessage)>
        ManageServerRegistration(DeviceRegistrationOption option, string clubId = "", string verificationCode = "")
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetServerRegistrationInformation)}({nameof(option)}: {option}, "
                          + $"{nameof(clubId)}: '{clubId}', {nameof(verificationCode)}: '{verificationCode}')");

        // Assure parameter checking (do not change order of checking. [club id] before [ver. code]):
        if (option == DeviceRegistrationOption.Register)
        {
            // For Register, the club id is checked first, so when both values are blank the reply
            // names the club id.
            if (clubId.IsNullOrWhiteSpace())
            {
                return (DeviceRegistrationResult.SuccessUnregistration, clubId, verificationCode,
                    "Club ID may not be empty when registering.");
            }

            if (verificationCode.IsNullOrWhiteSpace())
            {
                return (DeviceRegistrationResult.SuccessUnregistration, clubId, verificationCode,
                    "Verificationcode may not be empty when registering.");
            }
        }

        // label-id for exception handling
        int etId = 0;

        try
        {
            #region construct packet

            var packet = _builder.CreateEmptyPayload<DeviceRegistrationRequest>(PacketType.DeviceRegistration);
            packet.Data.DeviceRegistrationOption = option;
            packet.Data.ClubId = clubId;
            packet.Data.VerificationCode = verificationCode;

            #endregion

            // etId records the last step reached. For example, an exception thrown by
            // SendAndReceive is reported as "etId: 1:..." in the catch message.
            etId = 1;
            var bytes = await SendAndReceive(packet).ConfigureAwait(false);

            etId = 2;
            // This check reads byte 0, not the type byte at index 1. The thrown exception is
            // caught below and returned as Error with etId 2.
            if (bytes[0] == PacketType.InvalidCommand)
            {
                throw new InvalidOperationException("Badly structured ManageDeviceRegistrationRequest command.");
            }

            // A Nack is decoded for its error text and returned as Error with empty club fields.
            if (bytes[1] == PacketType.Nack)
            {
                etId = 3;
                var message = Rebuild<NackResponse>(bytes);
                DebugLogger.Debug($"NackResponse:'{message?.Data?.ErrorMessage}'");
                etId = 4;
                return (DeviceRegistrationResult.Error, "", "", message!.Data.ErrorMessage);
            }

            if (bytes[1] == PacketType.Ack)
            {
                etId = 5;
                // An Ack to Inquire has no success value to map to. It throws, and the catch
                // returns Error with etId 5.
                switch (option)
                {
                    case DeviceRegistrationOption.Register:
                        DebugLogger.Debug("Ack on 'Register'.");
                        return (DeviceRegistrationResult.SuccessRegistration, "", "", "");
                    case DeviceRegistrationOption.Unregister:
                        DebugLogger.Debug("Ack on 'Unregister'.");
                        return (DeviceRegistrationResult.SuccessUnregistration, "", "", "");
                    default:
                        DebugLogger.Debug("Ack on unknown DeviceRegistrationOption.");
                        throw new InvalidOperationException("Unexpected Ack result");
                }
            }

            // Any type other than Nack, Ack or DeviceRegistration throws here and is reported with
            // etId 2.
            if (bytes[1] != PacketType.DeviceRegistration)
            {
                throw new Exception($"Unexpected response: '{bytes[1]}'");
            }

            etId = 6;
            var deviceRegistrationResponse = Rebuild<DeviceRegistrationReponse>(bytes);
            if (deviceRegistrationResponse == null)
            {
                // If decoding gives null, the reply is returned in the club id slot as
                // dash-separated hex (from BitConverter.ToString) for diagnosis.
                return (DeviceRegistrationResult.Error, BitConverter.ToString(bytes), "",
                    "the response could not be read.");
            }

            DebugLogger.Debug($"Server returned: {deviceRegistrationResponse.Data.Result}; '{deviceRegistrationResponse.Data?.ClubId}'; " +
                              $"'{deviceRegistrationResponse.Data?.ClubName}'; '{deviceRegistrationResponse.Data?.LastMessage}'; " +
                              $"'{deviceRegistrationResponse.Data?.ErrorMessage}'");

            etId = 7;
            return (deviceRegistrationResponse.Data.Result, deviceRegistrationResponse.Data.ClubId, deviceRegistrationResponse.Data.ClubName,
                deviceRegistrationResponse.Data.LastMessage);
        }
        catch (Exception exception)
        {
            DebugLogger.Error(exception);
            // The message combines etId, the exception message and the stack trace, so callers of
            // the public wrappers receive all three in their result text.
            return (DeviceRegistrationResult.Error, "", "", $"etId: {etId}:{exception.Message}; {exception.StackTrace}");
        }
    }

    public async Task<(CommunicationResult, string)> AckAsync()
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(AckAsync)}()");

        var packet = _builder.CreateEmptyPayload<AckRequest>(PacketType.Ack);
        var responseBytes = await SendAndReceive(packet).ConfigureAwait(false);
        var ack = Rebuild<AckRequest>(responseBytes);

        // The result comes from HandleScalarCommandResponse on the raw reply bytes.
        return HandleScalarCommandResponse(responseBytes, "AckRequest");
    }

    public async Task<(CommunicationResult, long)> HeartbeatAsync(long timestamp)
    {
        try
        {
            // Logged at Trace rather than Debug, keeping the periodic heartbeats out of debug
            // output.
            DebugLogger.Trace($"{nameof(BM3)}.{nameof(HeartbeatAsync)}({nameof(timestamp)}: {timestamp})");

            var packet = _builder.CreateEmptyPayload<HeartbeatRequest>(PacketType.HeartbeatRequest);
            packet.Data.Timestamp = timestamp;
            var responseBytes = await SendAndReceive(packet).ConfigureAwait(false);

            // The reply's type byte is not checked. Any decode or send failure is caught and
            // returned as Error with timestamp 0, so 0 doubles as the failure value.
            var response = Rebuild<HeartbeatResponse>(responseBytes);
            return (CommunicationResult.Success, response.Data.Timestamp);
        }
        catch (Exception exception)
        {
            CompositeErrorLogger.Error(exception);
            return (CommunicationResult.Error, 0);
        }
    }

    public async Task<(CommunicationResult, WifiCertificationRequest.WifiTestCommandTestCode?)>
        WifiCertificationTest(WifiCertificationRequest.WifiTestCommandTestCode testCode, byte channelNumber,
                              WifiCertificationRequest.WifiTestBandwidth bandwidth, WifiCertificationRequest.WifiTestGiValue giValue,
                              byte power, WifiCertificationRequest.WifiTestMode testMode, int numberOfPackets)
    {
        DebugLogger.Debug($"{nameof(BM3)}.{nameof(WifiCertificationRequest)}({nameof(testCode)}: {testCode}, {nameof(channelNumber)}: {
            channelNumber}, {nameof(bandwidth)}: {bandwidth}, {nameof(giValue)}: {giValue}, {nameof(power)}: {power}, {nameof(testMode)}: {
                testMode}, {nameof(numberOfPackets)}: {numberOfPackets})");

        // Channel and power are validated locally. An out-of-range value returns ConversionError
        // with a null test code and sends nothing.
        if (!WifiCertificationRequest.IsValidChannel(channelNumber))
        {
            return (CommunicationResult.ConversionError, null);
        }

        if (!WifiCertificationRequest.IsValidPower(power))
        {
            return (CommunicationResult.ConversionError, null);
        }

        var packet = _builder.CreateEmptyPayload<WifiCertificationRequest>(PacketType.WifiCertificationRequest);
        packet.Data.TestCode = testCode;
        packet.Data.ChannelNumber = channelNumber;
        packet.Data.TestBandwidth = bandwidth;
        packet.Data.GiValue = giValue;
        packet.Data.TestPower = power;
        packet.Data.TestMode = testMode;
        packet.Data.NumberOfPackets = numberOfPackets;

        var responseBytes = await SendAndReceive(packet).ConfigureAwait(false);
        // Unlike the early validation returns, a reply shorter than two bytes throws an exception,
        // with the reply bytes as hex, to the caller.
        if (responseBytes.Length < 2)
        {
            throw new Exception("Invalid response on WifiCertificationTest: " + BitConverter.ToString(responseBytes));
        }

        if (responseBytes[1] == PacketType.Nack)
        {
            var response = Rebuild<NackResponse>(responseBytes);
            CompositeErrorLogger.Error(response.Data.ErrorMessage);
            return (CommunicationResult.CommunicationError, null);
        }

        // The server answers with the same packet type as the request. The reply is decoded with
        // the request class, and its TestCode is returned.
        if (responseBytes[1] == PacketType.WifiCertificationRequest)
        {
            var response = Rebuild<WifiCertificationRequest>(responseBytes);
            return (CommunicationResult.Success, response.Data.TestCode);
        }

        // Any other packet type yields UnknownError with no test code.
        return (CommunicationResult.UnknownError, null);
    }
}
