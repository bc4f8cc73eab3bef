/*
 * Builds and serializes a player record: id, first and last name, country code and a search string
 * made from the names without diacritics. CreatePutPlayerRequest turns null arguments into empty
 * strings, upper-cases the country code and validates through ValidatePlayerParameters. When a
 * check fails it logs a warning and returns null; otherwise it trims the values into a new
 * request. GetPayLoad then writes the flags byte followed by the five strings. Reading into this
 * type throws.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Exceptions;
using BM3Infrastructure.Helpers;

using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;

using BM3Infrastructure.Services.PacketServices;

using static BM3Infrastructure.Enums.CommunicationResult;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary> Request sent to Bridgemate3 using B3I-PUT-PLAYER </summary>
    public class PutPlayerRequest : DataPayload
    {
        /// <summary>Bits of ParameterFlags: all five fields.</summary>
        [Flags]
        private enum IncludedParameters : byte { Full = 0x1F }

        /// <summary>
        /// Allows zero to three letters A to Z, so an empty country code passes.
        /// </summary>
        public const string countryCodeRegex = "^[A-Z]{0,3}$";

        public string? PlayerId { get; set; }

        public string FirstName   { get; set; }
        public string LastName    { get; set; }
        public string CountryCode { get; set; }

        private string NormalizedFirstName => FirstName.RemoveDiacritics();
        private string NormalizedLastName  => LastName.RemoveDiacritics();

        /// <summary>
        /// Computed on each read from the current names, with a space between them; GetPayLoad
        /// sends it as the fifth string.
        /// </summary>
        public string SearchString => new[] { NormalizedFirstName, NormalizedLastName }.Concatenate(" ");

        public static PutPlayerRequest CreatePutPlayerRequest(PlayerModel player) => CreatePutPlayerRequest(player.PlayerNumberId, player.FirstName, player.LastName, player.CountryCode);

        /// <summary>
        ///     Creates a request to be sent to the BridgeMate 3 server. Request B3I-PUT-PLAYER is used.
        /// </summary>
        /// <param name="playerId">
        ///     Identification of the to be handled player with a maximum of 16 characters.
        /// </param>
        /// <param name="firstName">Users' first name.</param>
        /// <param name="lastName">Users' last name.</param>
        /// <param name="countryCode">Users's country code with a maximum length of 3 characters.</param>
        /// <returns>A <see cref="PutPlayerRequest"/> that contains all information, or <see langword="null"/> if a value is out of range.</returns>
        public static PutPlayerRequest? CreatePutPlayerRequest(string? playerId, string firstName, string lastName, string countryCode)
        {
            string logMessage =
                $"{HELPER_NAME}.{nameof(CreatePutPlayerRequest)}({nameof(playerId)}: '{playerId,10}', {nameof(firstName)}: {firstName,-10}, {nameof(lastName)}: {lastName,-18}, {nameof(countryCode)}: '{countryCode}')";

            DebugLogger.Debug(logMessage);
            NameLogger.Debug(logMessage);

            // Nulls become empty strings so the validation and Trim calls below do not fail on
            // them.
            playerId    = playerId    ?? string.Empty;
            firstName   = firstName   ?? string.Empty;
            lastName    = lastName    ?? string.Empty;
            // ToUpper uses the current culture; a letter outside A to Z, such as an accented one,
            // still fails the country code check after upper-casing.
            countryCode = (countryCode ?? string.Empty).ToUpper();

            var includeParameters = (byte)IncludedParameters.Full;

            // Validation sees the untrimmed values, so surrounding spaces count toward the 16 and
            // 40 character limits, and a code like " AB" fails the pattern even though Trim below
            // would remove the space.
            var (validationResult, errorMessage) = ValidatePlayerParameters(playerId, firstName, lastName, countryCode);
            if (validationResult != Success)
            {
                var message = $"Player '{playerId}' ('{firstName} {lastName}') is not uploaded: {errorMessage}";
                DebugLogger.Warn(message);
                NameLogger.Warn(message);

                // A null return means nothing is uploaded for this player; callers must check for
                // it.
                return null;
            }

            return new PutPlayerRequest
                   {
                       ParameterFlags  = includeParameters,
                       PlayerId        = playerId.Trim(),

                       FirstName       = firstName.Trim(),
                       LastName        = lastName.Trim(),
                       CountryCode     = countryCode.Trim()
                   };
        }

        public override byte[] GetPayLoad()
        {
            using var    ms  = new MemoryStream();
            using (var outputStream = new DataOutputStream(ms))
            {
                outputStream.Write(ParameterFlags);

                outputStream.Write8(PlayerId!);
                outputStream.Write8(FirstName);
                outputStream.Write8(LastName);
                outputStream.Write8(CountryCode);
                outputStream.Write8(SearchString);
            }

            return ms.ToArray();
        }

        /// <inheritdoc />
        public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();

        /// <summary>
        ///     Validates whether the provided arguments can uploaded using request B3I-PUT-PLAYER
        /// </summary>
        public static (CommunicationResult Success, string ErrorMessage) ValidatePlayerParameters(string playerId, string playerFirstName, string playerLastName, string countryCode)
        {
            // Checks run in this order and the first failure is returned: an id of 17 characters
            // fails, an empty id fails, and a first plus last name of 41 characters fails.
            // playerId and the names tolerate null, but a null countryCode makes Regex.IsMatch
            // throw.
            if ((playerId ?? "").Length > 16)                  { return (CommunicationResult.OutOfRange, "PlayerId length cannot exceed 16 characters."); }
            if ((playerId ?? "").Length == 0)                  { return (CommunicationResult.OutOfRange, "PlayerId length cannot be zero length."); }
            if ((playerFirstName ?? "").Length + (playerLastName ?? "").Length > 40) { return (CommunicationResult.OutOfRange, "Firstname+ Lastname length cannot exceed 40 characters."); }
            if (!Regex.IsMatch(countryCode, countryCodeRegex)) { return (CommunicationResult.OutOfRange, "Country code must be zero to three upper case characters."); }

            return (Success, "");
        }
    }
}
