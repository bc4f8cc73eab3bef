/*
 * Builds the variable fetch payload: a big-endian 16-bit count, then each name through Write8,
 * with no flags byte.
 */
using System.Collections.Generic;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetVariablesRequest : DataPayload
{
	/// <summary>
	/// Not derived from NamesOfVariablesList. Keep it equal to the list's Count by hand; a null
	/// list throws in the foreach.
	/// </summary>
	public short NumberOfVariables { get; set; }
	public List<string> NamesOfVariablesList { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(BigEndian.ToBigEndian(NumberOfVariables));
			foreach (string namesOfVariables in NamesOfVariablesList)
			{
				dataOutputStream.Write8(namesOfVariables);
			}
		}
		return memoryStream.ToArray();
	}
}
