/*
 * Turns a log message into a request payload that holds only that string, written with Write8 and
 * no flags byte.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DoLogRequest: DataPayload 
    {
        public DoLogRequest()
        {
        }

        public string LogMessage { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {                
                    // LogMessage is written as set, with no length limit or blank check applied
                    // first.
                    stream.Write8(LogMessage);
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
