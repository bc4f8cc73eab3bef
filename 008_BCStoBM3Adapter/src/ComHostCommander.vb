Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Bridgemate3.Client.Requests
Imports BellaLin.Bridgemate3.Client.Responses
Imports BellaLin.Bridgemate3.Client.Threadsicher
Imports BellaLin.Framework.Net5.Interfaces
Imports BellaLin.Framework.Net5.Logging
Imports CommunicationResult = BM3Infrastructure.Enums.CommunicationResult
Imports ComCommunicationResult=BCStoBM3Adapter.Enums.ComCommunicationResult
Imports DeviceRegistrationResult = BM3Infrastructure.Enums.DeviceRegistrationResult

<ComClass(ComHostCommander.ClassId, ComHostCommander.InterfaceId, ComHostCommander.EventsId)>
Partial Public Class ComHostCommander

  Public Sub New()
    ' Any client that creates this class directly, COM clients included, gets
    ' NotSupportedException. Working instances come only from the constructor that takes a BM3.
    Throw New NotSupportedException("Please get this class from the ComCommunicator.")
  End Sub

  ''' <summary>
  ''' These three GUIDs are the COM identity of the class, its interface and its events. Registered
  ''' COM clients bind to them, so changing any of them breaks those clients until they are
  ''' re-registered.
  ''' </summary>
  Public Const ClassId As String = "362519b0-017b-469c-8c69-ed4268f107e8"
  Public Const InterfaceId As String = "a5abbf56-2f66-4b73-b14c-43ee4c33bb87"
  Public Const EventsId As String = "4c9a40c1-7476-4cb4-a24b-857e30a14090"

#Region "loading and initialization"

  Public Sub New(ByVal bm3 As BM3)
    DebugLogger.Debug("Enter constructor")
    ' Every command dereferences _bm3, so a null value is rejected here rather than failing in the
    ' first call.
    If (bm3 Is Nothing) Then Throw New ArgumentNullException("bm3")
    _bm3 = bm3

  End Sub

  ''' <summary>
  ''' This property is hidden from COM because BM3 is a .NET client type. It is meant only for .NET
  ''' callers.
  ''' </summary>
  <ComVisible(False)> Public ReadOnly Property BM3 As BM3
    Get
      Return _bm3
    End Get
  End Property


#End Region ' loading
#Region "Static Properties and Fields"

  ''' <summary>
  ''' These loggers are shared by all instances. Debug tracing goes through ILoggingService, while
  ''' errors go to the NLog logger named ErrorLogger.
  ''' </summary>
  Public Shared DebugLogger As ILoggingService = LoggingProvider.GetLogger("ComHostCommander")
  Public Shared ErrorLogger As NLog.Logger = NLog.LogManager.GetLogger("ErrorLogger")

#End Region ' Static
#Region "Properties"

  Private _bm3 As BM3
  Private _LastError As String

  ''' <summary>
  ''' Commands that run through ExecuteAsync or GetAsync clear this value first. Read it straight
  ''' after the call it belongs to.
  ''' </summary>
  Property LastError As String
    Get
      Return _LastError
    End Get
    Set(ByVal value As String)
      _LastError = value
    End Set
  End Property

  Private _LastErrorCode As Enums.ComCommunicationResult

  Property LastErrorCode As Enums.ComCommunicationResult
    Get
      Return _LastErrorCode
    End Get
    Set(ByVal value As Enums.ComCommunicationResult)
      _LastErrorCode = value
    End Set
  End Property

  ' special value to indicate that dd is not calculated yet
  Public Const NoDoubleDummyValue As Byte = 255

#End Region ' Properties

#Region "Implementation of interface _ComHostCommander"

#Region "Minimal Set of Server Commands"

  Public Function Connect() As Enums.ComCommunicationResult
    Dim MethodName As String = "Connect"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    ' Reading .Result blocks the calling thread until the server call completes. COM callers
    ' therefore see a plain synchronous method. The same pattern is used by every command below.
    Return ExecuteAsync(Function() _bm3.ConnectToServiceAsync()).Result

  End Function


  ''' <summary>
  ''' Reboot the server an optionally enable or disable the Smt setting in the BIOS of the Embedded PC
  ''' </summary>
  ''' <param name="enableMTP">if set to <c>true</c> then [enable MTP].</param>
  ''' <param name="permanentSmtState">This parameter is only significant if enableMTP is set to <c>true</c>. Keep set to false in the response to this rquest.</param>
  ''' <returns>The command result.</returns>
  Public Function Reboot(Optional ByVal enableMTP As Boolean = False, Optional ByVal permanentSmtState As Boolean = False) _
    As Enums.ComCommunicationResult
    Dim MethodName As String = "Reboot"
    Dim LogEntry As String = $"{MethodName}(enableMTP:={enableMTP}, permanentSmtState:={permanentSmtState})"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.RebootServerAsync(enableMTP, permanentSmtState)).Result

  End Function


  ''' <summary>
  ''' Reboots the server with data wipe.
  ''' </summary>
  ''' <returns>status of the operation</returns>
  Public Function RebootServerWithFullDataWipe() As Enums.ComCommunicationResult
    Dim MethodName As String = "RebootServerWithFullDataWipe"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.RebootServerWithFullDataWipeAsync()).Result
  End Function


  ''' <summary>
  ''' Performs a server reset. This is not a shutdown of the server, when the command completes the server
  ''' is running again. After a successful Reset command, the client must either reconnect to, or reestablish the server's discovered
  ''' status. The server will not accept any client requests until this happens. If the server was not attached to a network this will be
  ''' handled automatically by this function. If the server was attached to a network then it will be transparent to the client.
  ''' </summary>
  ''' <param name="resetType">Type of the reset to perform, determine which data won't be deleted</param>
  ''' <returns>status of the operation</returns>
  Public Function SoftReset(Optional ByVal resetType As Enums.ResetType = Enums.ResetType.KeepPersistentData) _
    As Enums.ComCommunicationResult
    Dim MethodName As String = "SoftReset"
    Dim LogEntry As String = $"{MethodName}(resetType:={resetType})"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.SoftResetAsync(resetType)).Result

  End Function


  ''' <summary>
  ''' Enables the byte logging.
  ''' </summary>
  ''' <remarks>Enabling byte logging may significantly impact CPU and Memory Usage. Only enable for debugging / diagnostic purposes</remarks>
  Public Sub EnableByteLogging()
    Dim MethodName As String = "EnableByteLogging"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    BM3.LogBytes = True

  End Sub


  ''' <summary>
  ''' Disables the byte logging.
  ''' </summary>
  Public Sub DisableByteLogging()
    Dim MethodName As String = "DisableByteLogging"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    BM3.LogBytes = False

  End Sub

  ''' <summary>
  ''' Returns in ServerInfoResponse information about the BM3 Server
  ''' </summary>
  ''' <returns>information about the BM3 Server</returns>
  Public Function GetServerInfoResponse() As ComServerInfoResponse2
    Dim MethodName As String = "GetServerInfoResponse"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)

    Dim result = GetAsync(Function() _bm3.GetServerInfoAsync()).Result
    Return New ComServerInfoResponse2(result.ServerVersion, result.ProtocolVersion, result.HardwareVersion,
                                      result.FirmwareProperties, result.ServerOptions)
  End Function

