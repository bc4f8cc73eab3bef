' Wraps a JSON-over-HTTP scoring service: each public method picks a relative action path from the
' constants below and either hands a request object to PostAsync or builds a path or query string
' for GetAsync. Both helpers open a fresh HttpClient, prepend Endpoint, and turn a non-OK status
' or a caught exception into a new TResponse with Success False and one error message, so callers
' get a result object rather than an exception in those cases. PostAsync serializes with Json.NET,
' applies TimeOutInSeconds and gzips bodies longer than CompressionThreshold characters. The
' constructor sets process-wide TLS settings, and setLogLevel changes the NLog configuration
' shared by the class logger.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Threading.Tasks

Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection

Imports NLog
Imports NLog.Config
Imports System.Text.RegularExpressions
Imports System.Web
Imports CommunicatorTypes
Imports Newtonsoft.Json
Imports System.Runtime.CompilerServices


Public Class VB6ApiClient

    ''' <summary>
    ''' Base address kept for callers to pass to the constructor; nothing inside the class reads it.
    ''' </summary>
    Public Const TestEndpoint As String = "https://api-test.scoring.example"

#Region "Action endpoints"

    '' actions for Sessions
    Public Const SessionCreate As String = "session/create"
    Public Const SessionInitialize As String = "session/initialize"

    Public Const SessionAlive As String = "session/alive"
    Public Const SessionFinish As String = "session/finish"
    Public Const SessionUpdateRankings As String = "session/updaterankings"
    Public Const SessionUpdateBoardResults As String = "session/updateboardresults"
    Public Const SessionTDCalls As String = "session/tdcalls"

    ''' <summary>
    ''' These are sent with GET; the board-results and online-data paths get a query string appended
    ''' at call time.
    ''' </summary>
    Public Const SessionSlowResponse As String = "session/slowresponse"
    Public Const SessionRetrieveOnlineEvents As String = "session/retrieveonlineevents"
    Public Const SessionRetrieveBoardResults As String = "session/retrieveboardresults"
    Public Const SessionInitializeOnlineEvent As String = "session/initializeonlineevent"
    Public Const SessionRetrieveOnlineData As String = "session/retrieveonlinedata"

#End Region


#Region "Member variables"

    ''' <summary>
    ''' Shared by every instance, so a setLogLevel call on one client changes what all of them log.
    ''' </summary>
    Private Shared Logger As Logger = LogManager.GetCurrentClassLogger()

    Private _Endpoint As String
    Public Sub New(endpoint As String)

        Try
            ' ServicePointManager values are process-wide, so they affect every connection in the
            ' application and are reassigned on each construction; assigning SecurityProtocol
            ' replaces the allowed set rather than adding to it. A failure is only logged, and the
            ' endpoint is still stored.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Catch exc As Exception
            VB6ApiClient.Logger.Error("Error when trying to set Tls 1.2")
            VB6ApiClient.Logger.Error(exc)
        End Try

        ' Stored as given; URLs are built as Endpoint & "/" & resource, so an endpoint ending in a
        ' slash yields a double slash.
        _Endpoint = endpoint
    End Sub
    Public ReadOnly Property Endpoint As String
        Get
            Return _Endpoint
        End Get
    End Property

    Private _timeOutInSeconds As Int32
    Public Property TimeOutInSeconds As Int32
        Get
            ' Zero means unset: a fresh instance gives 2 seconds, setting 30 gives 30, and setting
            ' 0 again gives 2. A negative value makes the HttpClient.Timeout setter throw inside
            ' PostAsync's Try, so the call returns a failed result.
            If _timeOutInSeconds <> 0 Then Return _timeOutInSeconds
            Return 2
        End Get
        Set(value As Int32)
            _timeOutInSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' Compared with the JSON length in characters, not bytes: a 1024-character body is sent plain,
    ''' a 1025-character body is gzipped.
    ''' </summary>
    Public CompressionThreshold As Integer = 1024
#End Region

