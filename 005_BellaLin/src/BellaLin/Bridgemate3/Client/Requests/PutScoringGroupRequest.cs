/*
 * Builds the request body that sends one scoring group to the device. Either factory fills the id
 * and the method, and GetPayLoad writes them in a fixed order: the id as 4 big-endian bytes, then
 * the method as one byte, so the payload is always 5 bytes long. Read always throws, so this type
 * is only ever written, never decoded.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutScoringGroupRequest : DataPayload
{
    public static PutScoringGroupRequest Create(ScoringGroupModel scoringGroup)
    {
        return Create(scoringGroup.ScoringGroupId, scoringGroup.ScoringGroupMethod);
    }

    public static PutScoringGroupRequest Create(int scoringGroupId, ScoringTypes scoringGroupMethod)
    {
        return new PutScoringGroupRequest
        {
            ScoringGroupId = scoringGroupId,
            ScoringGroupMethod = scoringGroupMethod
        };
    }

    public int ScoringGroupId { get; set; }

    public ScoringTypes ScoringGroupMethod { get; set; }

    public override byte[] GetPayLoad()
    {
        using (var payloadBuffer = new MemoryStream())
        {
            using (var outputStream = new DataOutputStream(payloadBuffer))
                //  Mandatory parameters
            {
                outputStream.Write(BigEndian.ToBigEndian(ScoringGroupId));   // ScoringGroupId (32- bit signed integer (4 bytes big endian format with a range from -2147483648 to 2147483647).
                // The cast to byte means the scoring method's enum value has to fit in 0-255 to
                // reach the device unchanged.
                outputStream.Write((byte)ScoringGroupMethod);                // Method (byte)
            }

            // ToArray is called only after the writer's using block has ended, so every byte it
            // wrote is already in the buffer. MemoryStream.ToArray also still works on a stream
            // that has been closed.
            return payloadBuffer.ToArray();
        }
    }

    public override void Read(IDataInputStream inputStream)
    {
        throw new System.NotSupportedException();
    }
}
