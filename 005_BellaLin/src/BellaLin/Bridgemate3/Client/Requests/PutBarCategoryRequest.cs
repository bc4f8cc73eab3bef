/*
 * Writes bar category records back to back, with no count, length or flags prefix. Each record is
 * CategoryId through its raw Write overload, SortOrder big-endian, then the name through Write8.
 */
using System.Collections.Generic;
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBarCategoryRequest : DataPayload
{
	public List<BarCategoryModel> Categories { get; set; }

	public PutBarCategoryRequest()
	{
		Categories = new List<BarCategoryModel>();
	}

	/// <summary>
	/// Stores the caller's list reference as it is, so later changes to that list appear in the
	/// payload.
	/// </summary>
	public static PutBarCategoryRequest Create(List<BarCategoryModel> categories)
	{
		return new PutBarCategoryRequest
			{
				Categories = categories
			};
	}
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			// An empty list yields a zero-length payload; a null one throws here.
			foreach (var category in Categories)
			{
				dataOutputStream.Write(category.CategoryId);
				dataOutputStream.Write(BigEndian.ToBigEndian(category.SortOrder));
				dataOutputStream.Write8(category.CategoryName);
			}
		}
		return memoryStream.ToArray();
	}
}