#End Region ' Minimal Command Set

#Region "Registration"

  Function RegisterServer(ByVal clubId As String, ByVal verificationCode As String) As Enums.ComCommunicationResult
    Dim MethodName As String = "RegisterServer"
    ' The verification code is masked in the log so it never reaches the debug output. The club id
    ' is logged as given.
    Dim LogEntry As String = $"{MethodName}(clubId:='{clubId}', verificationCode:='***')"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.RegisterServer(clubId, verificationCode)).Result
  End Function

  ''' <summary>
  ''' Un-registers the server.
  ''' </summary>
  ''' <param name="clubId">The club identifier.</param>
  ''' <param name="verificationCode">The verification code.</param>
  ''' <returns>The command result</returns>
  Function UnregisterServer(ByVal clubId As String, ByVal verificationCode As String) _
    As Enums.ComCommunicationResult
    Dim MethodName As String = "UnregisterServer"
    ' The verification code is masked here for the same reason as in RegisterServer.
    Dim LogEntry As String = $"{MethodName}(clubId:='{clubId}', verificationCode:='***')"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.UnregisterServer(clubId, verificationCode)).Result
  End Function

  ''' <summary>
  ''' Gets the Server registration information
  ''' </summary>
  ''' <returns>The command result</returns>
  Function GetServerRegistrationInfo() As ComServerRegistrationInfo
    Dim MethodName As String = "GetServerRegistrationInfo"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)

    ' This is the only method here that catches exceptions. A failure is written to both loggers
    ' and returned as Nothing, so COM callers must check for Nothing instead of expecting an error
    ' code.
    Try
      Dim response = GetAsync(Function() _bm3.GetServerRegistrationInformation()).Result

      Return New ComServerRegistrationInfo(response.result, response.clubId, response.clubName,
                                           response.lastMessage)
    Catch e As Exception
      ErrorLogger.Error($"Exception in {MethodName}")
      DebugLogger.Error($"Exception in {MethodName}")
      ErrorLogger.Error(e)
      Return Nothing
    End Try
  End Function

