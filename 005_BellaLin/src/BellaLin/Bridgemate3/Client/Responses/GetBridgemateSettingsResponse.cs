using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;
/*
Response from Bridgemate device on "GET_BM_STATUS"
# of Records (Int16)
+Record(how many Bridgemates are give whthin the record)
Section (String8)
Table (Int32)
Direction B3I_Direction Byte
Number of Settings
+Record (how many settings per Bridgemate record - could be zero)
1. Setting Name (String8)
2. Setting Value (String8)
+End Record
+End Record
*/
public class GetBridgemateSettingsResponse : DataPayload
{
    public short NumberOfBridgemateSettings { get; set; }
    
    public List<BridgemateSettingsModel> BridgemateSettingsList { get; set; }

    public GetBridgemateSettingsResponse() : base()
    {
        BridgemateSettingsList = new List<BridgemateSettingsModel>();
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
        // Both counts, outer and per unit, are read in host byte order. Each unit may carry zero
        // settings.
        NumberOfBridgemateSettings = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
        for (int i = NumberOfBridgemateSettings; i > 0; i--)
        {
            var bms = new BridgemateSettingsModel()
            {
                SectionLetterId = inputStream.ReadString8(),
                TableNumberId = inputStream.ReadBigEndianInt32(),
                Direction = (B3I_Direction)inputStream.ReadByte(),
                NumberOfSettings = BitConverter.ToInt16(inputStream.ReadBytes(2), 0),
                Settings = new Dictionary<string, string>()
            };
            for (int j = bms.NumberOfSettings; j > 0; j--)
            {
                var settingName = inputStream.ReadString8();
                var settingValue = inputStream.ReadString8();

                // Dictionary.Add throws if the same setting name appears twice for one unit, which
                // aborts the whole read.
                bms.Settings.Add(settingName, settingValue);
            }
            BridgemateSettingsList.Add(bms);
        }
    }
}
