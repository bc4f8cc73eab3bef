/*
 * Holds the process-wide CUsbHost in a static field that CommandProcessor reads, along with shared
 * connection settings. ConnectToBm3Server creates and readies a host only when none exists and
 * returns the static connected flag.
 */
using System;
using BellaLin.Bridge.Net5;
using BellaLin.Framework.Net5.Extensions;
using bm3dotnet;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

/// <summary>
/// Class for storing BM3 server reference.
/// </summary>
public class Bm3ServerClass
{
    public static CUsbHost Bm3Server = null;

    public static int TimeBetweenHeartbeats = 500;
    public static bool IsConnectedToBm3Host = false;

    #region Constructors

    public Bm3ServerClass()
    {

    }

    #endregion
    #region Public Methods

    /// <summary>
    /// Connects to BM3 server.
    /// </summary>
    public Boolean ConnectToBm3Server()
    {
        try
        {
            if (Bm3Server == null)
            {
                Bm3Server = new CUsbHost();
                Bm3Server.setup();
                // The flag is set only after setup and waitReady both succeed.
                Bm3Server.waitReady();

                IsConnectedToBm3Host = true;
            }
        }
        catch (Exception ex)
        {
            // Clearing the host lets the next call try again; IsConnectedToBm3Host is not changed
            // here.
            Bm3Server = null;

            var code = ex.Message;
        }


        // This is also true when a host already existed from an earlier success.
        return IsConnectedToBm3Host;
    }

    #endregion
}