#End Region ' Registration

#Region "Clock"

  ''' <summary>
  ''' Sets the server time to current UTC time (server must be connected).
  ''' Attention Note that the time is reset after Reboot.
  ''' </summary>
  ''' <returns>status of the operation</returns>
  Public Function SetServerTimeToUTCNow() As Enums.ComCommunicationResult

    Dim MethodName As String = "SetServerTimeToUTCNow"

    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)

    Return ExecuteAsync(Function() _bm3.SetDateTime(Nothing, "")).Result

  End Function

  ''' <summary>
  ''' Sends a heart beat to the server.
  ''' </summary>
  ''' <param name="TimeStamp">The time stamp.</param>
  Function HeartBeat(ByVal TimeStamp As DateTime) As Enums.ComCommunicationResult
    Dim MethodName As String = "HeartBeat"
    Dim LogEntry As String = $"{MethodName}(TimeStamp:={TimeStamp})"

    DebugLogger.Debug(LogEntry)
    Dim result = GetAsync(Function() _bm3.HeartbeatAsync(TimeStamp.Ticks)).Result

    ' Only Executed counts as success. Every other result goes through HandleError with an empty
    ' message.
    If (result.Item1 = CommunicationResult.Executed) Then
      Return Enums.ComCommunicationResult.Executed
    Else
      Return HandleError((result.Item1, ""))
    End If

  End Function

#End Region


#Region "System Update"

  ''' <summary>
  ''' Performs a system software update. If a DVD is inserted the system
  ''' will update from the DVD provided the iso file is valid for this system.
  ''' If no DVD is inserted, then the system will connect a to the internet
  ''' to query for updates appropriate for this system and download and
  ''' perform and update if necessary. MUST BE CONNECTED TO RECEIVE RESPONSE
  ''' THE RESPONSE RECEIVED DOES NOT IMPLY SUCCESS!!! ONLY THE PROTOCOL WAS
  ''' PERFORMED CORRECTLY PLEASE VERIFY AFTER A REBOOT THAT THE DESIRED
  ''' UPDATE WAS CORRECTLY APPLIED AND IS RUNNING OR IS EXPECTED IF NO UPDATE
  ''' WAS REQUESTED.
  ''' </summary>
  ''' <param name="updateAction">The update action.</param>
  ''' <param name="updateMethod">The update method.</param>
  ''' <param name="parameter">depends on updateMethod</param>
  ''' <returns>status of the operation</returns>
  ''' 
  ''' Note: This function no longer throws exceptions, if it fails please check
  ''' the results for the LastError and LastErrorCode.
  Function SystemUpdate(Optional ByVal updateAction As Enums.SystemUpdateAction = Enums.SystemUpdateAction.CheckAndApply,
                        Optional ByVal updateMethod As Enums.SystemUpdateMethod = Enums.SystemUpdateMethod.MTP,
                        Optional ByVal parameter As String = "") As ComSystemUpdateResponse

    Dim MethodName As String = "SystemUpdate"
    ' The parameter is logged in full, so its contents appear in the debug log.
    Dim LogEntry As String = String.Format("{0}(updateAction:={1}, updateMethod:={2}, parameter:='{3}')", MethodName,
                                           updateAction, updateMethod, parameter)

    ' GetAsync below clears LastError and LastErrorCode again, as it and ExecuteAsync do for every
    ' command that runs through them.
    ClearErrors()

    DebugLogger.Debug(LogEntry)

    ' The server only confirms the update protocol here. Whether the update was applied must be
    ' checked after a reboot.
    Dim result = GetAsync(Function() _bm3.SystemUpdateAsync(updateAction, updateMethod, parameter)).Result
    Return New ComSystemUpdateResponse(result)
  End Function

#End Region ' System Update


#Region "Support for manufacturing"

  ''' <summary>
  ''' Remote controlling the wifi unit.
  ''' </summary>
  ''' <param name="testCode">Indicates the type of testing to perform.</param>
  ''' <param name="channel">
  ''' Indicates the channel frequency in MHz. 1 through 14 for 2.4 ghz band; 36 through 165 for 5 ghz band
  ''' </param>
  ''' <param name="bandwith">Indicates the bandwidth that the hardware is to operate in</param>
  ''' <param name="giValue">Only used when testCode is set to 4</param>
  ''' <param name="power">Indicates the output power of the tranmitter or receive sensitivity of the receiver</param>
  ''' <param name="mode">Only used when testCode is set to 4</param>
  ''' <param name="numberOfPackets">definied by mode</param>
  ''' <returns>command result</returns>
  Public Function WifiCertificationTest(ByVal testCode As Enums.ComWifiTestCommandTestCode, ByVal channel As Byte,
    ByVal bandwith As Enums.ComWifiTestBandwidth, ByVal giValue As Enums.ComWifiTestGiValue, ByVal power As Byte,
    ByVal mode As Enums.ComWifiTestMode, ByVal numberOfPackets As Integer) As Enums.ComWifiTestCommandTestCode

    Dim MethodName As String = "WifiCertificationTest"
    Dim LogEntry As String = String.Format(
      "{0}(testCode:={1}, channel:={2}, bandwith:={3}, giValue:={4}, power:={5}, mode:={6}, numberOfPackets:={7})",
       MethodName, testCode, channel, bandwith, giValue, power, mode, numberOfPackets)
    DebugLogger.Debug(LogEntry)

    ' The Com enums are converted to the client enums with CType, which maps by underlying number.
    ' Each Com value must keep the same number as its client counterpart, or the server gets a
    ' different setting.
    Dim result = GetAsync(Function() _bm3.WifiCertificationTest(CType(testCode, WifiCertificationRequest.WifiTestCommandTestCode), channel,
                                                                     CType(bandwith, WifiCertificationRequest.WifiTestBandwidth),
                                                                     CType(giValue, WifiCertificationRequest.WifiTestGiValue), power,
                                                                     CType(mode,
                                                                           WifiCertificationRequest.WifiTestMode), numberOfPackets)).Result
    ' Any result other than Executed is passed to HandleError and reported as the Error test code.
    ' The communication result itself is not returned.
    If result.Item1 <> CommunicationResult.Executed Then
      HandleError((result.Item1, ""))
      Return Enums.ComWifiTestCommandTestCode.Error
    Else
      ' A missing TestCode is reported as Error. The server's code is then mapped back to the Com
      ' enum by number.
      Return If(result.Item2.HasValue, CType(result.Item2.Value, Enums.ComWifiTestCommandTestCode), Enums.ComWifiTestCommandTestCode.Error)
    End If

  End Function

