using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using BackgroundUpdater.Abstractions;
using BackgroundUpdater.Logging;

namespace BackgroundUpdater.Services;

/// <summary>
/// Applies zip-based updates to a target folder.
/// </summary>
public static class ZipUpdateApplier
{
    /// <summary>
    /// Extracts a zip file and applies it to the target folder by replacing existing files.
    /// Creates a hidden .cmd script that waits for the current process to exit, then copies files and restarts the app.
    /// </summary>
    /// <param name="zipFilePath">Path to the downloaded zip file.</param>
    /// <param name="targetFolder">The folder to update (where the application resides).</param>
    /// <param name="executableName">The name of the executable to restart after update.</param>
    /// <param name="logger">Optional logger.</param>
    /// <returns>The launched script process, or null if the update could not be applied.</returns>
    public static Process? ApplyUpdate(
        string zipFilePath,
        string targetFolder,
        string executableName,
        IUpdateLogger? logger = null)
    {
        logger ??= new NullLogger();

        if (string.IsNullOrEmpty(zipFilePath))
        {
            throw new ArgumentNullException(nameof(zipFilePath));
        }

        if (string.IsNullOrEmpty(targetFolder))
        {
            throw new ArgumentNullException(nameof(targetFolder));
        }

        if (string.IsNullOrEmpty(executableName))
        {
            throw new ArgumentNullException(nameof(executableName));
        }

        if (!File.Exists(zipFilePath))
        {
            logger.LogError($"Zip file not found: {zipFilePath}", null);
            return null;
        }

        // Create an extraction folder next to the zip file
        var zipFolder = Path.GetDirectoryName(zipFilePath) ?? Path.GetTempPath();
        var extractFolder = Path.Combine(zipFolder, "Unzip");

        logger.LogInfo($"Extracting update from {zipFilePath} to {extractFolder}");

        // Clean up any existing extraction folder
        try
        {
            if (Directory.Exists(extractFolder))
            {
                Directory.Delete(extractFolder, recursive: true);
            }

            // Extract the zip file
            ZipFile.ExtractToDirectory(zipFilePath, extractFolder);
        }
        catch (Exception ex)
        {
            logger.LogError($"Failed to extract zip file: {zipFilePath}", ex);
            return null;
        }

        // Create the update script in the user's temp folder
        var scriptPath = Path.Combine(
            Path.GetTempPath(),
            $"BackgroundUpdater_Apply_{Guid.NewGuid().ToString("N").Substring(0, 8)}.cmd");

        var currentPid = Process.GetCurrentProcess().Id;
        var newExePath = Path.Combine(targetFolder, executableName);

        // Escape percent signs so paths are taken literally by the batch interpreter
        var scriptExtractFolder = extractFolder.Replace("%", "%%");
        var scriptTargetFolder = targetFolder.Replace("%", "%%");
        var scriptExePath = newExePath.Replace("%", "%%");
        var scriptZipPath = zipFilePath.Replace("%", "%%");

        var scriptContent = $@"@echo off
chcp 65001 >nul
REM BackgroundUpdater - Apply zip update
REM Waiting for process {currentPid} to exit...
:wait
tasklist /fi ""pid eq {currentPid}"" 2>nul | find ""{currentPid}"" >nul
if not errorlevel 1 (
    timeout /t 1 /nobreak >nul
    goto wait
)
REM Copy updated files
xcopy /s /y /q ""{scriptExtractFolder}\*"" ""{scriptTargetFolder}\""
if errorlevel 1 goto copyfailed
REM Restart the application
start """" ""{scriptExePath}""
REM Clean up extracted files (only on successful copy)
rmdir /s /q ""{scriptExtractFolder}""
REM Clean up the downloaded zip
del /f /q ""{scriptZipPath}""
goto cleanupscript
:copyfailed
REM Copy failed - leave Unzip folder and zip in place for diagnosis
:cleanupscript
REM Clean up this script
del ""%~f0""
";

        try
        {
            File.WriteAllText(scriptPath, scriptContent);
            logger.LogInfo($"Update script created: {scriptPath}");

            // Launch the script hidden
            var process = Process.Start(new ProcessStartInfo
            {
                FileName = "cmd.exe",
                Arguments = $"/c \"{scriptPath}\"",
                UseShellExecute = false,
                CreateNoWindow = true
            });

            logger.LogInfo("Update script launched. The application should exit now.");
            return process;
        }
        catch (Exception ex)
        {
            logger.LogError("Failed to launch update script.", ex);
            return null;
        }
    }
}
