/*
 * Drives a Bridgemate server from the client side. Each public command method builds a typed
 * request with the packet builder, sends it through SendAndReceive, and turns the raw reply bytes
 * into a result tuple or a response object. The second byte of each reply (resp[1]) is compared
 * with CommandType values to tell a Nack from the expected reply type or an unexpected one, and
 * Rebuild<T> parses the bytes into the matching packet. Simple commands pass the reply to
 * HandleScalarCommandResponse, while list-style queries parse it themselves. The instance keeps a
 * packet builder made in the constructor and an injected IBm3Services, which ConnectToServiceAsync
 * uses to open the connection. Some operations chain calls, such as the full wipe, which
 * soft-resets before rebooting.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using BellaLin.Bridgemate3.Client.Requests;

using SetNetworkConfigRequest = BellaLin.Bridgemate3.Client.Requests.SetNetworkConfigRequest;
using CommunicationResult = BM3Infrastructure.Enums.CommunicationResult;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;


namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {

        #region Private Fields

        const int MaxRecordsForPutMultiple = 1024;
        const string DevelopEndpoint = "devel";
        const string TestEndpoint = "test";
        const string ProductionEndpoint = "production";
        /// <summary>
        /// These two keys are written into the reboot request's PermanentMtpKey when an MTP change
        /// is made permanent. RebootServerAsync picks one of them from enableMtp.
        /// </summary>
        private const int MTP_PermanentlyOn = 863069474;
        private const int MTP_PermanentlyOff = 863069472;
        public const string Firmware_Serial = "Serial";
        public const string Firmware_Build = "Build";
        private readonly BM3Infrastructure.Services.PacketServices.IPacketBuilder _builder;
        private IBm3Services _bm3Service;
        /// <summary>
        /// 255 is the largest value a byte can hold.
        /// </summary>
        private const byte NoDoubleDummyValue = 255;
        /// <summary>
        /// ErrorLogger and DebugLogger are referenced from an instance field initializer, so they
        /// are static members. Every message logged through this composite goes to both of them.
        /// </summary>
        public CompositeLogger CompositeErrorLogger = new CompositeLogger(new ILoggingService[] { ErrorLogger, DebugLogger });

        #endregion Private Fields

        #region Public Properties

        /// <summary>
        /// Determine whether the packed bytes must also be logged.
        /// </summary>
        public static bool LogBytes { get; set; }

        #endregion Public Properties

        #region Constructors

        /// <summary>
        /// Each instance gets its own PacketBuilder, while the service that carries the connection
        /// is supplied by the caller.
        /// </summary>
        public BM3(IBm3Services service)
        {
            _builder = new BM3Infrastructure.Services.PacketServices.PacketBuilder();
            _bm3Service = service;
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Sends the chosen power mode and returns whatever HandleScalarCommandResponse makes of
        /// the reply, labelled "WifiPower".
        /// </summary>
        public async Task<(CommunicationResult Result, string Message)> WifiPower(WifiPowerRequest.PowerMode mode)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(WifiPower)}({mode})");

            var request = _builder.CreateEmptyPayload<WifiPowerRequest>(CommandType.WifiPower);
            request.Data.Mode = mode;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "WifiPower", null, nameof(WifiPower));
        }

        /// <summary>
        /// Unlike the scalar commands, this method parses the reply itself and always returns a
        /// CurrentWifiNetworkInfo. On any failure it returns a new, empty instance, so callers must
        /// check Result before using the info.
        /// </summary>
        public async Task<(CommunicationResult Result, string Message, CurrentWifiNetworkInfo CurrentWifiNetworkInfo )> GetCurrentWifiNetworkInfo()
        {
            DebugLogger.Debug($"BM3.GetCurrentWifiNetworkInfo()");

            try
            {
                var request = _builder.CreateEmptyPayload<GetCurrentWifiNetworkInfoRequest>(CommandType.GetCurrentWifiNetworkID);
                var resp = await SendAndReceive(request).ConfigureAwait(false);
                if (resp.Length < 1)
                {
                    CompositeErrorLogger.Error("Empty response returned for GetCurrentWifiNetworkInfoRequest");
                    return (CommunicationResult.Error, "Empty response", new CurrentWifiNetworkInfo());
                }

                // Byte 1 of the reply identifies its type. A Nack is parsed only to read its error
                // message.
                if (resp[1] == CommandType.Nack)
                {
                    var packet = Rebuild<NackResponse>(resp);
                    CompositeErrorLogger.Error("Error response returned for WifiGetConfiguredNetworksRequest: " + packet.Data.ErrorMessage);
                    return (CommunicationResult.Error, packet.Data.ErrorMessage, new CurrentWifiNetworkInfo());
                }

                if (resp[1] == CommandType.GetCurrentWifiNetworkID)
                {
                    var packet = Rebuild<GetCurrentWifiNetworkInfoResponse>(resp);
                    return (CommunicationResult.Ok, "", packet.Data.Info);
                }
                else
                {
                    // The reply was well formed but of another command type. The type byte is put
                    // into the message and the result is Invalid rather than Error.
                    var msg = $"Wrong response for {nameof(WifiGetConfiguredNetworksRequest)}: {resp[1]}";
                    CompositeErrorLogger.Warn(msg);
                    return (CommunicationResult.Invalid, msg, new CurrentWifiNetworkInfo());
                }
            }
            catch(Exception x)
            {
                // Any exception, whether from sending or from parsing, becomes an Error tuple
                // carrying the exception message, so this method does not throw to its caller.
                CompositeErrorLogger.Error(x);
                return (CommunicationResult.Error, x.Message, new CurrentWifiNetworkInfo());
            }
        }

        /// <summary>
        /// An empty list comes back for an empty reply, a Nack, or a wrong reply type, so a caller
        /// cannot tell these failures from a server with no configured networks. There is no
        /// try/catch here, so exceptions from SendAndReceive or Rebuild reach the caller.
        /// </summary>
        public async Task<List<string>> GetConfiguredNetworksAsync()
        {
            DebugLogger.Debug($"BM3.GetConfiguredNetworksAsync()");

            var request = _builder.CreateEmptyPayload<WifiGetConfiguredNetworksRequest>(CommandType.GetConfiguredNetworks);
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            if (resp.Length < 1)
            {
                CompositeErrorLogger.Error("Empty response returned for WifiGetConfiguredNetworksRequest");
                return new List<string>();
            }

            if (resp[1] == CommandType.Nack)
            {
                var packet = Rebuild<NackResponse>(resp);
                CompositeErrorLogger.Error("Error response returned for WifiGetConfiguredNetworksRequest: " + packet.Data.ErrorMessage);
                return new List<string>();
            }

            if (resp[1] == CommandType.GetConfiguredNetworks)
            {
                var packet = Rebuild<WifiGetConfiguredNetworksResponse>(resp);
                // The AccessPoints list from the parsed packet is handed back as the result.
                return packet.Data.AccessPoints;
            }
            else
            {
                CompositeErrorLogger.Warn($"Wrong response for {nameof(WifiGetConfiguredNetworksRequest)}: {resp[1]}");
                return new List<string>();
            }
        }

        public async Task<(CommunicationResult Result, string Message)> WifiConnectAsync(string accesspointName)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(WifiConnectAsync)}({accesspointName})");

            // An empty name is rejected with Invalid before anything is sent.
            if (accesspointName.IsNullOrEmpty())
            {
                return (CommunicationResult.Invalid, $"accesspointName parameter may not be empty");
            }

            var request = _builder.CreateEmptyPayload<WifiConnectRequest>(CommandType.WifiConnect);
            request.Data.AccessPointName = accesspointName;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "WifiConnect", null, nameof(WifiConnectAsync));
        }

        public async Task<(CommunicationResult Result, string Message)> WifiDisconnectAsync()
        {
            DebugLogger.Debug($"BM3.WifiDisconnectAsync()");

            // The request is built with CommandType.WifiConnect, and the reply is labelled
            // "WifiConnect".
            var request = _builder.CreateEmptyPayload<WifiDisconnectRequest>(CommandType.WifiConnect);
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "WifiConnect", null, nameof(WifiDisconnectAsync));
        }

        public async Task<(CommunicationResult Result, string Message)> WifiForgetAsync(string accesspointName)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(WifiForgetAsync)}({accesspointName})");
            // Same guard as in WifiConnectAsync: no request goes out without a name.
            if (accesspointName.IsNullOrEmpty())
            {
                return (CommunicationResult.Invalid, $"accesspointName parameter may not be empty");
            }

            var request = _builder.CreateEmptyPayload<WifiForgetRequest>(CommandType.ForgetWifiNetwork);
            request.Data.AccessPointName = accesspointName;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "ForgetWifiNetwork", null, nameof(WifiForgetAsync));
        }

        /// <summary>
        /// netIp and netMask default to 0 while netDefaultGateway defaults to null, and all three
        /// are copied into the request unchanged.
        /// </summary>
        public async Task<(CommunicationResult Result, string Message)> SetNetworkConfigAsync(
                                                                           string accesspointName,
                                                                           string password,
                                                                           SetNetworkConfigRequest.AuthenticationType authenticationType =
                                                                                               SetNetworkConfigRequest.AuthenticationType.WPA,
                                                                           int? netIp = 0,
                                                                           int? netMask = 0,
                                                                           int? netDefaultGateway = null
            )
        {
            // The password is replaced by *** so the debug log never holds the pre-shared key.
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetNetworkConfigAsync)}" +
                              $"('{accesspointName}', '***', {authenticationType}, {netIp}, {netMask}, {netDefaultGateway})");

            var request = _builder.CreateEmptyPayload<SetNetworkConfigRequest>(CommandType.SetWifiNetworkConfig);
            // Null name and password are turned into empty strings before they go into the
            // request.
            request.Data.AccesspointName = accesspointName ?? "";
            request.Data.Authentication = authenticationType;
            request.Data.PreSharedKey = password ?? "";
            request.Data.NetIP = netIp;
            request.Data.NetMask = netMask;
            request.Data.NetDefaultGateway = netDefaultGateway;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "SetWifiNetworkConfig", null, nameof(SetNetworkConfigAsync));
        }

        /// <summary>
        /// Stores the network name and key as two server variables through SetVariablesAsync,
        /// instead of sending a dedicated Wi-Fi command.
        /// </summary>
        public async Task<(CommunicationResult Result, string Message)> SetWifiNetworkDataAsync(string accesspointName, string password = "")
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetWifiNetworkDataAsync)}({accesspointName}, ***)");

            try
            {
                if (accesspointName.IsNullOrEmpty())
                {
                    return (CommunicationResult.Invalid, $"Empty accesspoint name passed.");
                }

                if (password == null)
                {
                    // A null password is turned into an empty string, so an open network can be
                    // stored with the "WifiPSK" variable left empty.
                    password = string.Empty;
                }

                var variables = new Dictionary<string, string>
                                {
                                    {"WifiNetworkName", accesspointName},
                                    {"WifiPSK",password }
                                };
                // The tuple from SetVariablesAsync is returned as is. Only exceptions are caught
                // below and turned into an Error tuple.
                return await SetVariablesAsync(variables);
            }
            catch (Exception x)
            {
                CompositeErrorLogger.Error(x);
                return (CommunicationResult.Error, x.Message);
            }
        }

        public async Task<(CommunicationResult Result, string Message)> StartWifiScanAsync(byte? timeOutInSeconds = null)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(StartWifiScanAsync)}({timeOutInSeconds})");

            var request = _builder.CreateEmptyPayload<StartWifiScanRequest>(CommandType.StartWifiScan);
            // A null timeout is placed in the request as null.
            request.Data.TimeoutInSeconds = timeOutInSeconds;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "StartWifiScan", null, nameof(StartWifiScanAsync));
        }

        public async Task<(CommunicationResult Result, string Message)> StopWifiScanAsync()
        {
            DebugLogger.Debug($"BM3.StopWifiScanAsync()");
            var request = _builder.CreateEmptyPayload<StopWifiScanRequest>(CommandType.StopWifiScan);
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            return HandleScalarCommandResponse(resp, "StopWifiScan", null, nameof(StopWifiScanAsync));
        }

        /// <summary>
        /// Each entry is an SSID, a signal strength and an open flag. The list is sorted by
        /// strength, highest first.
        /// </summary>
        public async Task<(CommunicationResult Result, List<(string SSID, int Strength, bool IsOpen)> ApData)>
                   GetWifiScanResultsAsync()
        {
            DebugLogger.Debug($"BM3.GetWifiScanResultsAsync()");

            var request = _builder.CreateEmptyPayload<GetWifiScanResultsRequest>(CommandType.GetWifiScanResults);
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            // A reply shorter than two bytes has no type byte at resp[1]. It throws, with the
            // bytes shown as dash-separated hex.
            if (resp.Length < 2)
            {
                throw new Exception("Invalid response on GetWifiScanResultsAsync: " + BitConverter.ToString(resp));
            }

            if (resp[1] == CommandType.Nack)
            {
                // The Nack is parsed but its message is not used; the caller gets Invalid and an
                // empty list.
                var packet = Rebuild<NackResponse>(resp);
                return (CommunicationResult.Invalid, new List<(string SSID, int Strength, bool IsOpen)>());
            }

            if (resp[1] == CommandType.GetWifiScanResults)
            {
                // Strengths arriving as 40, 75 and 60 are returned in the order 75, 60, 40.
                var orderedList = Rebuild<GetWifiScanResponse>(resp).Data.ApData
                                                                         .OrderByDescending(data => data.Item2)
                                                                         .ToList();
                
                return (CommunicationResult.Ok, orderedList);
            }

            // A reply of any other type gives Error with an empty list, so the three outcomes
            // differ only in Result.
            return (CommunicationResult.Error, new List<(string SSID, int Strength, bool IsOpen)>());
        }

        /// <returns>Indicates whether the connection was succesfull</returns>
        public async Task<(CommunicationResult Result, string Message)> ConnectToServiceAsync()
        {
            DebugLogger.Debug($"BM3.ConnectToServiceAsync()");

            // The service first opens the connection; a heartbeat then checks that the server
            // answers.
            var connected = await _bm3Service.ConnectToServiceAsync().ConfigureAwait(false);
            if (connected)
            {
                try
                {
                    // The current tick count serves as a value the server must echo back. Only an
                    // exact match in Item2 of the heartbeat result counts as success.
                    var ticks = DateTime.Now.Ticks;
                    var resp=  await HeartbeatAsync(ticks);
                    if (resp.Item2 == ticks)
                    {
                        return (CommunicationResult.Ok, "Connection successful");
                    }
                    return (CommunicationResult.Failed, "Connection failed.");
                }
                catch (Exception x)
                {
                    // A heartbeat that throws is reported as Failed with the exception message
                    // instead of propagating.
                    return (CommunicationResult.Failed, x.Message);
                }

            }
            // Every path inside the connected branch returns, so this line is reached only when
            // connected is false. It therefore yields Failed.
            return connected ? (CommunicationResult.Ok, "Connection successfull")
                : (CommunicationResult.Failed, "Connection failed");
        }

        /// <summary>
        /// Any result other than Ok is turned into an exception, so a caller that gets a tuple back
        /// always gets an Ok one.
        /// </summary>
        public async Task<(CommunicationResult Result, string Message)> SoftResetAsync(SoftResetRequest.ResetType resetType = SoftResetRequest.ResetType.KeepPersistentData)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SoftResetAsync)}({resetType})");

            var request = _builder.CreateEmptyPayload<SoftResetRequest>(CommandType.SoftReset);
            request.Data.ResetOption = resetType;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            (CommunicationResult Result, string Message) result = HandleScalarCommandResponse(resp, "SoftResetRequest", null, nameof(SoftResetAsync));
            if (result.Result != CommunicationResult.Ok)
            {
                throw new Exception("Soft reset failed.");
            }
            return result;
        }

        public async Task<(CommunicationResult Result, string Message)> RebootServerWithFullDataWipeAsync()
        {
            DebugLogger.Debug($"BM3.RebootServerWithFullDataWipeAsync()");

            // The soft-reset tuple is not used. If the reset fails, SoftResetAsync throws and the
            // reboot below is never sent. The reboot uses (false, false), meaning Reboot with no
            // MTP change.
            await SoftResetAsync(SoftResetRequest.ResetType.FullSystemCleanup).ConfigureAwait(false);
            return await RebootServerAsync(false, false).ConfigureAwait(false);
        }

        /// <summary>
        /// Reboots the system.
        /// </summary>
        /// <param name="enableMtp">whether to enable MTP for a single reboot-cycle</param>
        /// <param name="mtpPermantentChange">
        /// whether to make the MTP setting permanent: permanently on when enableMtp is true, otherwise permanently off.
        /// </param>
        public async Task<(CommunicationResult Result, string Message)> RebootServerAsync(bool enableMtp = false,
                                                                                          bool mtpPermantentChange = false)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(RebootServerAsync)}({nameof(enableMtp)}: {enableMtp}, {nameof(mtpPermantentChange)}: {mtpPermantentChange})");

            // The reboot is sent with CommandType.SuspendToRam; the options byte carries the
            // actual maintenance action.
            var request = _builder.CreateEmptyPayload<RebootRequest>(CommandType.SuspendToRam);
            // The MTP flag is set whenever either argument is true, so the condition equals
            // enableMtp || mtpPermantentChange. With enableMtp false and mtpPermantentChange true,
            // the request still carries EnableMTP, and the off key (MTP_PermanentlyOff) makes the change
            // permanent. For (false, false) the request carries Reboot alone.
            var options = (enableMtp || !enableMtp && mtpPermantentChange)
                ? SystemMaintenanceOption.Reboot | SystemMaintenanceOption.EnableMTP
                : SystemMaintenanceOption.Reboot;
            // RebootOptions is a byte, so the flag value is cast to a byte here.
            request.Data.RebootOptions = (byte)options;
            // Without a permanent change no key is written, and the request keeps its default key
            // value. (true, false) therefore enables MTP for one reboot only.
            if (mtpPermantentChange)
            {
                // With (true, true) the on key is sent; with (false, true) the off key is sent.
                request.Data.PermanentMtpKey = (enableMtp) ? MTP_PermanentlyOn : MTP_PermanentlyOff;
            }
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            // The reply is labelled "SystemMaintenanceRequest" when passed to
            // HandleScalarCommandResponse.
            return HandleScalarCommandResponse(resp, "SystemMaintenanceRequest", null, nameof(RebootServerAsync));
        }


        /// <summary>
        /// Shuts down the Bridgemate server
        /// </summary>
        public async Task<(CommunicationResult Result, string Message)> ShutDownServerAsync()
        {
            DebugLogger.Debug($"BM3.ShutDownServerAsync()");

            // Shutdown uses the same request type and command as reboot; only the options byte
            // differs.
            var request = _builder.CreateEmptyPayload<RebootRequest>(CommandType.SuspendToRam);
            // ShutDown is sent without the Reboot flag, so the server gets no restart request.
            request.Data.RebootOptions =  (byte)SystemMaintenanceOption.ShutDown;
            var resp = await SendAndReceive(request).ConfigureAwait(false);
            // The reply is labelled "SystemMaintenanceRequest", the same label the reboot uses.
            return HandleScalarCommandResponse(resp, "SystemMaintenanceRequest", null, nameof(ShutDownServerAsync));
        }


        /// <summary>
        /// Performs a system update operation on the server.
        /// </summary>
        public async Task<BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse> SystemUpdateAsync(
            BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction updateAction =
                            BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.CheckAndApply,
            BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateMethod updateMethod =
                            BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateMethod.MTP,
            string parameter = "")
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SystemUpdateAsync)}({nameof(updateAction)}: {updateAction}, {nameof(updateMethod)}: {updateMethod}," +
                              $" {nameof(parameter)}: '{parameter}')");

            // The error response is built before the request is sent, so its DateTime is the start
            // time of the call. Every failure path fills in ResultDetail and returns this same
            // object.
            var errorResponse =
            new BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse
            {
                DateTime = DateTime.Now,
                UpdateResult = BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse.SystemUpdateResult.Error,
                ResultDetail = "Unknown error"
            };

            try
            {
                var request = _builder.CreateEmptyPayload<BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest>(CommandType.UpdateRequest);
                request.Data.UpdateMethod = updateMethod;
                request.Data.UpdateAction = updateAction;
                request.Data.Parameter = parameter;
                var resp = await SendAndReceive(request).ConfigureAwait(false);
                // A dedicated UpdateRequest reply and a generic ScalarResponse are both accepted.
                // Which branch follows depends on the requested action, not on which of the two
                // came back.
                if (resp[1] == CommandType.UpdateRequest || resp[1] == CommandType.ScalarResponse)
                {
                    if (updateAction == BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.CheckAndApply
                        || updateAction == BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.Check
                        || updateAction == BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.Download)
                    {
                        (CommunicationResult Result, string Message) scalar = HandleScalarCommandResponse(resp, "UpdateRequest", null, nameof(SystemUpdateAsync));
                        // A non-Ok scalar result is returned as the prepared error response with
                        // the scalar message. An Ok result becomes a fresh response marked
                        // Executed, with the same message as detail.
                        if (scalar.Result != CommunicationResult.Ok)
                        {
                            errorResponse.ResultDetail = scalar.Message;
                            return errorResponse;
                        }
                        return new BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse
                               {
                                    DateTime = new DateTime(DateTime.Now.Ticks),
                                    ResultDetail = scalar.Message,
                                    UpdateResult = BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse.SystemUpdateResult.Executed
                               };
                    }
                    if (updateAction == BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.Inquiry)
                    {
                        // Only Inquiry parses the full SystemUpdateResponse from the reply. The
                        // null-conditional gives null when Rebuild returns null, and that case is
                        // reported as a parse error.
                        var data = Rebuild<BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse>(resp)?.Data;
                        if (data is null)
                        {
                            errorResponse.UpdateResult = BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse.SystemUpdateResult.Error;
                            errorResponse.ResultDetail = "Error when parsing response";
                            return errorResponse;
                        }
                        return data;
                    }
                    // Any action other than Check, CheckAndApply, Download or Inquiry throws here.
                    // The catch below turns this into the error response, with the exception
                    // message as ResultDetail.
                    throw new InvalidOperationException($"Invalid update action: {updateAction}");

                }

                if (resp[1] == CommandType.Nack)
                {
                    (CommunicationResult Result, string Message) scalar = HandleScalarCommandResponse(resp, "UpdateRequest", null, nameof(SystemUpdateAsync));
                    errorResponse.ResultDetail = scalar.Message;
                    return errorResponse;
                }

                // Any other type byte is reported by value in the detail, for example "Unknown
                // response type: 7".
                errorResponse.ResultDetail = $"Unknown response type: {resp[1]}";
                return errorResponse;
            }
            catch (Exception x)
            {
                // Exceptions from building, sending, parsing or an unknown action all end here.
                // The caller always gets a SystemUpdateResponse rather than an exception.
                errorResponse.ResultDetail = x.Message;
                return errorResponse;
            }
        }

        #endregion Public Methods
    }
}
