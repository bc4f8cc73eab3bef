using System.Diagnostics;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using BackgroundUpdater.Models;
using BackgroundUpdater.Services;
using Xunit;

namespace BellaLin.Tests.Updater007;

/// <summary>Starts the built web stand-in on a free loopback port, serving a temp folder under /updates/.</summary>
public sealed class WebStandInFixture : IDisposable
{
    public string Folder { get; } = Directory.CreateTempSubdirectory("upd007srv").FullName;
    public string BaseUrl { get; }
    private readonly Process _process;

    public WebStandInFixture()
    {
        // Walks up from the test output folder to the folder that holds the solution file, then
        // takes the newest WebStandIn.dll under any build configuration.
        var root = AppContext.BaseDirectory;
        while (!File.Exists(Path.Combine(root, "BellaLin.slnx"))) root = Path.GetDirectoryName(root)!;
        var dll = Directory.GetFiles(Path.Combine(root, "stubs", "WebStandIn", "bin"), "WebStandIn.dll", SearchOption.AllDirectories)
            .OrderByDescending(File.GetLastWriteTimeUtc).First();
        // Port 0 lets the OS pick a free port. The listener is stopped at once so the child
        // process can bind that port.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        _process = Process.Start(new ProcessStartInfo("dotnet")
        {
            ArgumentList = { dll, "--port", port.ToString(), "--files", Folder },
            RedirectStandardOutput = true,
            RedirectStandardError = true
        })!;
        // Reading both redirected streams asynchronously keeps the child from blocking on a full
        // pipe.
        _process.BeginOutputReadLine();
        _process.BeginErrorReadLine();
        BaseUrl = $"http://127.0.0.1:{port}/updates";
        using var http = new HttpClient();
        // Polls every 100 ms until the server answers. Any HTTP response counts as ready, even a
        // 404, because GetAsync does not throw for error status codes. After about 15 seconds the
        // filter stops matching, and the exception makes the fixture fail.
        for (var i = 0; ; i++)
        {
            try { http.GetAsync(BaseUrl + "/").Wait(); break; }
            catch when (i < 150) { Thread.Sleep(100); }
        }
    }

    public void Dispose()
    {
        // Kill(true) ends the whole process tree.
        _process.Kill(true);
        _process.Dispose();
        Directory.Delete(Folder, true);
    }
}

public sealed class UpdaterTests(WebStandInFixture fx) : IClassFixture<WebStandInFixture>, IDisposable
{
    /// <summary>
    /// xUnit creates a new instance for each test, so every test gets its own staging folder and
    /// app identifier.
    /// </summary>
    private readonly string _staging = Path.Combine(Path.GetTempPath(), "upd007stg" + Guid.NewGuid().ToString("N"));
    private readonly string _id = "App" + Guid.NewGuid().ToString("N")[..8];

    public void Dispose()
    {
        if (Directory.Exists(_staging)) Directory.Delete(_staging, true);
    }

    private UpdateChecker Checker(string current, string baseUrl = null) => new(new UpdateConfiguration
    {
        ServerBaseUrl = baseUrl ?? fx.BaseUrl, AppIdentifier = _id, CurrentVersion = Version.Parse(current), StagingFolder = _staging
    });

    /// <summary>Puts an installer "{id}_2.0.0.0.exe" in the folder and publishes its manifest there.</summary>
    private string Publish(string folder, string baseUrl, bool required = false, string minimum = "")
    {
        var installer = Path.Combine(folder, _id + "_2.0.0.0.exe");
        // The installer is 200,000 random bytes, so the 70,000-byte partial files in the download
        // cases are either a true prefix or a wrong one.
        File.WriteAllBytes(installer, RandomNumberGenerator.GetBytes(200_000));
        ManifestPublisher.Publish(installer, new Version(2, 0, 0, 0),
            new UpdateConfiguration { ServerBaseUrl = baseUrl, AppIdentifier = _id }, minimum, "notes", required);
        return installer;
    }

    [Theory]
    [InlineData("1.0.0.0", false, "", UpdateStatus.UpdateAvailable, false)]
    [InlineData("2.0.0.0", false, "", UpdateStatus.NoUpdateAvailable, false)]
    [InlineData("1.0.0.0", true, "", UpdateStatus.UpdateAvailable, true)]
    [InlineData("1.0.0.0", false, "1.5.0.0", UpdateStatus.UpdateAvailable, true)]
    public async Task Check_ComparesVersionsAndRequiredFlag(string current, bool required, string minimum, UpdateStatus status, bool isRequired)
    {
        Publish(fx.Folder, fx.BaseUrl, required, minimum);
        var r = await Checker(current).CheckForUpdateAsync();
        Assert.Equal(status, r.Status);
        Assert.Equal(new Version(2, 0, 0, 0), r.LatestVersion);
        Assert.Equal(isRequired, r.IsRequired);
    }