#End Region


#Region "Manage of server varaibles"

  ''' <summary>
  ''' The array is only read and never reassigned. If it is Nothing, reading Length for the log line
  ''' throws before any server call.
  ''' </summary>
  Function GetServerVariables(ByRef variableNames As String()) As String()

    Dim MethodName As String = "GetServerVariables"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2})", MethodName, NameOf(variableNames), variableNames.Length)

    DebugLogger.Debug(LogEntry)
    Dim variables As New List(Of String)()
    variables.AddRange(variableNames)
    Dim result = GetAsync(Function() _bm3.GetVariablesAsync(variables)).Result
    ' Item1 is the success flag, Item2 the error text and Item3 the values.
    Dim success = result.Item1
    Dim values = result.Item3

    If (Not success) Then
      ' Any failure is reported as EntryDoesNotExist, whatever the cause. The server's own message
      ' is kept in LastError. On success both properties stay as GetAsync cleared them.
      LastErrorCode = Enums.ComCommunicationResult.EntryDoesNotExist
      LastError = result.Item2
    End If

    ' The values are returned even when the call failed, so check LastErrorCode before trusting
    ' them.
    Return values.ToArray()

  End Function

  Function RemoveServerVariables(ByRef variableNames As String()) As Enums.ComCommunicationResult

    Dim MethodName As String = "RemoveServerVariables"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2})", MethodName, NameOf(variableNames), variableNames.Length)

    DebugLogger.Debug(LogEntry)
    Dim variables As New List(Of String)()
    variables.AddRange(variableNames)
    Dim result = ExecuteAsync(Function() _bm3.RemoveVariables(variables)).Result
    ' ExecuteAsync has cleared both, so a successful removal leaves no error; a failure keeps its
    ' code and gets this fixed text.
    If (result <> Enums.ComCommunicationResult.Executed) Then
      LastErrorCode = result
      LastError = "Removing variables failed."
    End If
    Return result

  End Function

  Function SetServerVariables(ByRef keyValuePairs() As String) As Enums.ComCommunicationResult

    Dim MethodName As String = "SetServerVariables"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2})", MethodName, NameOf(keyValuePairs), keyValuePairs.Length)

    DebugLogger.Debug(LogEntry)
    Dim variables = ConvertSettingsToDictionary(keyValuePairs)

    Return ExecuteAsync(Function() _bm3.SetVariablesAsync(variables)).Result


  End Function