#Region "Public Methods"

    Public Shared Sub AllowContentTypeHeaderOnGetCalls()

        ' .NET recently (Jan/Feb 2018) started throwing errors when setting a content-type header in a GET request, 
        ' even though that is (likely inadvertently) allowed in the .NET framework and HTTP standard.
        ' This method overcomes that restriction with ugly reflection code.
        ' https://stackoverflow.com/questions/48502918/reflection-see-this-instance-of-an-exception-for-details-the-state-is-corrupted

        Dim field = If(GetType(System.Net.Http.Headers.HttpRequestHeaders).GetField("invalidHeaders", BindingFlags.Static Or BindingFlags.NonPublic),
               GetType(System.Net.Http.Headers.HttpRequestHeaders).GetField("s_invalidHeaders", BindingFlags.Static Or BindingFlags.NonPublic))
        ' When neither field name exists, the method quietly does nothing and the header
        ' restriction stays.
        If field Is Nothing Then
            Return
        End If
        ' Getting but not setting; this versus  .NET Reflector disassembly will confuse you
        Dim invalidHeaders = DirectCast(field.GetValue(Nothing), HashSet(Of String))
        ' The set is static, so removing the entry affects every request in the process for as
        ' long as it runs; HashSet.Remove on a name already gone just returns False, so repeated
        ' calls are harmless.
        invalidHeaders.Remove("Content-Type")

    End Sub

    Public Async Function IsSessionAliveAsync(ISAReq As IsSessionAliveRequest) As Task(Of IsSessionAliveResult)
        ' PostAsync already turns HTTP and transport failures into results; this outer Try only
        ' catches what escapes it, and its error text lacks the "External error" prefix.
        Try
            Dim isa = Await PostAsync(Of IsSessionAliveRequest, IsSessionAliveResult)(ISAReq, VB6ApiClient.SessionAlive)
            If isa.Success Then
                Logger.Debug("RCW:  Yes, session is alive!")
            Else
                Logger.Debug("RCW:  No, session is NOT alive!")
            End If
            Return isa
        Catch exc As Exception
            Logger.Error(exc.Message)

            Dim result = New IsSessionAliveResult With {
            .Success = False,
            .Errors = {exc.Message}.ToList()
        }
            Return result
        End Try
    End Function

    Public Async Function CreateSessionAsync(sCReq As SessionCreatorRequest) As Task(Of SessionCreatorResult)
        Try
            ' Fields are read before the call, so a Nothing request throws here and ends up in the
            ' Catch below as a failed result.
            Logger.Debug($"Create session '{sCReq.name}', id:{sCReq.internalid}")
            Dim nr = Await PostAsync(Of SessionCreatorRequest, SessionCreatorResult)(sCReq, VB6ApiClient.SessionCreate)
            Return nr
        Catch exc As Exception
            Logger.Error(exc.Message)

            Dim result = New SessionCreatorResult With {
            .Success = False,
            .Errors = {exc.Message}.ToList()
        }
            Return result
        End Try

    End Function

    Public Async Function FinishSessionAsync(sFReq As SessionFinisherRequest) As Task(Of SessionFinisherResult)
        ' No outer Try here, so anything thrown outside PostAsync's own Catch reaches the caller's
        ' awaited task.
        Return Await PostAsync(Of SessionFinisherRequest, SessionFinisherResult)(sFReq, VB6ApiClient.SessionFinish)
    End Function

    Public Async Function InitializeSessionAsync(sIReq As SessionInitializerRequest) As Task(Of SessionInitializerResult)
        Try
            Dim si = Await PostAsync(Of SessionInitializerRequest, SessionInitializerResult)(sIReq, VB6ApiClient.SessionInitialize)
            Return si
        Catch exc As Exception
            Logger.Error(exc.Message)

            Dim result = New SessionInitializerResult With {
                .Success = False,
                .Errors = {exc.Message}.ToList()
            }
            Return result
        End Try
    End Function

    Public Async Function RetrieveSessionAsync(sRReq As SessionRetrievalRequest) As Task(Of SessionRetrievalResult)
        ' The id is interpolated into the path without URL encoding, and as a GET it runs under
        ' HttpClient's default timeout rather than TimeOutInSeconds.
        Return Await GetAsync(Of SessionRetrievalResult)($"session/{sRReq.internalid}")
    End Function

    Public Async Function UpdateBoardResultsAsync(bRUReq As BoardResultsUpdaterRequest) As Task(Of BoardResultsUpdaterResult)
        ' Count is read only for logging, yet a Nothing list throws here before any request and,
        ' with no Try, surfaces to the caller.
        Logger.Debug("RCW:  Update Board Results: " & bRUReq.boardresults.Count)
        Return Await PostAsync(Of BoardResultsUpdaterRequest, BoardResultsUpdaterResult)(bRUReq, VB6ApiClient.SessionUpdateBoardResults)
    End Function

    Public Async Function UpdateSessionRankingsAsync(sRUReq As SessionRankingsUpdaterRequest) As Task(Of SessionRankingsUpdaterResult)
        Logger.Debug("RCW:  Update Session Rankings: " & sRUReq.rankings.Count)
        Return Await PostAsync(Of SessionRankingsUpdaterRequest, SessionRankingsUpdaterResult)(sRUReq, VB6ApiClient.SessionUpdateRankings)
    End Function

    Public Async Function UpdateTdCallsAsync(tCUReq As TdCallRequest) As Task(Of TdCallResult)
        Logger.Debug("RCW:  Update Td Calls: " & tCUReq.tdCalls.Count)
        Return Await PostAsync(Of TdCallRequest, TdCallResult)(tCUReq, VB6ApiClient.SessionTDCalls)
    End Function

    Public Sub setLogLevel(logLevel As LogLevel, regex As String)
        Dim rules As IList(Of LoggingRule) = LogManager.Configuration.LoggingRules

        Dim targetNamePattern = New Regex(regex)
        ' Matches on the first target's name only, so each rule must have at least one target. The
        ' regex is unanchored: "file" also matches "logfile". Levels are only ever enabled, never
        ' disabled, so lowering verbosity later has no effect.
        For Each rule As LoggingRule In rules.Where(Function(x) targetNamePattern.IsMatch(x.Targets(0).Name))
            If Not rule.IsLoggingEnabledForLevel(logLevel) Then rule.EnableLoggingForLevel(logLevel)
        Next
        ' Without this, loggers already created, including the shared one, keep their cached level
        ' settings.
        LogManager.ReconfigExistingLoggers()

        Logger.Log(NLog.LogLevel.Debug, "RCW:  Just changed NLog LogLevel in RestClientWrapper")

    End Sub

    Public Async Function SlowResponseAsync() As Task(Of SlowResponseResult)
        Dim result = Await GetAsync(Of SlowResponseResult)(SessionSlowResponse)
        Return result
    End Function

    Public Async Function GetOnlineSessionsAsync(request As RetrieveOnlineSessionsRequest) As Task(Of RetrieveOnlineSessionsResult)
        Dim result = Await PostAsync(Of RetrieveOnlineSessionsRequest, RetrieveOnlineSessionsResult)(request,
                                                                                                     VB6ApiClient.SessionRetrieveOnlineEvents)
        Return result
    End Function

    Public Async Function GetOnlineBoardResultsAsync(request As SessionBoardResultsRetrievalRequest) As Task(Of SessionBoardResultsRetrievalResult)
        Dim sessionDTO As New With {.internalid = request.internalid,
                                    .clubNumber = request.clubNumber,
                                    .verificationCode = request.verificationCode}

        ' An empty collection from ParseQueryString is used because its ToString URL-encodes names
        ' and values, so the JSON braces and quotes survive in the query.
        Dim sessionParams = HttpUtility.ParseQueryString("")
        sessionParams("sessionDTO") = JsonConvert.SerializeObject(sessionDTO)
        sessionParams("resultQueue") = request.resultQueue

        Dim sessionString = sessionParams.ToString()

        ' The request path becomes "session/retrieveboardresults?sessionDTO=<encoded
        ' JSON>&resultQueue=<value>".
        Dim result = Await GetAsync(Of SessionBoardResultsRetrievalResult)(
                $"{SessionRetrieveBoardResults}?{sessionString}"
                )

        Return result

    End Function

    Public Async Function RetrieveOnlineDataAsync(request As SessionOnlineDataRetrievalRequest) As Task(Of SessionOnlineDataRetrievalResult)
        Dim sessionDTO As New With {.internalid = request.internalid,
                                    .clubNumber = request.clubNumber,
                                    .verificationCode = request.verificationCode}

        ' Same query building as GetOnlineBoardResultsAsync, with players and boardResults as
        ' extra keys.
        Dim sessionParams = HttpUtility.ParseQueryString("")
        sessionParams("sessionDTO") = JsonConvert.SerializeObject(sessionDTO)
        sessionParams("players") = request.players
        sessionParams("boardResults") = request.boardResults

        Dim sessionString = sessionParams.ToString()

        Dim result = Await GetAsync(Of SessionOnlineDataRetrievalResult)(
                $"{SessionRetrieveOnlineData}?{sessionString}"
                )

        Return result

    End Function

    Public Async Function InitializeOnlineEventAsync(request As SessionInitializeOnlineEventRequest) As Task(Of CommunicationResult)
        Dim result = Await PostAsync(Of SessionInitializeOnlineEventRequest, CommunicationResult)(request,
                                                                                                     VB6ApiClient.SessionInitializeOnlineEvent)
        Return result
    End Function
