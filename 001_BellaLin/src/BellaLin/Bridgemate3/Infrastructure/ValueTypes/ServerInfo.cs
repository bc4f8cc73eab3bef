/*
 * Describes a Bridgemate server connection, either as a failed outcome built by one of the three
 * factories or as a filled-in set of type, version, region and firmware details.
 */
using System.Collections.Generic;
using System;

namespace BellaLin.Bridgemate3.Infrastructure.ValueTypes;

public struct ServerInfo
{
    /// <summary>
    /// Each factory sets only its one flag; the other fields keep their defaults, so versions,
    /// build, serial number and firmware properties are null and both enums are NotSet.
    /// </summary>
    public static ServerInfo Disconnected() => new() { IsDisconnected = true };
    public static ServerInfo TimeOut() => new() { ConnectionTimedOut = true };
    public static ServerInfo Error() => new() { ConnectionError = true };
    public bool IsDisconnected { get; set; }
    public bool ConnectionTimedOut { get; set; }
    public bool ConnectionError { get; set; }
    public BridgemateServerType ServerType { get; set; }
    public Version HardwareVersion { get; set; }
    public int CommandVersion { get; set; }
    public Version NetVersion { get; set; }
    public Version ServerVersion { get; set; }
    public string Build { get; set; }
    public string SerialNumber { get; set; }
    public Regions Region { get; set; }
    public int Channel { get; set; }
    public Dictionary<string, string> FirmwareProperties { get; set; }

    /// <summary>
    /// MBSService is an alias with the same value as BM3, so the two compare equal.
    /// </summary>
    public enum BridgemateServerType { NotSet, BM2, BM3, App, Mock, MBSService = BM3 }

    /// <summary>
    /// Default equals NotSet, which is zero and is therefore also what an unset struct holds.
    /// </summary>
    public enum Regions { NotSet, Europe, NorthAmerica, Oceania, Israel, Japan, Default = NotSet }
}
