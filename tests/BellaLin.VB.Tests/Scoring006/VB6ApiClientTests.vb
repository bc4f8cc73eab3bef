Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports CommunicatorNetDll
Imports CommunicatorTypes

Namespace Scoring006

    ' Starts the built web stand-in (stubs/WebStandIn, built through this project's reference) on a free port,
    ' serving a temp folder under /updates/.
    Public Class WebStandInFixture
        Implements IDisposable

        Public ReadOnly Endpoint As String
        Public ReadOnly Folder As String = Directory.CreateTempSubdirectory("webstandin").FullName
        Private ReadOnly _server As Process

        Public Sub New()
            ' AppContext.BaseDirectory ends with a separator, so it is trimmed first; otherwise
            ' DirectoryInfo.Name would be empty and the Parent steps would start one level too
            ' low.
            Dim outDir = New DirectoryInfo(Path.TrimEndingDirectorySeparator(AppContext.BaseDirectory)) ' tests/BellaLin.VB.Tests/bin/<config>/<tfm>
            Dim dll = Path.Combine(outDir.Parent.Parent.Parent.Parent.Parent.FullName, "stubs", "WebStandIn", "bin", outDir.Parent.Name, outDir.Name, "WebStandIn.dll")
            Dim listener = New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()
            Endpoint = $"http://127.0.0.1:{port}"
            Dim start = New ProcessStartInfo("dotnet", {dll, "--port", port.ToString(), "--files", Folder})
            start.Environment("Logging__LogLevel__Default") = "Warning"
            _server = Process.Start(start)
            Using client As New HttpClient()
                ' This polls up to 100 times with 200 ms pauses. Any HTTP answer counts as ready,
                ' even an error status, because GetAsync only throws when the connection fails.
                ' Wait wraps that failure in an AggregateException, which the bare Catch absorbs.
                For i = 1 To 100
                    Try
                        client.GetAsync($"{Endpoint}/session/none").Wait()
                        Return
                    Catch
                        Threading.Thread.Sleep(200)
                    End Try
                Next
            End Using
            ' A constructor that throws never hands the fixture to xUnit, so nothing else would
            ' dispose it. Dispose is called here so the process and the temp folder are cleaned up
            ' before the timeout is raised.
            Dispose()
            Throw New TimeoutException("The web stand-in did not answer: " & dll)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Kill(True) ends the whole process tree started through the dotnet host. This happens
            ' before the folder is deleted, so the server no longer holds its files.
            _server.Kill(True)
            _server.Dispose()
            Directory.Delete(Folder, True)
        End Sub
    End Class

    Public Class VB6ApiClientTests
        Implements IClassFixture(Of WebStandInFixture)

        Private ReadOnly _endpoint As String
        Private ReadOnly _client As VB6ApiClient

        Public Sub New(server As WebStandInFixture)
            _endpoint = server.Endpoint
            _client = New VB6ApiClient(_endpoint)
        End Sub

        Private Async Function Create(id As String) As Task
            ' Every created session is named "Session " plus its id. The retrieval assertions
            ' later compare against that name.
            Assert.True((Await _client.CreateSessionAsync(New SessionCreatorRequest With {.internalid = id, .name = "Session " & id})).Success)
        End Function

        <Fact>
        Public Async Function SessionsStayAliveUntilFinished() As Task
            For Each id In {"s1", "s2"}
                Await Create(id)
                Assert.True((Await _client.InitializeSessionAsync(New SessionInitializerRequest With {.internalid = id})).Success)
                Assert.True((Await _client.IsSessionAliveAsync(New IsSessionAliveRequest With {.internalid = id})).Success)
            Next
            Dim retrieved = Await _client.RetrieveSessionAsync(New SessionRetrievalRequest With {.internalid = "s1"})
            Assert.True(retrieved.Success)
            Assert.Equal("Session s1", retrieved.Data("name").ToString())
            ' Finishing s1 must end only s1. The two checks after it expect s1 to be dead while s2
            ' is still alive.
            Assert.True((Await _client.FinishSessionAsync(New SessionFinisherRequest With {.internalid = "s1"})).Success)
            Assert.False((Await _client.IsSessionAliveAsync(New IsSessionAliveRequest With {.internalid = "s1"})).Success)
            Assert.True((Await _client.IsSessionAliveAsync(New IsSessionAliveRequest With {.internalid = "s2"})).Success)
        End Function

        <Fact>
        Public Async Function UpdatesReachTheSession() As Task
            Await Create("u1")
            ' 40 results are far above the 1024-character threshold, so this body goes gzipped
            Dim results = Enumerable.Repeat(Of Object)(New With {.board = 1, .ns = 1, .ew = 2, .contract = "3NT", .declarer = "N", .result = "="}, 40).ToList()
            Assert.True((Await _client.UpdateBoardResultsAsync(New BoardResultsUpdaterRequest With {.internalid = "u1", .boardresults = results})).Success)
            Assert.True((Await _client.UpdateSessionRankingsAsync(New SessionRankingsUpdaterRequest With {.internalid = "u1", .rankings = New List(Of Object) From {New With {.pair = 1, .rank = 1}}})).Success)
            Assert.True((Await _client.UpdateTdCallsAsync(New TdCallRequest With {.internalid = "u1", .tdCalls = New List(Of Object) From {New With {.table = 3}}})).Success)
            ' The retrieved Data is indexed like JSON. After the gzipped upload, "boardresults"
            ' should hold all 40 repeated entries, with the first contract still "3NT".
            Dim boardResults = (Await _client.RetrieveSessionAsync(New SessionRetrievalRequest With {.internalid = "u1"})).Data("boardresults")
            Assert.Equal(40, boardResults.Count)
            Assert.Equal("3NT", boardResults(0)("contract").ToString())
        End Function

        <Fact>
        Public Async Function OnlineEventAnswersItsQueries() As Task
            Await Create("o1")
            Assert.True((Await _client.InitializeOnlineEventAsync(New SessionInitializeOnlineEventRequest With {.internalid = "o1"})).Success)
            Dim online As String() = (Await _client.GetOnlineSessionsAsync(New RetrieveOnlineSessionsRequest())).Data.ToObject(Of String())()
            Assert.Equal({"o1"}, online)
            ' The verification code "a&b=c" holds characters that separate query-string fields.
            ' Both online queries must still succeed and return the session's data.
            For Each result As CommunicationResult In {Await _client.GetOnlineBoardResultsAsync(New SessionBoardResultsRetrievalRequest With {.internalid = "o1", .clubNumber = "12", .verificationCode = "a&b=c", .resultQueue = "0"}),
                                                       Await _client.RetrieveOnlineDataAsync(New SessionOnlineDataRetrievalRequest With {.internalid = "o1", .clubNumber = "12", .verificationCode = "x", .players = "true", .boardResults = "true"})}
                Assert.True(result.Success)
                Assert.Equal("Session o1", result.Data("name").ToString())
            Next
        End Function

        <Fact>
        Public Async Function UnknownSessionIsUnsuccessful() As Task
            ' Both calls for an id that was never created must fail with a single error text
            ' naming the id.
            Dim results As CommunicationResult() = {
                Await _client.IsSessionAliveAsync(New IsSessionAliveRequest With {.internalid = "nobody"}),
                Await _client.RetrieveSessionAsync(New SessionRetrievalRequest With {.internalid = "nobody"})}
            For Each result In results
                Assert.False(result.Success)
                Assert.Equal("Unknown session 'nobody'", result.Errors.Single())
            Next
        End Function

        <Fact>
        Public Async Function RejectionAndTimeoutComeBackAsUnsuccessfulResults() As Task
            Dim wrongPath = New VB6ApiClient(_endpoint & "/missing")
            For Each result As CommunicationResult In {Await wrongPath.CreateSessionAsync(New SessionCreatorRequest With {.internalid = "f1"}),
                                                       Await wrongPath.RetrieveSessionAsync(New SessionRetrievalRequest With {.internalid = "f1"})}
                Assert.False(result.Success)
                Assert.Equal("Not Found", result.Errors.Single())
            Next
            ' a listener that takes the connection and never answers
            Dim silent = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            silent.Start()
            Dim slow = New VB6ApiClient($"http://{silent.LocalEndpoint}") With {.TimeOutInSeconds = 1}
            Dim timedOut = Await slow.CreateSessionAsync(New SessionCreatorRequest With {.internalid = "f2"})
            ' The listener is stopped only after the awaited call, so the connection stays open
            ' and silent for the whole timeout.
            silent.Stop()
            Assert.False(timedOut.Success)
            Assert.StartsWith("External error:", timedOut.Errors.Single())
            Assert.Contains("Timeout", timedOut.Errors.Single())
        End Function
    End Class

    ' NLog's configuration is global, and the adapter's tests replace it, so this runs alone.
    <CollectionDefinition(NameOf(VB6ApiClientLoggingTests), DisableParallelization:=True)>
    <Collection(NameOf(VB6ApiClientLoggingTests))>
    Public Class VB6ApiClientLoggingTests
        <Fact>
        Public Sub SetLogLevelEnablesTheLevelOnTheMatchingRules()
            ' The rule covers Info to Fatal only, so the Debug line asserted below can reach the
            ' memory target only if setLogLevel enabled Debug on this rule, matched by "^mem".
            Dim memory As New NLog.Targets.MemoryTarget("memory")
            Dim config As New NLog.Config.LoggingConfiguration()
            config.AddRule(NLog.LogLevel.Info, NLog.LogLevel.Fatal, memory)
            NLog.LogManager.Configuration = config
            Try
                ' Port 1 is never contacted, because this test only changes the logging
                ' configuration.
                Dim client As New VB6ApiClient("http://127.0.0.1:1")
                client.setLogLevel(NLog.LogLevel.Debug, "^mem")
                Assert.Contains(memory.Logs, Function(line) line.Contains("DEBUG") AndAlso line.Contains("Just changed NLog LogLevel"))
            Finally
                ' The global configuration is cleared in Finally so that later tests do not keep
                ' logging into this memory target.
                NLog.LogManager.Configuration = Nothing
            End Try
        End Sub
    End Class

End Namespace
