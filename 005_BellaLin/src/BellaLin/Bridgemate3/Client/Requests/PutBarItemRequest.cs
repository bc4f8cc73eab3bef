/*
 * Writes bar item records back to back, with no count or flags prefix. Each record is ItemId and
 * CategoryId through raw Write, SortOrder and Price big-endian, then the name through Write8.
 */
using System.Collections.Generic;
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBarItemRequest : DataPayload
{
	public List<BarItemModel> Items { get; set; }

	public PutBarItemRequest()
	{
		Items = new List<BarItemModel>();
	}

	/// <summary>
	/// Keeps the caller's list reference rather than a copy, so items added later are also written.
	/// </summary>
	public static PutBarItemRequest Create(List<BarItemModel> items)
	{
		return new PutBarItemRequest
		{
			Items = items
		};
	}

	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			foreach (var item in Items)
			{
				dataOutputStream.Write(item.ItemId);
				dataOutputStream.Write(item.CategoryId);
				dataOutputStream.Write(BigEndian.ToBigEndian(item.SortOrder));
				dataOutputStream.Write(BigEndian.ToBigEndian(item.Price));
				dataOutputStream.Write8(item.ItemName);
			}
		}
		return memoryStream.ToArray();
	}
}
