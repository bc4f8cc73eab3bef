using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;
/*
Response from Bridgemate device on "GET_BRIDGEMATE"
# of Bridgemates (Int16)
+Record(how many BM's are give whthin the record)
Section (String8)
Table (Int32)
Direction B3I_Direction Byte
Mac Address (String8)
Battery Level (Byte)
Connected State (Byte) (false/true)
Locked Status (Byte) (false/true)
Mode - B3I_BridgemateModes (Int32)
*/
public class GetBridgemateResponse : DataPayload
{
    public short NumberOfBridgemates { get; set; }
    public List<BridgemateModel> BridgemateList;

    public GetBridgemateResponse() : base()
    {
        BridgemateList = new List<BridgemateModel>();
    }

    public override byte[] GetPayLoad()
    {
        throw new NotImplementedException();
    }

    public override void Write(IDataOutputStream outputStream)
    {
        throw new NotImplementedException();
    }

    public override void Read(IDataInputStream inputStream)
    {
        DecodePayloadLength(inputStream);
        // Count in host byte order. The layout is described in the comment above the class.
        NumberOfBridgemates = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
        for (int record = NumberOfBridgemates; record > 0; record--)
        {
            BridgemateModel nextModel = new BridgemateModel(BridgemateModel.ConnectionMode.Unknown, false)
            {
                SectionLetterId = inputStream.ReadString8(),
                TableNumberId = inputStream.ReadBigEndianInt32(),
                Direction = (B3I_Direction)inputStream.ReadByte(),
                Mac = inputStream.ReadString8(),
                BatteryLevel = inputStream.ReadByte(),
                ConnectedState = Convert.ToBoolean(inputStream.ReadByte()),
                LockedState = Convert.ToBoolean(inputStream.ReadByte()), 
                Mode = (BridgemateModel.ConnectionMode)(inputStream.ReadBigEndianInt32() + 1),
            };
            BridgemateList.Add(nextModel);
        }
    }
}
