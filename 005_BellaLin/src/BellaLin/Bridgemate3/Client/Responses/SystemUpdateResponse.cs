/*
 * Decodes a system update status. Every payload starts with a Unix time in seconds, a result byte
 * and a progress byte. A longer payload carries either an error detail string, or a file name, an
 * update type code, an alert string and a counted list of localized messages. The alert and
 * message section is read inside a try block: a failure there is logged as a warning and keeps
 * whatever was read before it. ConvertUpdateType maps the short type codes to UpdateType; encoding
 * throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class SystemUpdateResponse : DataPayload
    {
        /// <summary>
        /// Receives the exceptions that Read catches while parsing the alert and messages.
        /// </summary>
        private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
        /// <summary>
        /// These codes are compared against the lower-cased input in ConvertUpdateType, so they
        /// must stay lower case.
        /// </summary>
        private const string ApplicationUpdateType = "app";
        private const string KernelUpdateType = "ker";
        private const string BootloaderUpdateType = "boot";
        private const string FirmwareUpdateType = "fw";
        private const string PicFirmwareUpdateType = "rf";

        /// <summary>
        /// ResultDetail and Messages keep these empty defaults when the payload ends before their
        /// fields; UpdateResult is always overwritten by Read.
        /// </summary>
        public SystemUpdateResponse()
        {
            UpdateResult = SystemUpdateResult.NoUpdate;
            ResultDetail = string.Empty;
            Messages = new List<(string Language, string Title, string Message)>();
        }

        public DateTime DateTime { get; set; }

        public SystemUpdateResult UpdateResult { get; set; }

        public int Progress { get; set; }

        public string ResultDetail { get; set; }

        public string FileName { get; set; }

        public string MessageAlert { get; set; }

        public string AlertType { get; private set; }

        public string AlertAction { get; private set; }

        public List<(string Language, string Title, string Message)> Messages { get; set; }

        public UpdateType SystemUpdateType { get; set; }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
            var payloadLength = DecodePayloadLength(inputStream);

            var unixEpochSeconds = inputStream.ReadBigEndianInt64();
            // Seconds since the Unix epoch, converted to the machine's local time.
            DateTime = DateTimeOffset.FromUnixTimeSeconds(unixEpochSeconds).LocalDateTime;

            UpdateResult = (SystemUpdateResult)inputStream.ReadByte();
            Progress = inputStream.ReadByte();

            // Time, result and progress take 8 + 1 + 1 = 10 bytes, so a length of 10 or less means
            // no further fields are read.
            if (payloadLength <= 10) return;

            // An error result carries only a detail string; the file, type, alert and message
            // fields are left unset.
            if (UpdateResult == SystemUpdateResult.Error)
            {
                ResultDetail = inputStream.ReadString8();
                return;
            }

            FileName = inputStream.ReadString8();
            // This call sits outside the try block, so an unknown type code throws
            // ArgumentOutOfRangeException out of Read.
            SystemUpdateType = ConvertUpdateType(inputStream.ReadString8());
            try
            {
                MessageAlert = inputStream.ReadString8();
                // An alert "x:y" gives AlertType "x" and AlertAction "y"; for "a:b:c" the middle
                // part is dropped, and with no colon both stay null.
                if (MessageAlert?.Contains(":") == true)
                {
                    var alertSplit = MessageAlert.Split(':');
                    AlertType = alertSplit.FirstOrDefault() ?? "";
                    AlertAction = alertSplit.LastOrDefault() ?? "";
                }

                // The count is a single byte, so at most 255 messages follow; zero leaves Messages
                // empty.
                var numberOfMessages = inputStream.ReadByte();
                Messages = new List<(string Language, string Title, string Message)>();
                for (var i = 1; i <= numberOfMessages; i++)
                {
                    var language = inputStream.ReadString8();
                    var title = inputStream.ReadString8();
                    var message = inputStream.ReadString8();
                    // Turns literal backslash-n sequences in the text into CRLF line breaks.
                    message = message.Replace(@"\n", "\r\n");
                    Messages.Add((language, title, message));
                }
            }
            catch (Exception exception)
            {
                // The exception is only logged, so Read returns normally with the alert and
                // messages parsed up to the failure.
                DebugLogger.Warn(exception);
            }

        }

        /// <summary>
        /// Lower-cases the code before matching, so "APP" maps to Application. Unknown codes throw
        /// ArgumentOutOfRangeException with the code as the parameter name, and a null code throws
        /// NullReferenceException from ToLower.
        /// </summary>
        public static UpdateType ConvertUpdateType(string updateType)
        {
            switch (updateType.ToLower())
            {
                case ApplicationUpdateType:
                    return UpdateType.Application;
                case BootloaderUpdateType:
                    return UpdateType.BootLoader;
                case FirmwareUpdateType:
                    return UpdateType.Firmware;
                case KernelUpdateType:
                    return UpdateType.Kernel;
                case PicFirmwareUpdateType:
                    return UpdateType.PICFirmware;
                default:
                    throw new ArgumentOutOfRangeException(updateType);
            }
        }

        /// <summary>
        /// ConvertUpdateType never returns NotSet; it is the value SystemUpdateType holds until
        /// Read assigns it.
        /// </summary>
        public enum UpdateType
        {
            NotSet,
            Application,
            Kernel,
            BootLoader,
            Firmware,
            PICFirmware,
        }

        /// <summary>
        /// Byte-backed, so the result byte casts directly; a byte with no named member is kept as
        /// its raw value.
        /// </summary>
        public enum SystemUpdateResult : byte
        {
            NoUpdate = 0x00,
            UpdateAvailable = 0x01,
            Executed = 0x10,
            TooLittleStorage = 0xFD,
            Busy = 0xFE,
            Error = 0xFF

        }
    }
}