#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Only status 200 counts as success; any other code, including other 2xx codes, returns a
    ''' failed result carrying the reason phrase. The body is returned as deserialized without
    ''' inspection, so a body that deserializes to Nothing yields Nothing.
    ''' </summary>
    Private Async Function GetAsync(Of TResponse As {CommunicationResult, New})(resource As String) As Task(Of TResponse)

        Using client = New HttpClient()
            Try
                Dim request = New HttpRequestMessage(HttpMethod.[Get], $"{Endpoint}/{resource}")

                Dim response = Await client.SendAsync(request)
                If response.StatusCode <> HttpStatusCode.OK Then
                    Dim prob = New TResponse With {
                    .Success = False,
                    .Errors = {response.ReasonPhrase}.ToList()
                }

                    Return prob
                End If

                Dim jsonString = Await response.Content.ReadAsStringAsync()
                Dim deserialisedOK As TResponse = JsonConvert.DeserializeObject(Of TResponse)(jsonString)
                Return deserialisedOK
            Catch exc As Exception
                Logger.Error(exc)

                Dim result = New TResponse With {
                    .Success = False,
                    .Errors = {$"External error: {exc.Message}"}.ToList()
                }
                Return result
            End Try
        End Using


    End Function

    ''' <summary>
    ''' Same client lifetime and failure shape as GetAsync, plus timeout, optional compression and
    ''' logging of the server's own Success and Errors.
    ''' </summary>
    Private Async Function PostAsync(Of TRequest As CommunicationRequest, TResponse As {CommunicationResult, New})( _
                                    request As TRequest, resource As String) As Task(Of TResponse)

        Logger.Debug($"Endpoint: {Endpoint}, Action: {resource}")

        Using client = New HttpClient()
            Try
                ' Must be set before the first SendAsync on this client; a new client per call
                ' keeps it in step with the current property value.
                client.Timeout = TimeSpan.FromSeconds(TimeOutInSeconds)

                Dim src = JsonConvert.SerializeObject(request)

                Dim message = New HttpRequestMessage(HttpMethod.[Post], $"{Endpoint}/{resource}")
                ' Only the outgoing body is compressed; the response is read as plain text.
                If src.Length > CompressionThreshold Then

                    Dim gZipped As Byte() = GetGZipCompressedString(src)
                    ' A MemoryStream built over the array starts at position 0, so StreamContent
                    ' sends every compressed byte and Length equals the byte count.
                    Dim strmContent As Stream = New MemoryStream(gZipped)

                    Dim compressedContent As StreamContent = New StreamContent(strmContent)
                    ' Content-Encoding tells the server to gunzip before parsing, while
                    ' Content-Type still declares the payload as JSON.
                    compressedContent.Headers.Add("Content-Encoding", "gzip")
                    compressedContent.Headers.ContentType = New MediaTypeHeaderValue("application/json")
                    compressedContent.Headers.ContentLength = strmContent.Length
                    message.Content = compressedContent
                    ' Debug level logs the whole body, base64 for gzip and raw JSON otherwise, so
                    ' large requests produce large log entries.
                    Logger.Debug($"Gzipped content(as base64 string): {Convert.ToBase64String(gZipped)}")
                Else
                    Dim content = New StringContent(src, Encoding.UTF8, "application/json")
                    message.Content = content
                    Logger.Debug($"Uncompressed content: {src}")
                End If

                Dim response = Await client.SendAsync(message)
                If response.StatusCode <> HttpStatusCode.OK Then
                    Logger.Debug($"{resource} rejected by the server: {response.StatusCode}: '{response.ReasonPhrase}'")
                    Dim rejection = New TResponse With {
                        .Success = False,
                        .Errors = {response.ReasonPhrase}.ToList()
                    }
                    Return rejection
                End If

                Dim jsonString = Await response.Content.ReadAsStringAsync()
                Dim deserialised As TResponse = JsonConvert.DeserializeObject(Of TResponse)(jsonString)
                ' The server's JSON decides this branch; a body that deserializes to Nothing makes
                ' the Success read throw, and the Catch below returns an "External error" result
                ' instead.
                If Not deserialised.Success Then
                    Logger.Debug(($"Processing '{resource}' failed:"))

                    For Each errorMsg In deserialised.Errors
                        Logger.Debug($"   -{errorMsg}")
                    Next
                Else
                    Logger.Debug($"Processing '{resource}' succeeded.")
                End If

                Return deserialised

            Catch exc As Exception
                Logger.Error(exc)

                ' Also covers a client timeout, which surfaces from SendAsync as an exception, and
                ' JSON serialization or parsing errors.
                Dim result = New TResponse With {
                    .Success = False,
                    .Errors = {$"External error: {exc.Message}"}.ToList()
                }
                Return result
            End Try
        End Using


    End Function

    Private Function GetGZipCompressedString(input As String) As Byte()
        Dim ms As New System.IO.MemoryStream()
        Dim inputBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(input)

        ' Ending the Using disposes the GZipStream, which flushes the remaining compressed data
        ' and the gzip footer; ToArray must run after that or the archive would be truncated, and
        ' MemoryStream.ToArray still works once the stream has been closed.
        Using GZip As System.IO.Compression.GZipStream =
                    New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
            GZip.Write(inputBytes, 0, inputBytes.Length)
        End Using

        Dim gZipAsArray As Byte() = ms.ToArray()

        Return gZipAsArray
    End Function

    Private Function CompressAsString(data As String) As String
        Dim dataBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(data)

        Using ms As New System.IO.MemoryStream()
            Using GZip As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
                GZip.Write(dataBytes, 0, dataBytes.Length)
            End Using
            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        End Using
    End Function
#End Region

End Class
