Imports System.IO
Imports BCStoBM3Adapter

Namespace Adapter008

    ' Starts the built device stand-in (stubs/Bm3ServerStandIn, built through this project's reference) on
    ' 127.0.0.1:8999, where ComCommunicatorFactory2 connects. One device for every test class of the collection
    ' below, so those classes run one after another; each test puts in its own data under its own section letters.
    Public Class Bm3StandInFixture
        Implements IDisposable

        Public Const Address As String = "127.0.0.1:8999"
        Private ReadOnly _server As Process

        Public Sub New()
            Dim outDir = New DirectoryInfo(Path.TrimEndingDirectorySeparator(AppContext.BaseDirectory)) ' tests/BellaLin.VB.Tests/bin/<config>/<tfm>
            Dim dll = Path.Combine(outDir.Parent.Parent.Parent.Parent.Parent.FullName, "stubs", "Bm3ServerStandIn", "bin", outDir.Parent.Name, outDir.Name, "Bm3ServerStandIn.dll")
            _server = Process.Start(New ProcessStartInfo("dotnet", {dll, "--port", "8999"}) With {.RedirectStandardInput = True, .RedirectStandardOutput = True})
            ' The first line comes once the port is open; none comes when it is taken
            If Not $"{_server.StandardOutput.ReadLine()}".StartsWith("listening") Then
                Dispose()
                Throw New InvalidOperationException($"The device stand-in did not start on {Address}: {dll}")
            End If
        End Sub

        ''' <summary>One table-terminal action (see the stand-in's Terminal.cs); returns "event id", "ok" or "error: ...".</summary>
        Public Function Terminal(line As String) As String
            SyncLock _server
                _server.StandardInput.WriteLine(line)
                Do
                    Dim answer = _server.StandardOutput.ReadLine()
                    If Not answer.StartsWith("log: ") Then Return answer
                Loop
            End SyncLock
        End Function

        ''' <summary>A communicator from the factory, as the host gets it, connected to the stand-in.</summary>
        Public Function Connected() As ComCommunicator2
            Dim communicator = New ComCommunicatorFactory2().GetTcpCommunicator()
            If communicator.Connect() <> ComCommunicationResult.Executed Then Throw New InvalidOperationException(communicator.LastError)
            Return communicator
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _server.Kill(True)
            _server.Dispose()
        End Sub
    End Class

    <CollectionDefinition(Bm3StandInCollection.Name)>
    Public Class Bm3StandInCollection
        Implements ICollectionFixture(Of Bm3StandInFixture)
        Public Const Name As String = "Bm3 device stand-in"
    End Class

End Namespace
