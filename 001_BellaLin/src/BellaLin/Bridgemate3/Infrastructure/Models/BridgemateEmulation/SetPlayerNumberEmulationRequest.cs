/*
 * Validates a player number made of an optional leading asterisk and 1 to 16 digits, then packs it
 * as hex nibbles. A generated number (one that had the asterisk) starts with a 'B' nibble, and
 * each digit becomes one nibble. An 'F' terminator is added when there are fewer than 16 nibbles,
 * and a '0' pads the count to even. Each pair of nibbles becomes one byte after the header, round
 * and direction/moment bytes.
 */
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetPlayerNumberEmulationRequest : EmulationRequest
    {
        /// <summary>
        /// These are hex digit characters, later parsed two at a time with Convert.ToByte(..., 16).
        /// </summary>
        public const char GeneratedNibble = 'B';
        public const char TerminalNibble = 'F';
        public const char TerminalFillerNibble = '0';

        /// <summary>
        /// RegEx for a playernumber, taken from the 
        /// Bridgemate3-Bus-Protocol-XX-XX-XX document
        /// </summary>
        public static readonly string PlayerNumberRegex = @"\*?[0-9]{1,16}";

        public SetPlayerNumberEmulationRequest(string playerNumber, byte roundNumber, ExtendedEmulationDirection direction, EmulationMoment moment)
        {
            // The ^ and \z anchors force the whole string to match. Without them, a string such as
            // "12a" would pass on its leading digits.
            var isPlayerNumberRegex = new Regex($@"^(?:{PlayerNumberRegex})\z");
            if (!isPlayerNumberRegex.IsMatch(playerNumber))
            {
                throw new ArgumentException($"Invalid playernumber: '{playerNumber}'");
            }

            // The asterisk is removed from PlayerNumber and kept only as IsGenerated, which later
            // becomes the 'B' nibble.
            IsGenerated = playerNumber.StartsWith("*");
            PlayerNumber = IsGenerated ? playerNumber.Substring(1) : playerNumber; // remove asterisk

            RoundNumber = roundNumber;
            Direction = direction;
            Moment = moment;
        }

        public override EventQueueItemType EmulatedType => EventQueueItemType.SetPlayerNumber;

        public string PlayerNumber { get; }
        public bool IsGenerated { get; }
        public byte RoundNumber { get; }
        public ExtendedEmulationDirection Direction { get; }
        public EmulationMoment Moment { get; }

        public override byte[] GetBytes()
        {
            List<byte> bytes = new List<byte>();

            bytes.AddRange(GetHeader());
            bytes.Add(RoundNumber);
            int directionMoment = (int)Direction;
            directionMoment = (directionMoment << 2);
            directionMoment |= (int)Moment;
            bytes.Add((byte)directionMoment);
            List<char> nibbles = new List<char>();
            if (IsGenerated)
            {
                nibbles.Add(GeneratedNibble);
            }
            foreach (var character in PlayerNumber)
            {
                nibbles.Add(character);
            }

            // A 16-digit number has no terminator and fills 8 bytes. A generated 16-digit number
            // has 17 nibbles, so it gets no terminator but is padded to 18 nibbles, giving 9
            // bytes.
            if (nibbles.Count < 16) 
            {
                nibbles.Add(TerminalNibble);
            }
            // Trace for "*123": the nibbles are B, 1, 2, 3, then F makes five, then 0 makes six.
            if (nibbles.Count % 2 == 1)
            {
                nibbles.Add(TerminalFillerNibble);
            }

            // Each pair becomes one byte, so the nibbles "B123F0" give 0xB1, 0x23, 0xF0.
            for (var c = 0; c < nibbles.Count / 2; c++)
            {
                var digitPair = new string(nibbles.Skip(c * 2).Take(2).ToArray());
                var nibblePair = Convert.ToByte(digitPair, 16);
                bytes.Add(nibblePair);
            }

            return bytes.ToArray();
        }

    }

}
