/*
 * Decodes a device registration reply in this order: payload length, one result byte masked with
 * ReservedMask, then club id, club name and an optional last message as String8 values, read only
 * on success. Read never throws. A rejected result leaves the club fields empty. An error while
 * reading the club fields keeps Result and puts the message in LastMessage. An earlier error sets
 * Result to Fail.
 */
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class DeviceRegistrationReponse : DataPayload
{
  public DeviceRegistrationResult Result { get; set; }
  public string ClubId { get; set; }
  public string ClubName { get; set; }
  public string LastMessage { get; set; }

  public override void Read(IDataInputStream inputStream)
  {
    try
    {
      DecodePayloadLength(inputStream);
      byte result = inputStream.ReadByte();
      Result = (DeviceRegistrationResult)result;
      Result &= DeviceRegistrationResult.ReservedMask;

      result = (byte)Result;
      bool success = (result & (byte)DeviceRegistrationResult.Success) == (byte)DeviceRegistrationResult.Success;
      // The masked result is also compared numerically against the B3I_BM3Error message type; any
      // value at or above it skips the club fields even when the success bit is set.
      bool bm3ErrorOccured = result >= ((byte)MessageTypes.B3I_BM3Error);
      if (bm3ErrorOccured || (!success))
      {
        ClubId = string.Empty;
        ClubName = string.Empty;
        return;
      }
      else
      {
        try
        {
          ClubId = inputStream.ReadString8();
          ClubName = inputStream.ReadString8();

          if (inputStream.HasMoreData())
          {
            LastMessage = inputStream.ReadString8();
          }
        }
        catch (Exception e)
        {
          ClubId = string.Empty;
          ClubName = string.Empty;
          LastMessage = "Error:" + e.Message;
        }
      }
    }
    catch (Exception e)
    {
      Result = DeviceRegistrationResult.Fail;
      ClubId = string.Empty;
      ClubName = string.Empty;
      LastMessage = "Error: " + e.Message + ";Stacktrace:" + e.StackTrace;
    }
  }

  public override byte[] GetPayLoad()
  {
    throw new NotImplementedException();
  }

  public override void Write(IDataOutputStream outputStream)
  {
    throw new NotImplementedException();
  }
}
