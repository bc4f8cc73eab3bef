using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    /// <summary>
    /// Reply to a get player names request, holding zero, one or two names in the order they were
    /// received.
    /// </summary>
    public class GetPlayerNamesEmulationResponse : EmulationResponse
    {
        public const byte NameSeparator = 0x1F; // hex '1F'
        public const byte FirstNameLastNameSeparator = 0x1E; // hex '1E'

        public GetPlayerNamesEmulationResponse()
        {
            Names = new List<(string firstName, string lastName)>();
        }

        public override byte SuccessByte => 0x47; // hexadecimal for 'G'

        public List<(string firstName, string lastName)> Names { get; }

        public override void SetResponse(byte header, IEnumerable<byte> payload)
        {
            base.SetResponse(header, payload);

            // All following bytes contain (up to two) names. Up to 40 bytes for name. Each name consists
            // of first name + 0x1E + last name, with names being separated by 0x1F(31). In absence of
            // both names you should expect no data.
            var firstName = payload.Skip(1).TakeWhile(b => b != NameSeparator).ToArray();
            var lastName = payload.SkipWhile(b => b!= NameSeparator).Skip(1).ToArray();
            // Empty segments are skipped, so a reply with no name data leaves Names empty.
            if (firstName.Any()) {
                Names.Add(GetName(firstName));
            }
            if (lastName.Any()) {
                Names.Add(GetName(lastName));
            }
        }

        /// <summary>
        /// If there is no 0x1E separator, all the bytes become the first name and the last name is
        /// an empty string.
        /// </summary>
        internal static (string firstName, string lastName) GetName(byte[] bytes)
        {
            var first = bytes.TakeWhile(b => b != FirstNameLastNameSeparator).ToArray();
            var last = bytes.SkipWhile(b => b != FirstNameLastNameSeparator).Skip(1).ToArray();
            return (Encoding.UTF8.GetString(first), Encoding.UTF8.GetString(last));
        }
    }
}
