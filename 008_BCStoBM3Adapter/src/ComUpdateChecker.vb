' Exposes a background update check and download to COM clients. A client calls Configure first,
' then BeginCheckForUpdate, which runs the check on a thread-pool task and returns at once.
' Progress and the final outcome arrive as COM events relayed from the wrapped UpdateChecker, and
' the completed UpdateResult is kept so the Get methods can be polled afterwards. LaunchInstaller
' opens the downloaded file once a result holds its path.
Imports System.Threading.Tasks
Imports BackgroundUpdater.Models
Imports BackgroundUpdater.Services
Imports NLog

<ComClass(ComUpdateChecker.ClassId, ComUpdateChecker.InterfaceId, ComUpdateChecker.EventsId)>
Public Class ComUpdateChecker

    Public Const ClassId As String = "a01e63a3-be44-4b58-a07c-249e07df3fec"
    Public Const InterfaceId As String = "d56715ed-5cf9-4ff4-b623-27418a23afae"
    Public Const EventsId As String = "1fdf9812-0338-4d24-b1ec-a790be76fe1e"

    Public Event OnUpdateCheckCompleted(status As String, latestVersion As String, isRequired As Boolean)
    Public Event OnDownloadProgress(percentComplete As Integer)
    Public Event OnError(errorMessage As String)

    ''' <summary>
    ''' Each Configure replaces _checker. The completion handler sets _lastResult, and a failure in
    ''' the background task sets _lastError; both are cleared before each new run.
    ''' </summary>
    Private _checker As UpdateChecker
    Private _lastResult As UpdateResult
    Private _lastError As String

    Public Sub New()
    End Sub

    Public Sub Configure(serverUrl As String, appIdentifier As String, currentVersion As String, stagingFolder As String)
        ' A blank or missing serverUrl, appIdentifier or currentVersion is refused. currentVersion
        ' must also parse as a Version, such as "1.2.3", or Version.Parse throws.
        If String.IsNullOrEmpty(serverUrl) Then Throw New ArgumentException("serverUrl is required.")
        If String.IsNullOrEmpty(appIdentifier) Then Throw New ArgumentException("appIdentifier is required.")
        If String.IsNullOrEmpty(currentVersion) Then Throw New ArgumentException("currentVersion is required.")

        Dim config As New UpdateConfiguration With {
            .ServerBaseUrl = serverUrl,
            .AppIdentifier = appIdentifier,
            .CurrentVersion = Version.Parse(currentVersion)
        }

        ' An empty stagingFolder leaves the configuration's own staging folder in place.
        If Not String.IsNullOrEmpty(stagingFolder) Then
            config.StagingFolder = stagingFolder
        End If

        ' Detaching the old handlers before the checker is replaced stops the previous instance
        ' from still raising events into this object.
        If _checker IsNot Nothing Then
            RemoveHandler _checker.ProgressChanged, AddressOf HandleProgressChanged
            RemoveHandler _checker.UpdateCheckCompleted, AddressOf HandleUpdateCheckCompleted
        End If

        _checker = New UpdateChecker(config, Nothing)
        AddHandler _checker.ProgressChanged, AddressOf HandleProgressChanged
        AddHandler _checker.UpdateCheckCompleted, AddressOf HandleUpdateCheckCompleted

        _lastResult = Nothing
        _lastError = Nothing
    End Sub

    Public Sub BeginCheckForUpdate()
        If _checker Is Nothing Then
            Throw New InvalidOperationException("Call Configure before BeginCheckForUpdate.")
        End If

        _lastResult = Nothing
        _lastError = Nothing

        ' The task is never awaited, so exceptions are caught inside it and turned into OnError,
        ' which is then raised on a thread-pool thread.
        Task.Run(Async Function()
                     Try
                         Await _checker.CheckAndDownloadAsync().ConfigureAwait(False)
                     Catch ex As Exception
                         _lastError = ex.Message
                         RaiseEvent OnError(ex.Message)
                     End Try
                 End Function)
    End Sub

    Public Function GetLastStatus() As String
        If _lastResult Is Nothing Then Return "NotStarted"
        Return _lastResult.Status.ToString()
    End Function

    Public Function GetDownloadedFilePath() As String
        Return If(_lastResult?.DownloadedFilePath, "")
    End Function

    Public Function GetLatestVersion() As String
        Return If(_lastResult?.LatestVersion?.ToString(), "")
    End Function

    Public Function GetReleaseNotes() As String
        Return If(_lastResult?.ReleaseNotes, "")
    End Function

    Public Function GetIsRequired() As Boolean
        If _lastResult Is Nothing Then Return False
        Return _lastResult.IsRequired
    End Function

    Public Function GetLastError() As String
        ' An error carried by the result takes precedence over an exception caught by the
        ' background task. When there is neither, the result is an empty string.
        Return If(_lastResult?.ErrorMessage, If(_lastError, ""))
    End Function

    Public Sub LaunchInstaller()
        Dim path = GetDownloadedFilePath()
        If Not String.IsNullOrEmpty(path) Then
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(path) With {.UseShellExecute = True})
        End If
    End Sub

    Private Sub HandleProgressChanged(sender As Object, e As DownloadProgress)
        RaiseEvent OnDownloadProgress(e.PercentComplete)
    End Sub

    Private Sub HandleUpdateCheckCompleted(sender As Object, e As UpdateResult)
        _lastResult = e
        RaiseEvent OnUpdateCheckCompleted(e.Status.ToString(), If(e.LatestVersion?.ToString(), ""), e.IsRequired)
    End Sub

End Class
