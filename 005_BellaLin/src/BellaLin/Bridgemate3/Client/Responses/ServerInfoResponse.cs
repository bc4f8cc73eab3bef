/*
 * Decodes server information: after the length prefix come two big-endian 32-bit ints for the
 * protocol and server versions, then the firmware and options strings. The firmware string is
 * parsed into FirmwareProperties as ';'-separated key:value pairs. The HwVersion entry, when it
 * parses as an int, becomes HardwareVersion through ToVersion. Encoding this type throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class ServerInfoResponse : DataPayload
    {
        public const string HardwareVersionKey = "HwVersion";

        public ServerInfoResponse()
        {
            FirmwareProperties = new Dictionary<string, string>();
            // Stays the empty Version (0.0) when the firmware string has no HwVersion entry or its
            // value is not an integer.
            HardwareVersion = new Version();
        }

        public Version HardwareVersion { get; set; }

        public int ProtocolVersion { get; set; }

        public int ServerVersion { get; set; }

        public string ServerFirmware { get; set; }

        public Dictionary<string, string> FirmwareProperties { get; set; }

        public string ServerOptions { get; set; }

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
            DecodePayloadLength(inputStream);
            ProtocolVersion = inputStream.ReadBigEndianInt32();
            ServerVersion = inputStream.ReadBigEndianInt32();
            ServerFirmware = inputStream.ReadString8();
            ServerOptions = inputStream.ReadString8();
            // Only the first colon separates key from value: "a:1;b:2:3;c" gives a→"1" and
            // b→"2:3", while "c" is dropped for having no colon.
            var kvpList = ServerFirmware.Split(';')
                .Select(kvp => kvp.Split(':'))
                .Where(kvp => kvp.Count() >= 2)
                .Select(e => new KeyValuePair<string, string>(e[0], string.Join(":", e.Skip(1))));
            // ToDictionary throws ArgumentException if the same key appears twice in the firmware
            // string.
            FirmwareProperties = kvpList.ToDictionary(kvp => kvp.Key, kvp => kvp.Value);
            var hardwareVersionString = FirmwareProperties.SafeGet(HardwareVersionKey);
            if (hardwareVersionString is not null && int.TryParse(hardwareVersionString, out var hardwareVersion))
            {
                HardwareVersion = hardwareVersion.ToVersion();
            }
        }
    }
}
