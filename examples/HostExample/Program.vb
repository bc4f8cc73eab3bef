' Plays the host program's part: it creates the adapter's COM classes as the host would and calls them.
' Start the device stand-in first (it listens on 127.0.0.1:8999), then this program; give the web stand-in's
' URL (e.g. http://127.0.0.1:5080) as argument for the update check and the scoring service call.
' The double-dummy solver (002) needs libdds preloaded, as in the README.
Imports BCStoBM3Adapter
Imports BellaLin.DoubleDummySolverComWrapper
Imports CommunicatorNetDll
Imports CommunicatorTypes

Module Program

    Sub Main(args As String())
        SolveDeal("AKQ2.KJ5.T93.A84 JT98.AQ3.K72.QJ3 765.T987.AQ5.K92 43.642.J864.T765")
        If args.Length = 0 Then
            Console.WriteLine("No web stand-in URL given: update check and scoring service call skipped.")
        Else
            CallWebServices(args(0))
        End If
        ' Bridgemate 3 communicator (008) over TCP to the device on port 8999
        Dim communicator = New ComCommunicatorFactory2().GetTcpCommunicator()
        Console.WriteLine($"Adapter version: {communicator.GetVersionInfo()}")
        Try
            Console.WriteLine($"Connect: {communicator.Connect()}")
        Catch ex As Exception ' a failed connect raises an error to the host, as COM does
            Console.WriteLine($"Connect: {communicator.LastErrorCode} {communicator.LastError}")
            Return
        End Try
        Dim info = communicator.GetServerInfo()
        If info IsNot Nothing Then
            Console.WriteLine($"Server version {info.ServerVersion}, protocol {info.CommandVersion}, hardware {info.HardwareVersion}")
        End If
        Console.WriteLine($"Heartbeat: {communicator.Heartbeat()}")
        For Each table In communicator.GetTables()
            Console.WriteLine($"Table {table.SectionLetters}{table.TableNumber}")
        Next
        For Each item In communicator.GetNewEventQueueItems()
            Console.WriteLine($"Event {item.Id}: {item.Type} at table {item.SectionLetters}{item.TableNumber}")
        Next
        Dim settings As New Scripting.Dictionary()
        settings("ShowResults") = "True"
        Console.WriteLine($"Settings passed through: {ComCommunicator2.ConvertSettings(ComCommunicator2.ConvertSettings(settings)).Count}")
    End Sub

    Private Sub SolveDeal(hands As String)
        ' Double-dummy tricks (002): the deal as (hand, suit) rank bit masks, bit 2 for a two up to bit 14 for an ace
        Dim deal = New Integer(3, 3) {}
        For hand = 0 To 3
            For suit = 0 To 3
                For Each rank In hands.Split(" "c)(hand).Split("."c)(suit)
                    deal(hand, suit) = deal(hand, suit) Or (1 << ("23456789TJQKA".IndexOf(rank) + 2))
                Next
            Next
        Next
        Dim tricks As Integer(,) = Nothing
        Console.WriteLine($"Solver: {New DDSCOMWrapper().CalculateDeal(deal, tricks)}")
        For denomination = 0 To 4
            Console.WriteLine($"{"SHDCN"(denomination)}: N {tricks(denomination, 0)} E {tricks(denomination, 1)} S {tricks(denomination, 2)} W {tricks(denomination, 3)}")
        Next
    End Sub

    Private Sub CallWebServices(url As String)
        ' Update check (008 over 007): the web stand-in serves its --files folder under /updates/
        Dim updater As New ComUpdateChecker()
        Dim done As New Threading.ManualResetEventSlim()
        AddHandler updater.OnUpdateCheckCompleted, Sub(status, latestVersion, isRequired) done.Set()
        updater.Configure(url & "/updates", "HostExample", "1.0.0.0", IO.Path.Combine(IO.Path.GetTempPath(), "HostExampleUpdates"))
        updater.BeginCheckForUpdate()
        done.Wait(TimeSpan.FromSeconds(30))
        Console.WriteLine($"Update check: {updater.GetLastStatus()} {updater.GetLatestVersion()} {updater.GetDownloadedFilePath()} {updater.GetLastError()}")
        ' Scoring web service (006)
        Dim created = New VB6ApiClient(url).CreateSessionAsync(New SessionCreatorRequest With {.internalid = "host1", .name = "Host example"}).Result
        Console.WriteLine($"Create session: {created.Success} {String.Join(", ", created.Errors)}")
    End Sub

End Module
