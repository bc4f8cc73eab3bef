Imports System.IO
Imports BackgroundUpdater.Models
Imports BackgroundUpdater.Services
Imports BCStoBM3Adapter
Imports BellaLin.VB.Tests.Scoring006

Namespace Updater008

    Public Class ComUpdateCheckerTests
        Implements IClassFixture(Of WebStandInFixture), IDisposable

        Private ReadOnly _fx As WebStandInFixture
        Private ReadOnly _baseUrl As String
        Private ReadOnly _staging As String = Path.Combine(Path.GetTempPath(), "upd008stg" & Guid.NewGuid().ToString("N"))
        ''' <summary>
        ''' A random app id per test instance keeps published files in the shared folder from
        ''' colliding between tests.
        ''' </summary>
        Private ReadOnly _id As String = "App" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Private ReadOnly _checker As New ComUpdateChecker()
        ''' <summary>
        ''' This is completed by the first completion event only, because TrySetResult ignores any
        ''' later calls.
        ''' </summary>
        Private ReadOnly _completed As New TaskCompletionSource(Of String)()

        Public Sub New(fx As WebStandInFixture)
            _fx = fx
            _baseUrl = fx.Endpoint & "/updates"
            ' The event arguments are joined with spaces. An empty latest version gives two
            ' spaces, as in "Error  False".
            AddHandler _checker.OnUpdateCheckCompleted, Sub(status, latest, required) _completed.TrySetResult($"{status} {latest} {required}")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(_staging) Then Directory.Delete(_staging, True)
        End Sub

        ' Publishes "{id}_2.0.0.0.exe" with its manifest, then runs the host's check from the given version.
        Private Async Function Check(current As String, Optional publish As Boolean = True) As Task(Of String)
            If publish Then
                Dim installer = Path.Combine(_fx.Folder, _id & "_2.0.0.0.exe")
                ' 300,000 random bytes make the final byte-for-byte comparison of staged and
                ' published files meaningful.
                File.WriteAllBytes(installer, System.Security.Cryptography.RandomNumberGenerator.GetBytes(300_000))
                ManifestPublisher.Publish(installer, New Version(2, 0, 0, 0), New UpdateConfiguration With {.ServerBaseUrl = _baseUrl, .AppIdentifier = _id}, "", "notes", True)
            End If
            ' Configure must run before BeginCheckForUpdate. If no completion event arrives within
            ' 20 seconds, WaitAsync throws a TimeoutException and fails the test.
            _checker.Configure(_baseUrl, _id, current, _staging)
            _checker.BeginCheckForUpdate()
            Return Await _completed.Task.WaitAsync(TimeSpan.FromSeconds(20))
        End Function

        <Fact>
        Public Async Function FindsAndDownloadsAnUpdate() As Task
            Dim progress As New List(Of Integer)
            Dim atCompletion As New TaskCompletionSource(Of Integer())
            ' The 20 ms sleep slows each progress handler, as a host's handler might be slow. The
            ' checks below still expect every report raised before completion to arrive in order.
            AddHandler _checker.OnDownloadProgress, Sub(percent)
                                                        Threading.Thread.Sleep(20) ' as a host's handler takes its time
                                                        progress.Add(percent)
                                                    End Sub
            ' This handler copies the progress list at completion time, so any report raised after
            ' completion is left out of the checks.
            AddHandler _checker.OnUpdateCheckCompleted, Sub(status, latest, required) atCompletion.TrySetResult(progress.ToArray())
            Assert.Equal("Downloaded 2.0.0.0 True", Await Check("1.0.0.0"))
            Dim seen = Await atCompletion.Task ' the progress raised before completion, in order up to 100
            ' Comparing the sequence with its sorted copy checks that the percentages never
            ' decrease.
            Assert.Equal(seen.Order(), seen)
            Assert.Equal(100, seen.Last())
            Dim staged = Path.Combine(_staging, _id & "_2.0.0.0.exe")
            Assert.Equal({"Downloaded", staged, "2.0.0.0", "notes", "True", ""},
                         {_checker.GetLastStatus(), _checker.GetDownloadedFilePath(), _checker.GetLatestVersion(), _checker.GetReleaseNotes(), _checker.GetIsRequired().ToString(), _checker.GetLastError()})
            Assert.Equal(File.ReadAllBytes(Path.Combine(_fx.Folder, _id & "_2.0.0.0.exe")), File.ReadAllBytes(staged))
        End Function

        <Fact>
        Public Async Function ReportsTheFailure() As Task
            ' With nothing published, the manifest request gets a 404. The result is status Error,
            ' an empty latest version and required False.
            Assert.Equal("Error  False", Await Check("2.0.0.0", publish:=False)) ' nothing published: the stand-in answers 404
            Assert.Equal({"Error", "", "Failed to fetch manifest."}, {_checker.GetLastStatus(), _checker.GetDownloadedFilePath(), _checker.GetLastError()})
            ' A failed check must not create the staging folder.
            Assert.False(Directory.Exists(_staging))
        End Function
    End Class

End Namespace
