/*
 * String keys and values for settings read from or written to the server, held as two static
 * classes of protocol strings. EnumerableExtensions.ToProtocolString turns ServerVariableKeys and
 * ServerVariableValues members into the LogLevel, TestFixedString, TestString and log-level
 * entries here. It throws for members it has no string for.
 */
namespace BM3Infrastructure.Enums
{
    public static class ServerVariableKey
    {
        public const string LogLevel = "LOGLEVEL";
        public const string WifiAuthType = "WifiAuthType";
        public const string WifiNetworkName = "WifiNetworkName";
        public const string WifiPSK = "WifiPSK";
        public const string WifiIP = "WifiIP";
        public const string WifiNetMask = "WifiNetMask";
        public const string WifiGW = "WifiGW";
        public const string UpdateAllowed = "UpdateAllowed";
        public const string UpdateUrl = "UpdateUrl";
        public const string UpdateApi = "UpdateApi";
        public const string Endpoint = "Endpoint";
        public const string BatteryLevel = "BatteryLevel";
        public const string BatteryState = "BatteryState";
        public const string BatteryTemperature = "BatteryTemp";
        public const string RfChannel = "RfChannel";
        public const string RfRegion = "RfRegion";
        /// <summary>
        /// AutoPowerOff and AutoOff below hold the same "AutoOff" string, so either name produces
        /// the same key.
        /// </summary>
        public const string AutoPowerOff = "AutoOff";
        public const string DeviceBrightness = "DeviceBrightness";
        public const string ClientLanguage = "DeviceLanguage";
        public const string AudioOutLevel = "AudioOutLevel";
        public const string AutoOff = "AutoOff";
        public const string SystemDebug = "SystemDebug";
        /// <summary>
        /// TestFixedString and TestString are static fields, not constants, so they can be
        /// reassigned at run time and cannot appear in switch case labels or attributes.
        /// </summary>
        public static string TestFixedString = "TestFixedString";
        public static string TestString = "TestString";
    }

    /// <summary>
    /// Every member here is a static field, so code must compare against them with == or if-chains
    /// rather than case labels.
    /// </summary>
    public static class ServerVariableValue
    {
        public static string LogLevel_Fatal = "fatal";
        public static string LogLevel_Error = "error";
        public static string LogLevel_Warn = "warning";
        public static string LogLevel_Info = "info";
        public static string LogLevel_Debug = "debug";
        public static string LogLevel_Trace = "trace";
        public static string WifiPowerState_On = "on";
        public static string WifiPowerState_Off = "off";
        public static string WifiAuthType_Open = "Open";
        public static string WifiAuthType_WPA = "WPA";
        public static string WifiIP_Dhcp = "dhcp";
        public static string UpdateAllowed_True = "true";
        public static string UpdateAllowed_False = "false";
        public static string SystemDebug_True = "true";
        public static string SystemDebug_False = "false";
    }
}
