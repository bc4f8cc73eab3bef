/*
 * Serializes one section of a session in a fixed order: the session guid, the section letter and
 * the name, each written with Write8; the scoring and moving group ids as 4 big-endian bytes each;
 * Winners as 2 big-endian bytes; then GameType, the combi flag, the combined section letter and
 * its direction. The model-based factory hands HideCombiForBridgemate3 and IsCombiSection to the
 * second factory, which folds them into a single IsCombiSection value. Read always throws.
 */
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutSectionRequest : DataPayload
{
    public static PutSectionRequest Create(SectionModel section)
	{
		// Argument order matters here. HideCombiForBridgemate3 lands in hideCombiStatus,
		// IsCombiSection lands in combinedFlag, and UsesCombiSection becomes the combined section
		// letter.
		return Create(
			section.SessionGuid,
			section.SectionLetterId,
			section.SectionName,
			section.ScoringGroupId,
			section.MovingGroupId,
			section.Winners,
			section.GameType,
			section.HideCombiForBridgemate3,
			section.IsCombiSection,
			section.UsesCombiSection,
			section.CombinedSectionDirection) ;
	}

	public static PutSectionRequest Create(string sessionGuid, string sectionLetterId, string sectionName, int scoringGroupId, 
		int movingGroupId,
		WinnersType winners,
		GameTypes gameType,
		bool hideCombiStatus,
		bool combinedFlag,
		string combinedSectionLetterId,
		B3I_Direction combinedSectionDirection)
	{
		// The nested `Section = { ... }` initializer sets members on the SectionModel the
		// constructor already created; it does not replace it, so without that allocation this
		// line would throw NullReferenceException. A true hideCombiStatus forces IsCombiSection to
		// false: for example, hide=true with flag=true gives false, while hide=false passes the
		// flag through.
		return new PutSectionRequest
		{
			Section = {
				SessionGuid = sessionGuid,
				SectionLetterId = sectionLetterId,
				SectionName = sectionName,
				ScoringGroupId = scoringGroupId,
				MovingGroupId = movingGroupId,
				Winners = winners,
				GameType = gameType,
				IsCombiSection = hideCombiStatus ? false : combinedFlag,
				UsesCombiSection = combinedSectionLetterId,
				CombinedSectionDirection = combinedSectionDirection
			}
		};
	}

    public SectionModel Section { get; set; }

    /// <summary>
    /// Section is created here so that both the factory initializer and GetPayLoad always find an
    /// instance.
    /// </summary>
    public PutSectionRequest()
	{
        this.Section = new SectionModel();
	}

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				//  Mandatory parameters
				outputStream.Write8(Section.SessionGuid);
				// The section letter and the name follow the guid in the same Write8 form, and
				// their order has to match what the device expects.
				outputStream.Write8(Section.SectionLetterId);
				outputStream.Write8(Section.SectionName);
				outputStream.Write(BigEndian.ToBigEndian(Section.ScoringGroupId));
				outputStream.Write(BigEndian.ToBigEndian(Section.MovingGroupId));
				// Winners is narrowed to short, so it takes exactly 2 big-endian bytes on the
				// wire.
				outputStream.Write(BigEndian.ToBigEndian((short)Section.Winners));		// WinnersType, 2 bytes
				outputStream.Write((byte)Section.GameType);								// GameType, 1 byte
				outputStream.Write(Section.IsCombiSection);			                    // IsCombiSection, 1 byte
				outputStream.Write8(Section.UsesCombiSection);
				// The direction travels as one byte, after the combined section letter.
				outputStream.Write((byte)Section.CombinedSectionDirection);				// CombinedSectionDirection, 1 byte
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}
