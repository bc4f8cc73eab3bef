using System;
using System.Linq;

namespace BM3Infrastructure.Services.PacketServices
{
    public class PacketStrings
    {
        /// <summary>
        /// Picks each of length characters uniformly from 62 letters and digits. A length of 0
        /// gives an empty string, and a negative length throws from Enumerable.Repeat.
        /// </summary>
        public static string RandomString(int length)
        {
            const string chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789abcdefghijklmnopqrstuvwxyz";
            Random random = new Random();
            return new string(Enumerable.Repeat(chars, length)
                .Select(s => s[random.Next(s.Length)]).ToArray());
        }

    }
}
