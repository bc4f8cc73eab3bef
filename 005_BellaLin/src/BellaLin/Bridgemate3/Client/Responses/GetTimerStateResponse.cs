/*
 * Decodes per-table timer states. Read takes a big-endian 16-bit count, then for each table a
 * section letter, table number, running flag, remaining time, round id and break flag. Each set
 * becomes a TimerStateModel appended to TimerStatesList.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class GetTimerStateResponse : DataPayload
{
    #region Properties
    public short NumberOfTimerStates { get; set; }

    /// <summary>
    /// This is a public field, not a property; the constructor fills it with an empty list that
    /// Read appends to.
    /// </summary>
    public List<TimerStateModel> TimerStatesList;
    #endregion Properties

    public GetTimerStateResponse()
    {
        TimerStatesList = new List<TimerStateModel>();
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

        NumberOfTimerStates = BigEndian.GetInt16(inputStream.ReadBytes(2));
        for (int i = NumberOfTimerStates; i > 0; i--)
        {
            // Running and Break are single bytes where any non-zero value is true. RemainingTime
            // is stored as received, with no unit conversion.
            var timerState = new TimerStateModel()
            {
                SectionLetterId = inputStream.ReadString8(),
                TableNumberId = inputStream.ReadBigEndianInt32(),
                Running = Convert.ToBoolean(inputStream.ReadByte()),
                RemainingTime = inputStream.ReadBigEndianInt32(),
                RoundId = inputStream.ReadBigEndianInt32(),
                Break = Convert.ToBoolean(inputStream.ReadByte())
            };
            TimerStatesList.Add(timerState);
        }
    }
}
