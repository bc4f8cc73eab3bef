/*
 * Builds a timer-state update in which every field is optional. GetPayLoad works out a flags byte
 * from which properties are non-null, then writes only those fields, in the same bit order.
 * CreateSingleRequest sets IsSingleRequest, which puts a 2-byte big-endian count of 1 in front of
 * the flags; Create leaves that count out. Read always throws.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests;

public class SetTimerStateRequest : DataPayload
{
	/// <summary>Bits of ParameterFlags: which fields follow the flags byte, in payload order.</summary>
	[Flags]
	private enum IncludedParameters : byte { None = 0, SectionIncluded = 1, TableIncluded = 2, RunningIncluded = 4, RemainingTimeIncluded = 8, RoundIncluded = 16, BreakIncluded = 32 }

    /// <summary>
    /// Only the factories set this. An instance made with the parameterless constructor stays false
    /// and gets no count prefix.
    /// </summary>
    public bool IsSingleRequest { get; private set; }

    public string SectionLetterId { get; set; }
    public int? TableNumberId { get; set; }
    public int? RoundId { get; set; }
    public bool? Running { get; set; }
    public bool? Break { get; set; }
    public int? RemainingTime { get; set; }

    public SetTimerStateRequest()
    {
    }

    /// <summary>
    /// Same as Create, except that the payload gets the leading count of 1.
    /// </summary>
    public static SetTimerStateRequest CreateSingleRequest(Bridgemate3.Infrastructure.Models.TimerStateModel timerState)
    {
        return Create(
			timerState.SectionLetterId,
			timerState.TableNumberId,
			timerState.RoundId,
			timerState.Running,
			timerState.Break,
			timerState.RemainingTime,
			true);
    }

    public static SetTimerStateRequest Create(Bridgemate3.Infrastructure.Models.TimerStateModel timerState)
    {
        return Create(
            timerState.SectionLetterId,
            timerState.TableNumberId,
            timerState.RoundId,
            timerState.Running,
            timerState.Break,
            timerState.RemainingTime,
            false);
    }

    public static SetTimerStateRequest Create(string sectionLetterId, int? tableNumberId, int? roundId, bool? isRunning, bool? isBreak, int? remainingTime, bool isSingleRequest)
    {
        return new SetTimerStateRequest
        {
            IsSingleRequest = isSingleRequest,
            SectionLetterId = sectionLetterId,
            TableNumberId = tableNumberId,
            RoundId = roundId,
            Running = isRunning,
            Break = isBreak,
            RemainingTime = remainingTime,
        };
    }

    public override byte[] GetPayLoad()
    {
        // The flags are recomputed on every call from the current property values. The inherited
        // ParameterFlags is not used.
        var mappingParameters = IncludedParameters.None;

        // A null or empty section letter leaves SectionIncluded clear, and the string is then
        // skipped below as well.
        if (!SectionLetterId.IsNullOrEmpty())
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.SectionIncluded);
        }
        // Example: TableNumberId 3 and Running true, with everything else null, combine to
        // TableIncluded|RunningIncluded = 0x06.
        if (TableNumberId != null)
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.TableIncluded);
        }

        if (Running != null)
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.RunningIncluded);
        }

        if (RemainingTime != null)
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.RemainingTimeIncluded);
        }

        if (RoundId != null)
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.RoundIncluded);
        }

        if (Break != null)
        {
            mappingParameters = mappingParameters.SetFlag(IncludedParameters.BreakIncluded);
        }

        using (var mem = new MemoryStream())
        {
            using (var dataStream = new DataOutputStream(mem))
            {
                // Example for a single request with the values above: 00 01, then 06, then 00 00
                // 00 03 for the table, then the Running byte.
                if (this.IsSingleRequest)
                {
                    dataStream.Write(BigEndian.ToBigEndian((short)1));
                }

                // The flags have to come before the fields, because they tell the device which
                // fields follow.
                dataStream.Write((byte)mappingParameters);

                // Each test here repeats the flag test above. Changing one without the other makes
                // the flags disagree with the bytes actually sent.
                if (!SectionLetterId.IsNullOrEmpty()) { dataStream.Write8(SectionLetterId); }
                if (TableNumberId != null) { dataStream.Write(BigEndian.ToBigEndian(TableNumberId.Value)); }
                if (Running != null) { dataStream.Write(Running.Value); }
                if (RemainingTime != null) { dataStream.Write(BigEndian.ToBigEndian(RemainingTime.Value)); }
                if (RoundId != null) { dataStream.Write(BigEndian.ToBigEndian(RoundId.Value)); }
                if (Break != null) { dataStream.Write(Break.Value); }

                // The array is taken inside both using blocks, so all writes are already in the
                // buffer.
                return mem.ToArray();
            }
        }
    }

    public override void Read(IDataInputStream inputStream)
    {
        throw new System.NotSupportedException();
    }
}