#End Region ' server variables

#Region "updating mode"

  Function BeginUpdate() As Enums.ComCommunicationResult
    Dim MethodName As String = "BeginUpdate"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)

    Return ExecuteAsync(Function() _bm3.BeginUpdateAsync()).Result

  End Function

  Function EndUpdate() As Enums.ComCommunicationResult
    Dim MethodName As String = "EndUpdate"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.EndUpdateAsync()).Result
  End Function

  Function CancelUpdate() As Enums.ComCommunicationResult
    Dim MethodName As String = "CancelUpdate"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)

    Return ExecuteAsync(Function() _bm3.CancelUpdateAsync()).Result

  End Function

#End Region ' updating mode


#Region "events"

  ''' <summary>
  ''' Updates the events in bulk. The existing list will be completely replaced.
  ''' </summary>
  ''' <param name="sessions">The sessions.</param>
  ''' <param name="chunkSize">Maximum quantity of sessions per request, server default is applied if 0 [default] is given.</param>
  ''' <returns>result of the request</returns>
  Function PutEvent(ByRef sessions() As ComEventResponse, Optional ByVal chunkSize As Integer = 0) As _
    Enums.ComCommunicationResult

    Dim MethodName As String = "PutEvent"
    ' A Nothing array throws while Length is read for the log line, before anything is sent.
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2}, {3}:={4})", MethodName, NameOf(sessions), sessions.Length,
                                           "chunkSize", chunkSize)

    DebugLogger.Debug(LogEntry)

    ' This query is deferred. It is evaluated when the SessionListModel is filled from it, so the
    ' array is read at that point and not here. Only Guid, EventName and EventDate are sent for each
    ' session.
    Dim models = From session In sessions
                 Select New BellaLin.Bridgemate3.Infrastructure.Models.SessionModel() _
                 With {
                   .SessionGuid = session.Guid,
                   .Name = session.EventName,
                   .EventDate = session.EventDate
                 }
    Return ExecuteAsync(Function() _bm3.PutMultipleSessionsAsync(New BellaLin.Bridgemate3.Infrastructure.Models.SessionListModel(models), chunkSize)).Result

  End Function


  ''' <summary>
  ''' Finds the event.
  ''' </summary>
  ''' <param name="Guid">The id.</param>
  ''' <returns></returns>
  Public Function FindEvent(ByVal [Guid] As String) As ComEventResponse

    Dim MethodName As String = "FindEvent"
    Dim LogEntry As String = String.Format("{0}({1}:='{2}')", MethodName, "Guid", [Guid])

    DebugLogger.Debug(LogEntry)
    Dim session = GetAsync(Function() _bm3.FindEventAsync([Guid])).Result
    Return New ComEventResponse(session)

  End Function

  ''' <summary>
  ''' Gets all events.
  ''' </summary>
  ''' <returns>array of events</returns>
  Public Function GetEvents() As ComEventResponse()

    Dim MethodName As String = "GetEvents"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    Dim sessions = GetAsync(Function() _bm3.GetEventsAsync()).Result
    ' When the server returns Nothing, the caller gets an empty array rather than Nothing.
    If (sessions IsNot Nothing) Then
      Return (From ev In sessions Select New ComEventResponse(ev)).ToArray()
    Else
      Return {}
    End If
  End Function

  ''' <summary>
  ''' Deletes the event.
  ''' </summary>
  ''' <param name="Guid">The id.</param>
  ''' <returns>Result of the request</returns>
  Public Function DeleteEvent(ByVal [Guid] As String) As Enums.ComCommunicationResult

    Dim MethodName As String = "DeleteEvent"
    Dim LogEntry As String = String.Format("{0}({1}:='{2}')", MethodName, "Guid", [Guid])

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.DeleteEventAsync([Guid])).Result

  End Function

