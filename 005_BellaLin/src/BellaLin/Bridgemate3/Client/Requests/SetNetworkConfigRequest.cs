/*
 * Builds a tag-value payload for Wi-Fi and IP settings, where every value is preceded by its
 * one-byte ParameterTags code. The access point name, the authentication type and the pre-shared
 * key are always written, in that order. Address, mask and gateway follow only when set, each as 4
 * big-endian bytes. GetPayLoad throws before writing anything if the access point name is missing.
 * Read always throws.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests;

public class SetNetworkConfigRequest : DataPayload
{
	////////////////////////////////////////////////////
	//                                                //
	//    Parameter Tags for  SetNetworkConfig        //
	//                                                //
	////////////////////////////////////////////////////

	private enum ParameterTags : Byte
	{
		/// <summary>
		/// Tag values are written as the first byte of each field.
		/// </summary>
		APNAME = 0,
		AUTHTYPE = 1,
		PSK = 2,
		NETIP = 16,
		NETMASK = 17,
		NETDEFGW = 24
	};

	////////////////////////////////////////////////////
	//                                                //
	//    Authentication types                        //
	//                                                //
	////////////////////////////////////////////////////

	public enum AuthenticationType
	{
		None = 0x00,    // Open network, no secret, no code needed.
		WPA = 0x10     // Any WPA flavor, regular or Enterprize.
	};

	public SetNetworkConfigRequest()
	{
		// Authentication defaults to WPA, so it is sent as 0x10 unless a caller changes it.
		Authentication = AuthenticationType.WPA;
	}

    public string AccesspointName { get; set; }
	public AuthenticationType Authentication { get; set; }
    public string PreSharedKey { get; set; }
	/// <summary>
	/// A null value leaves out both the tag and the value; see GetPayLoad.
	/// </summary>
	public int? NetIP { get; set; }
	public int? NetMask { get; set; }
	public int? NetDefaultGateway { get; set; }

	public override void Read(IDataInputStream inputStream)
	{
		throw new NotSupportedException();
	}

	public override byte[] GetPayLoad()
	{
		// The check runs before the buffers are created, so a missing name produces no partial
		// payload.
		if (AccesspointName.IsNullOrWhiteSpace())
		{
			throw new ArgumentNullException(nameof(AccesspointName));
        }

		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
                //  Optional (but hugely recommended) parameters
                outputStream.Write((byte)ParameterTags.APNAME);
				outputStream.Write8(AccesspointName);
                outputStream.Write((byte)ParameterTags.AUTHTYPE);
                outputStream.Write((byte)Authentication);

                //  Parameters that become mandatory if any IP stuff (other than using DHCP) needs to be changed as well

                outputStream.Write((byte)ParameterTags.PSK);
                // The key is written even when Authentication is None.
                outputStream.Write8(PreSharedKey);

                // Example: with only NetIP set, the payload ends with tag 16 followed by 4 bytes;
                // with all three set, the tags 16, 17 and 24 appear in that order.
                if (NetIP.HasValue)
				{
                    outputStream.Write((byte)ParameterTags.NETIP);
                    outputStream.Write(BigEndian.ToBigEndian(NetIP.Value));  //  32-bit unsigned integer (always 4 bytes  )
                }

				if (NetMask.HasValue)
				{
                    outputStream.Write((byte)ParameterTags.NETMASK);
                    outputStream.Write(BigEndian.ToBigEndian(NetMask.Value));
                }

                if (NetDefaultGateway.HasValue)
				{
                    outputStream.Write((byte)ParameterTags.NETDEFGW);
                    outputStream.Write(BigEndian.ToBigEndian(NetDefaultGateway.Value));
                }
			}

            return payloadBuffer.ToArray();
        }
    }

}
