/*
 * Base for decoded replies. A reply is stored as one header byte and one payload byte, and success
 * means only that the payload equals the subclass's SuccessByte; the header is not compared.
 * SetResponse keeps the first payload byte, or 0 for an empty sequence.
 */
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public abstract class EmulationResponse
    {
        public EmulationResponse()
        {
        }

        public EmulationResponse(byte header, byte payload)
        {
            Header = header;
            Payload = payload;
        }

        #region Properties and indexers

        public byte Header { get; protected set; }
        public byte Payload { get; protected set; }
        public static byte ProtocolNumber => 0x01;
        public static byte ResponseFlag => 0x40; // ASCII 64
        public (byte Header, byte Payload) Response => (Header, Payload);
        /// <summary>
        /// 0x40 | 0x01 = 0x41, which SuccessResponse pairs with the subclass's SuccessByte.
        /// </summary>
        public static byte ResponseByte => (byte) (ResponseFlag | ProtocolNumber);
        public (byte ResponseByte, byte SuccessByte) SuccessResponse => (ResponseByte, SuccessByte);

        public bool RequestSucceeded => Response.Item2 == SuccessByte;

        #endregion

        public virtual void SetResponse(byte header, IEnumerable<byte> payload)
        {
            Header = header;
            Payload = payload.FirstOrDefault();
        }

        public abstract byte SuccessByte { get; }
    }
}