    [Theory]
    [InlineData(0, true)]   // fresh download
    [InlineData(1, true)]   // resumes from the right leading bytes
    [InlineData(2, false)]  // resumes after wrong leading bytes: the hash rejects the file
    [InlineData(3, true)]   // the partial file already holds the whole body
    public async Task CheckAndDownload_DownloadsResumesAndVerifiesHash(int partial, bool ok)
    {
        var bytes = File.ReadAllBytes(Publish(fx.Folder, fx.BaseUrl));
        var dest = Path.Combine(_staging, _id + "_2.0.0.0.exe");
        Directory.CreateDirectory(_staging);
        // Case 1 writes the real first 70,000 bytes, case 2 writes 70,000 zero bytes, and case 3
        // writes the whole installer.
        if (partial > 0) File.WriteAllBytes(dest + ".partial", partial switch { 1 => bytes[..70_000], 2 => new byte[70_000], _ => bytes });
        var r = await Checker("1.0.0.0").CheckAndDownloadAsync();
        Assert.Equal(ok ? UpdateStatus.Downloaded : UpdateStatus.Error, r.Status);
        Assert.Equal(ok, File.Exists(dest));
        if (ok) Assert.Equal(bytes, File.ReadAllBytes(dest));
        // Whether the download succeeds or fails, no .partial file is left behind.
        Assert.False(File.Exists(dest + ".partial"));
    }

    [Fact]
    public async Task CheckAndDownload_CopiesFromSharePath()
    {
        var share = Directory.CreateTempSubdirectory("upd007share").FullName;
        // The share folder acts as both the publish folder and the server base URL, so the checker
        // gets a plain path instead of an HTTP address.
        var installer = Publish(share, share);
        var r = await Checker("1.0.0.0", share).CheckAndDownloadAsync();
        Assert.Equal(UpdateStatus.Downloaded, r.Status);
        Assert.Equal(File.ReadAllBytes(installer), File.ReadAllBytes(r.DownloadedFilePath!));
        Directory.Delete(share, true);
    }

    [Theory]
    [InlineData(null, "Failed to fetch manifest.")] // nothing published: the server answers 404
    [InlineData("{ not json", "Failed to fetch manifest.")]
    [InlineData("{\"latestVersion\":\"two\"}", "Invalid version format in manifest: two")]
    public async Task Check_ReportsErrorForMissingOrBadManifest(string manifest, string message)
    {
        // When nothing is written, no manifest exists under this test's identifier.
        if (manifest != null) File.WriteAllText(Path.Combine(fx.Folder, _id + ".json"), manifest);
        var r = await Checker("1.0.0.0").CheckForUpdateAsync();
        Assert.Equal(UpdateStatus.Error, r.Status);
        Assert.Equal(message, r.ErrorMessage);
    }

    [Fact]
    public void ApplyZipUpdate_ExtractsAndWritesScript()
    {
        Directory.CreateDirectory(_staging);
        using (var zip = ZipFile.Open(Path.Combine(_staging, _id + "_2.0.0.0.zip"), ZipArchiveMode.Create))
        using (var w = new StreamWriter(zip.CreateEntry("bin/App.dll").Open())) w.Write("new");
        // Scripts already in the temp folder are recorded so that the one written by this call can
        // be found by set difference.
        var before = Directory.GetFiles(Path.GetTempPath(), "BackgroundUpdater_Apply_*.cmd");
        var target = Path.Combine(_staging, "app");
        Assert.Null(Checker("1.0.0.0").ApplyZipUpdate(target, "App.exe")); // the script needs cmd.exe, absent here
        var unzip = Path.Combine(_staging, "Unzip");
        Assert.Equal("new", File.ReadAllText(Path.Combine(unzip, "bin", "App.dll")));
        var script = Directory.GetFiles(Path.GetTempPath(), "BackgroundUpdater_Apply_*.cmd").Except(before).Single();
        var text = File.ReadAllText(script);
        File.Delete(script);
        // The script waits on this process's id, copies the extracted files over the target
        // folder, and then starts the app.
        Assert.Contains($"tasklist /fi \"pid eq {Environment.ProcessId}\"", text);
        Assert.Contains($"xcopy /s /y /q \"{unzip}\\*\" \"{target}\\\"", text);
        Assert.Contains($"start \"\" \"{Path.Combine(target, "App.exe")}\"", text);
    }

    [Theory]
    [InlineData("_2.0.0.0.zip", UpdateStatus.Downloaded)]
    [InlineData("_2.0.0.0.exe.partial", UpdateStatus.DownloadInProgress)]
    [InlineData(null, UpdateStatus.Error)] // only stale files: all go, then the server is asked (no manifest there)
    public async Task CheckForPendingOrNew_CleansStaleAndFindsStaged(string staged, UpdateStatus status)
    {
        Directory.CreateDirectory(_staging);
        // Both fixed files carry versions no newer than the current 1.0.0.0. OfType drops the null
        // case, so in that case only these stale files are present.
        foreach (var f in new[] { "_1.0.0.0.exe", "_0.9.0.0.zip.partial", staged }.OfType<string>())
            File.WriteAllText(Path.Combine(_staging, _id + f), "x");
        var r = await Checker("1.0.0.0").CheckForPendingOrNewUpdateAsync();
        Assert.Equal(status, r.Status);
        // With nothing pending, the whole staging folder is removed. Otherwise only the staged
        // file remains.
        if (staged == null) Assert.False(Directory.Exists(_staging));
        else Assert.Equal([_id + staged], Directory.GetFiles(_staging).Select(Path.GetFileName));
    }
}
