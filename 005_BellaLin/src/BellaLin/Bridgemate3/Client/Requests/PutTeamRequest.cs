/*
 * Serializes a team as a flags byte, the team id as 4 big-endian bytes, then the team name and the
 * country code, each written with Write8. Create sets the flags so that the country code counts
 * only when a team name is present too. Both strings are always written, whatever the flags say.
 * Read always throws.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutTeamRequest : DataPayload
{
	/// <summary>Bits of ParameterFlags: which fields after the team id count.</summary>
	[Flags]
	private enum IncludedParameters : byte { None = 0, TeamNameIncluded = 1, CountryCodeIncluded = 2 }

	public static PutTeamRequest Create(TeamModel team)
	{
		return Create(team.TeamId, team.TeamName, team.CountryCode);
	}

	public static PutTeamRequest Create(int teamId, string teamName, string countryCode)
	{
		// Whitespace-only strings count as missing.
		var includedParameters = IncludedParameters.None;

		// Examples: name "A" with a blank country gives 0x01; name "A" with country "NL" gives
		// 0x03; a blank name with country "NL" gives 0x00, because the country is ignored without
		// a name.
		if (!string.IsNullOrWhiteSpace(teamName))
		{
			if (!string.IsNullOrWhiteSpace(countryCode))
			{
				includedParameters = IncludedParameters.CountryCodeIncluded | IncludedParameters.TeamNameIncluded;
			}
			else
			{
				includedParameters =  IncludedParameters.TeamNameIncluded;
			}
		}
		else
		{
			includedParameters = IncludedParameters.None;
		}

		return new PutTeamRequest
		{
			ParameterFlags = (byte)includedParameters,
			TeamId = teamId,
			TeamName = teamName,
			CountryCode = countryCode
		};
	}

    public int TeamId { get; set; }
    public string TeamName { get; set; }
    public string CountryCode { get; set; }

    public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				//  Mandatory parameters
				outputStream.Write(ParameterFlags);                      // IncludedParameters, 1 byte(flags)
				outputStream.Write(BigEndian.ToBigEndian(TeamId));       // TeamId, 32- bit signed integer (4 bytes big endian format with a range from -2147483648 to 2147483647).
				// Both strings go out even when the flags exclude them, so the layout stays fixed.
				outputStream.Write8(TeamName);
				outputStream.Write8(CountryCode);
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}
