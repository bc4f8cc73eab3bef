/*
 * Decides whether a configured location is a filesystem path rather than a URL, so that callers
 * can read it directly instead of sending HTTP requests.
 */
using System;

namespace BackgroundUpdater.Services
{
    internal static class PathHelper
    {
        public static bool IsFileBasedPath(string path)
        {
            // Null or empty input counts as not file-based, so a caller such as ManifestFetcher
            // takes the HTTP route.
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }

            // UNC paths start with \\.
            if (path.StartsWith("\\\\"))
            {
                return true;
            }

            // Drive letters (e.g. C:\, D:\)
            if (path.Length >= 3 && char.IsLetter(path[0]) && path[1] == ':')
            {
                // A drive letter needs a separator after the colon: "C:\x" and "C:/x" qualify,
                // while a drive-relative "C:x" does not match here.
                if (path[2] == '\\' || path[2] == '/')
                {
                    return true;
                }
            }

            // Absolute paths of this platform (e.g. /srv/updates)
            if (Path.IsPathFullyQualified(path))
            {
                // On Unix-like systems this accepts rooted paths such as "/srv/updates"; on
                // Windows, rooted forms not already matched above can also pass here.
                return true;
            }

            return false;
        }
    }
}
