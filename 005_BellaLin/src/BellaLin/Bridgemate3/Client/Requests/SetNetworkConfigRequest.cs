using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests;

/// <summary>
/// Request that sets a terminal's Wi-Fi network. Each value is preceded by its tag byte.
/// </summary>
public class SetNetworkConfigRequest : DataPayload
{
	////////////////////////////////////////////////////
	//                                                //
	//    Parameter Tags for  SetNetworkConfig        //
	//                                                //
	////////////////////////////////////////////////////

	private enum ParameterTags : Byte
	{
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
		/// <summary>
		/// Any WPA flavour, as the constructor's default.
		/// </summary>
		WPA = 0x10     // Any WPA flavor, regular or Enterprize.
	};

	public SetNetworkConfigRequest()
	{
		Authentication = AuthenticationType.WPA;
	}

    public string AccesspointName { get; set; }
	public AuthenticationType Authentication { get; set; }
    public string PreSharedKey { get; set; }
	public int? NetIP { get; set; }
	public int? NetMask { get; set; }
	public int? NetDefaultGateway { get; set; }

	public override void Read(IDataInputStream inputStream)
	{
		throw new NotSupportedException();
	}

	public override byte[] GetPayLoad()
	{
		// The access point name is required, so the request throws before any bytes are written.
		if (AccesspointName.IsNullOrWhiteSpace())
		{
			throw new ArgumentNullException(nameof(AccesspointName));
        }

		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputSteam = new DataOutputStream(payloadBuffer))
			{
                //  Optional (but hugely recommended) parameters
                outputSteam.Write((byte)ParameterTags.APNAME);
				outputSteam.Write8(AccesspointName);
                outputSteam.Write((byte)ParameterTags.AUTHTYPE);
                outputSteam.Write((byte)Authentication);

                //  Parameters that become mandatory if any IP stuff (other than using DHCP) needs to be changed as well

                outputSteam.Write((byte)ParameterTags.PSK);
                outputSteam.Write8(PreSharedKey);

                // The IP values are added only when set. Each one is 4 big-endian bytes after its
                // tag.
                if (NetIP.HasValue)
				{
                    outputSteam.Write((byte)ParameterTags.NETIP);
                    outputSteam.Write(BigEndian.ToBigEndian(NetIP.Value));  //  32-bit unsigned integer (always 4 bytes  )
                }

				if (NetMask.HasValue)
				{
                    outputSteam.Write((byte)ParameterTags.NETMASK);
                    outputSteam.Write(BigEndian.ToBigEndian(NetMask.Value));
                }

                if (NetDefaultGateway.HasValue)
				{
                    outputSteam.Write((byte)ParameterTags.NETDEFGW);
                    outputSteam.Write(BigEndian.ToBigEndian(NetDefaultGateway.Value));
                }
			}

            return payloadBuffer.ToArray();
        }
    }

}
