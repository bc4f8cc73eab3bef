/*
 * Serializes one team member as a flags byte, the team id as 4 big-endian bytes, four Write8
 * strings (player id, first name, last name, country code) and a captain byte. The flags come from
 * Create, which treats the fields as a chain: a field counts only when it and every field before
 * it in that order has a value. GetPayLoad writes every string and the captain byte whatever the
 * flags say. Read always throws.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutTeamMemberRequest : DataPayload
{
	/// <summary>
	/// These bits go into the inherited ParameterFlags byte. Each one marks a field that Create
	/// found filled in.
	/// </summary>
	[Flags]
	private enum IncludedParameters : byte
	{
		None = 0x00,
		PlayerIdIncluded = 0x01,
		FirstNameIncluded = 0x02,
		LastNameIncluded = 0x04,
		CountryCodeIncluded = 0x08,
		CaptainIncluded = 0x10
	}

	public static PutTeamMemberRequest Create(TeamMemberModel teamMember)
	{
		return Create(teamMember.TeamId, teamMember.PlayerId, teamMember.FirstName, teamMember.LastName, teamMember.CountryCode, teamMember.Captain);
	}

	public static PutTeamMemberRequest Create(int teamId, string playerId, string firstName, string lastName, string countryCode, bool? captain)
	{
		// With no player id, no flag is set at all, even if later fields have values.
		var includedParameters = IncludedParameters.None;

		// The chain stops at the first blank field. For example, player "P" with a blank first
		// name and last name "L" gives only PlayerIdIncluded (0x01), and whitespace-only strings
		// count as blank.
		if (!string.IsNullOrWhiteSpace(playerId))
		{
			if (!string.IsNullOrWhiteSpace(firstName))
			{
				if (!string.IsNullOrWhiteSpace(lastName))
				{
					if (!string.IsNullOrWhiteSpace(countryCode))
					{
						if (captain.HasValue)
						{
							// 0x10|0x08|0x04|0x02|0x01 = 0x1F, meaning every field is present.
							includedParameters = IncludedParameters.CaptainIncluded | IncludedParameters.CountryCodeIncluded | IncludedParameters.LastNameIncluded | IncludedParameters.FirstNameIncluded | IncludedParameters.PlayerIdIncluded;
						}
						else
						{
							// Captain is null here, so the flags are 0x0F.
							includedParameters = IncludedParameters.CountryCodeIncluded | IncludedParameters.LastNameIncluded | IncludedParameters.FirstNameIncluded | IncludedParameters.PlayerIdIncluded;
						}
					}
					else
					{
						// 0x07: player, first name and last name.
						includedParameters = IncludedParameters.LastNameIncluded | IncludedParameters.FirstNameIncluded | IncludedParameters.PlayerIdIncluded;
					}
				}
				else
				{
					// 0x03: player and first name.
					includedParameters = IncludedParameters.FirstNameIncluded | IncludedParameters.PlayerIdIncluded;
				}
			}
			else
			{
				includedParameters = IncludedParameters.PlayerIdIncluded;
			}
		}


		// Convert.ToBoolean turns a null captain into false, so the Captain property cannot tell
		// "no captain given" apart from "not captain"; only the missing CaptainIncluded bit
		// carries that difference.
		return new PutTeamMemberRequest
		{
			ParameterFlags = (byte)includedParameters,
			TeamId = teamId,
			PlayerId = playerId,
			FirstName = firstName,
			LastName = lastName,
			CountryCode = countryCode,
			Captain = Convert.ToBoolean(captain)
		};
	}

    public int TeamId { get; set; }
    public string PlayerId { get; set; }
    public string FirstName { get; set; }
    public string LastName { get; set; }
    public string CountryCode { get; set; }
    /// <summary>
    /// This is false when the caller passed a null captain; see Create.
    /// </summary>
    public bool Captain { get; set; }

    public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				//  Mandatory parameters
				outputStream.Write(ParameterFlags);            // IncludedParameters, 1 byte(flags)
				outputStream.Write(BigEndian.ToBigEndian(TeamId));   // TeamId, 32- bit signed integer (4 bytes big endian format with a range from -2147483648 to 2147483647).
				// The strings are written even when their flag is clear, so the byte positions do
				// not depend on the flags.
				outputStream.Write8(PlayerId);
				outputStream.Write8(FirstName);
				outputStream.Write8(LastName);
				outputStream.Write8(CountryCode);

				//  Optional parameters

				outputStream.Write(Convert.ToByte(Captain));            // CaptainIncluded, 1 byte , 1 = true
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}
