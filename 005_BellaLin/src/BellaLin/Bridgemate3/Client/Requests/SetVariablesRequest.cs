/*
 * Sends named string variables: the count as 2 big-endian bytes, then each key and value via
 * Write8. NumberOfVariables is set separately from KeyValueList, and GetPayLoad writes it without
 * comparing it to the dictionary's entry count. Read always throws.
 */
using System.Collections.Generic;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class SetVariablesRequest : DataPayload
{
    public short NumberOfVariables { get; set; }
    public IDictionary<string, string> KeyValueList { get; set; }

    public SetVariablesRequest()
	{
        this.KeyValueList = new Dictionary<string, string>();
    }

    public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
                outputStream.Write(BigEndian.ToBigEndian(NumberOfVariables));

				// The pairs go out in the dictionary's enumeration order. Dictionary does not
				// guarantee that this order matches insertion order.
				foreach (var keyValuePair in KeyValueList)
				{
					outputStream.Write8(keyValuePair.Key);
					outputStream.Write8(keyValuePair.Value);
				}
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}
