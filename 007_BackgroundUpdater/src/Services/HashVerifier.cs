/*
 * Checks a file against an expected SHA-256 value given as hexadecimal text.
 */
using System;
using System.IO;
using System.Security.Cryptography;

namespace BackgroundUpdater.Services
{
    /// <summary>
    /// Computes and compares SHA-256 hashes of downloaded installers.
    /// </summary>
    public static class HashVerifier
    {
        public static bool Verify(string filePath, string expectedSha256Hex)
        {
            if (string.IsNullOrEmpty(expectedSha256Hex))
            {
                throw new ArgumentException("Expected hash must not be empty.", nameof(expectedSha256Hex));
            }

            using (var sha256 = SHA256.Create())
            using (var stream = File.OpenRead(filePath))
            {
                var hashBytes = sha256.ComputeHash(stream);
                // BitConverter produces uppercase pairs such as "AB-CD"; removing the dashes
                // leaves 64 hex characters, and the case-insensitive comparison lets a lowercase
                // expected value match.
                var actualHex = BitConverter.ToString(hashBytes).Replace("-", "");
                return string.Equals(actualHex, expectedSha256Hex, StringComparison.OrdinalIgnoreCase);
            }
        }
    }
}
