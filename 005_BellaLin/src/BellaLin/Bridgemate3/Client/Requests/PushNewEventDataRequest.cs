/*
 * Builds a request payload by writing the Content string into an in-memory buffer through
 * DataOutputStream.WriteVector and returning the resulting bytes.
 */
using BM3Infrastructure.Services.PacketServices;
using System.Diagnostics.CodeAnalysis;
using System.IO;


namespace BellaLin.Bridgemate3.Client.Requests
{

    public class PushNewEventDataRequest : DataPayload
    {
        public string Content { get; set; }

        public PushNewEventDataRequest(){
            // Content holds this fixed greeting until a caller assigns another value before
            // GetPayLoad runs.
            Content = "Hello world!";
        }

		public override byte[] GetPayLoad()
		{
			byte[] bArray;
			using (MemoryStream stream = new MemoryStream())
			{
				using (DataOutputStream stream2 = new DataOutputStream(stream))
				{
					stream2.WriteVector(this.Content);
				}
				// The bytes are copied after the writer's using block ends; MemoryStream.ToArray
				// still works even if that disposal closed the stream.
				bArray = stream.ToArray();
			}
			return bArray;
		}

		public override void Read(IDataInputStream inputStream)
		{
		}
	}
}
