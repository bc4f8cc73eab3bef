using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// Fetches one Bridgemate by section, table and direction. Unlike most requests, it also
    /// implements Read.
    /// </summary>
    public class GetBridgemateRequest:DataPayload
    {

        /// <summary>
        /// SectionLetterId: letter or string of the Bridgemate Section like 'a'
        /// </summary>
        public string SectionLetterId { get; set; }

        /// <summary>
        /// Table number within Bridgemate section
        /// </summary>      
        public int TableNumberId { get; set; }

        /// <summary>
        /// North / South at Pairs or East / West at Pairs
        /// See enum
        /// </summary>
        public B3I_Direction Direction { get; set; }
     
        /// <summary>
        /// Flags, section, table as big-endian, then direction as one byte.
        /// </summary>
        public override byte[] GetPayLoad()
        {
            using (var stream = new MemoryStream())
            {
                using (var writer = new DataOutputStream(stream))
                {

                    writer.Write(ParameterFlags);                                      
                    
                    writer.Write8(SectionLetterId);

                    writer.Write(BigEndian.ToBigEndian(TableNumberId));

                    writer.Write((byte)Direction);
                }
                return stream.ToArray();
            }
        }


        /// <summary>
        /// Fields are read in the order GetPayLoad writes them, after the payload length is
        /// decoded.
        /// </summary>
        public override void Read(IDataInputStream inputStream)
        {
            this.DecodePayloadLength(inputStream);
            this.ParameterFlags = inputStream.ReadByte();
            this.SectionLetterId = inputStream.ReadString8();
            this.TableNumberId = inputStream.ReadBigEndianInt32();       
            this.Direction = (B3I_Direction)inputStream.ReadByte();
        }
    }
}