#End Region

#Region "Section Settings"

  Function PutSection(ByRef sections() As ComSection2, Optional ByVal chunkSize As Integer = 0) As _
    Enums.ComCommunicationResult

    Dim MethodName As String = "PutSection"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2}, {3}:={4})", MethodName, NameOf(sections), sections.Length,
                                           "chunkSize", chunkSize)

    DebugLogger.Debug(LogEntry)

    ' This query is deferred as well. GetModel runs for each section only when the
    ' SectionListModel is filled from the models inside the call.
    Dim models = From sect In sections Select sect.GetModel
    Return ExecuteAsync(Function() _bm3.PutMultipleSectionsAsync(New BellaLin.Bridgemate3.Infrastructure.Models.SectionListModel(models), chunkSize)).Result

  End Function

  Public Function GetSection() As ComSection2()

    Dim MethodName As String = "GetSection"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    Dim sections = GetAsync(Function() _bm3.GetSectionsAsync()).Result
    Return (From model In sections
            Select New ComSection2(model)).ToArray()

  End Function

  Public Function DeleteSection(ByVal SectionLetterID As String) As Enums.ComCommunicationResult

    Dim MethodName As String = "DeleteSection"
    Dim LogEntry As String = String.Format("{0}({1}:='{2}')", MethodName, "SectionLetterID", SectionLetterID)

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.DeleteSectionAsync(SectionLetterID)).Result

  End Function


