/*
 * Builds a refresh request for Bridgemates, narrowed by section, then table, then direction.
 * Unlike most requests, it computes its own flags byte from which properties are set and writes
 * that instead of the inherited ParameterFlags. Each level counts only when every level above it
 * is present. The value fields follow the flags byte in the same order as its bits.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// force the bridgemates to refresh
    /// </summary>
    public class ForceBridgemateRefreshRequest: DataPayload 
    {
        /// <summary>Bits of ParameterFlags: which filters follow the flags byte, in payload order.</summary>
        [Flags]
        private enum IncludedParameters : byte { SectionLetter = 1, TableNumber = 2, Position = 4 }

        public string SectionLetterId { get; set; }
        public int? TableNumberId { get; set; }
        public B3I_Direction? Direction { get; set; }

        /// <summary>
        /// Create copies its arguments into the three properties and does no checking of its own.
        /// </summary>
        public static ForceBridgemateRefreshRequest Create(string sectionLetters="",
            int? tableNumber = null, B3I_Direction? direction = null)
        {
            return new ForceBridgemateRefreshRequest
            {
                SectionLetterId = sectionLetters,
                TableNumberId = tableNumber,
                Direction = direction
            };
        }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    // The flags are built cumulatively. For example, section "A", table 3 and no
                    // direction gives SectionLetter|TableNumber, which is 3, so the payload is 3,
                    // "A", then table 3 in big-endian.
                    IncludedParameters parameters = 0;
                    if (!SectionLetterId.IsNullOrEmpty())
                    {
                        parameters = IncludedParameters.SectionLetter;
                        if (TableNumberId.HasValue)
                        {
                            parameters = IncludedParameters.SectionLetter | IncludedParameters.TableNumber;
                            // A direction without a table, or a table without a section, leaves
                            // its bit unset and is not sent at all.
                            if (Direction.HasValue)
                            {
                                parameters = IncludedParameters.SectionLetter | IncludedParameters.TableNumber | IncludedParameters.Position;
                            }
                        }
                    }
                    stream.Write((byte)parameters);

                    if (!SectionLetterId.IsNullOrEmpty())
                    {
                        stream.Write8(SectionLetterId);
                    }

                    // The value fields are written only when their flag was set above.
                    if ((parameters & IncludedParameters.TableNumber) != 0)
                    {
                        // This .Value cannot fail, because the TableNumber bit is set only inside
                        // the TableNumberId.HasValue branch; the same holds for Direction below.
                        stream.Write(BigEndian.ToBigEndian(TableNumberId.Value));
                    }

                    if ((parameters & IncludedParameters.Position) != 0)
                    {
                        stream.Write((byte)Direction.Value);
                    }

                }
                return memoryStream.ToArray();
            }
        }

        public override void Read(IDataInputStream inputStream)
        {
            throw new NotImplementedException();
        }
    }
}
