/*
 * Builds the packet that writes a player's name for a round, seat and moment. After the header
 * come the round byte, the packed direction/moment byte, the UTF-8 first name, the 0x1E separator,
 * and the UTF-8 last name. The constructor enforces a combined length limit before anything is
 * stored.
 */
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using System;
using System.Collections.Generic;
using System.Text;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetPlayerNameEmulationRequest : EmulationRequest
    {
        public SetPlayerNameEmulationRequest(string firstName, string lastName, byte roundNumber, ExtendedEmulationDirection direction, EmulationMoment moment)
        {
            // The limit counts string characters, not the UTF-8 bytes written later: "José" is 4
            // characters but 5 bytes. A null name throws here when its Length is read.
            if (firstName.Length + lastName.Length > 40)
            {
                throw new ArgumentException("First and last names combined cannot be larger than 40 characters.");
            }
            FirstName = firstName;
            LastName = lastName;
            RoundNumber = roundNumber;
            Direction = direction;
            Moment = moment;
        }

        public override EventQueueItemType EmulatedType => EventQueueItemType.SetPlayerName;

        public static readonly byte NameSeparator = 0x1F; // hex '1F'
        public static readonly byte FirstNameLastNameSeparator = 0x1E; // hex '1E'

        public string FirstName { get; }
        public string LastName { get; }
        public byte RoundNumber { get; }
        public ExtendedEmulationDirection Direction { get; }
        public EmulationMoment Moment { get; }

        public override byte[] GetBytes()
        {
            List<byte> bytes = new List<byte>();


            bytes.AddRange(GetHeader());
            bytes.Add(RoundNumber);
            int directionMoment = (int)Direction;
            // Same packing as the name read request: direction in the bits above the lowest two,
            // moment in the lowest two.
            directionMoment = (directionMoment << 2);
            directionMoment |= (int)Moment;
            bytes.Add((byte)directionMoment);
            bytes.AddRange(Encoding.UTF8.GetBytes(FirstName));
            // The separator is always written, so an empty last name still leaves a trailing 0x1E,
            // and an empty first name makes 0x1E the first name byte.
            bytes.Add(FirstNameLastNameSeparator);
            bytes.AddRange(Encoding.UTF8.GetBytes(LastName));

            return bytes.ToArray();
        }
    }
}