#End Region

#Region "Scoring Group settings"

  Function PutScoringGoup(ByRef scoringGroups() As ComScoringGroup, Optional ByVal chunkSize As Integer = 0) As _
    Enums.ComCommunicationResult

    Dim MethodName As String = "PutScoringGoup"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2}, {3}:={4})", MethodName, NameOf(scoringGroups),
                                           scoringGroups.Length, "chunkSize", chunkSize)

    DebugLogger.Debug(LogEntry)

    ' This query is deferred as well. GetScoringGroupModel runs for each group only when the
    ' server call enumerates the models.
    Dim models = From sg In scoringGroups Select sg.GetScoringGroupModel
    Return ExecuteAsync(Function() _bm3.PutMultipleScoringGroupsAsync(New BellaLin.Bridgemate3.Infrastructure.Models.ScoringGroupListModel(models), chunkSize)).Result

  End Function

  Function GetScoringGroup() As ComScoringGroup()
    Dim MethodName As String = "GetScoringGroup"
    Dim LogEntry As String = $"{MethodName}()"

    DebugLogger.Debug(LogEntry)
    Dim result = GetAsync(Function() _bm3.GetScoringGroupsAsync()).Result
    ' As in GetEvents, a Nothing result becomes an empty array for the COM caller.
    If (result IsNot Nothing) Then
      Return (From model In result Select New ComScoringGroup(model)).ToArray()
    Else
      Return {}
    End If
  End Function

  Public Function DeleteScoringGroup(ByVal ID As Integer) As Enums.ComCommunicationResult

    Dim MethodName As String = "DeleteScoringGroup"
    Dim LogEntry As String = String.Format("{0}({1}:={2})", MethodName, "ID", ID)

    DebugLogger.Debug(LogEntry)
    Return ExecuteAsync(Function() _bm3.DeleteScoringGroupAsync(ID)).Result

  End Function

#End Region

#Region "Bridge table settings"

  Function PutBridgeTable(ByRef bridgeTables() As ComBridgeTable, Optional chunkSize As Integer = 0) As _
    Enums.ComCommunicationResult

    Dim MethodName As String = "PutBridgeTable"
    Dim LogEntry As String = String.Format("{0}({1}.Count:={2}, {3}:={4})", MethodName, NameOf(bridgeTables),
                                           bridgeTables.Length, "chunkSize", chunkSize)

    DebugLogger.Debug(LogEntry)

    ' Only the section letter and the table number are sent for each table. Any other data on
    ' ComBridgeTable is not transferred.
    Dim models = From bt In bridgeTables Select New BellaLin.Bridgemate3.Infrastructure.Models.BridgeTableModel() _
    With {
      .SectionLetterId = bt.SectionLetterId,
      .TableNumberId = bt.TableNumberId
    }
    Return ExecuteAsync(Function() _bm3.PutMultipleBridgeTablesAsync(New BellaLin.Bridgemate3.Infrastructure.Models.BridgeTableListModel(models), chunkSize)).Result

  End Function

  ''' <summary>
  ''' Both defaults leave their filter out: an empty section letter and table number 0 ask for all tables.
  ''' </summary>
  Public Function GetBridgeTable(Optional ByVal SectionLetterID As String = "", Optional ByVal TableNumberID As Integer = 0) _
    As ComBridgeTable()

    Dim MethodName As String = "GetBridgeTable"
    Dim LogEntry As String = String.Format("{0}({1}:='{2}', {3}:={4})", MethodName, "SectionLetterID", SectionLetterID,
                                           "TableNumberID", TableNumberID)

    DebugLogger.Debug(LogEntry)
    Dim result = GetAsync(Function() _bm3.GetBridgeTablesAsync(SectionLetterID, CatchNull(Of Integer)(TableNumberID))).Result
    Return (From model In result
            Select New ComBridgeTable(model)).ToArray()

  End Function

#End Region

#End Region ' implementation of Interface


End Class ' ComHostCommander
