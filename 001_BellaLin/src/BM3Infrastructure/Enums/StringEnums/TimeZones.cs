/*
 * Fixed GMT-offset strings for known time zones, gathered into one lazily built list that Contains
 * checks a description against.
 */
using System.Collections.Generic;

namespace BM3Infrastructure.Enums.StringEnums;

public static class TimeZones
{
    /// <summary>
    /// Null until the first AllKnownTimeZones call fills it; the same list instance is returned on
    /// every call after that.
    /// </summary>
    private static List<string> _timezones;

    public static string GMT => "GMT00:00";
    public static string AmsterdamParisBerlin => "GMT01:00";
    public static string EasternEuropeanTime => "GMT02:00";
    public static string EasternStandardTime => "GMT-05:00";
    public static string CentralStandardTime => "GMT-06:00";
    public static string MountainStandardTime => "GMT-07:00";
    public static string PacificStandardTime => "GMT-08:00";
    public static string NewZealandStandardTime => "GMT12:00";
    public static string AustraliaWesternStandardTime => "GMT08:00";
    public static string AustraliaCentralStandardTime => "GMT09:00";
    public static string AustraliaEasternStandardTime => "GMT10:00";

    public static List<string> AllKnownTimeZones()
    {
        // The list is built only once, so a caller that changes the returned list also changes
        // what later Contains calls see.
        if (_timezones == null)
            _timezones =
            [
                GMT, AmsterdamParisBerlin, EasternEuropeanTime, EasternStandardTime, 
                CentralStandardTime, MountainStandardTime, PacificStandardTime, 
                AustraliaWesternStandardTime, AustraliaCentralStandardTime, AustraliaEasternStandardTime,
                AustraliaEasternStandardTime, NewZealandStandardTime
            ];
        return _timezones;
    }

    public static bool Contains(string timeZoneDescription)
    {
        // The match is exact and case-sensitive: "GMT01:00" is found, but "gmt01:00" and
        // "GMT+01:00" are not.
        return AllKnownTimeZones().Contains(timeZoneDescription);
    }
}
