/*
 * Wi-Fi option bit flags; Client is zero, so HasFlag(Client) is always true.
 */
using System;

namespace BM3Infrastructure.Enums;

[Flags]
public enum WifiNetworkOption
{
    Client = 0,
    AccessPoint = 1,
    DhcpDisable = 2,
    EnableHttp = 32,
    EnableFtp = 64,
    Hidden = 128,
}
