using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

/// <summary>
/// Request a logoff of one Bridgemate or of several Bridgemates at once. What
/// is logged off is selected by the parameter flags and by which parameters are
/// present in the payload:
/// - [ ], InvokerBridgemate - log off the Bridgemate that sends the request
/// - [s], SectionLetter - log off all Bridgemates in the section
/// - [s,t], SectionLetter, TableNumber - log off all Bridgemates at the table
/// - [s,t,d], SectionLetter, TableNumber, Direction - log off the Bridgemate at the table/seat
/// </summary>
public class LogoffBridgemateRequest : DataPayload
{
	/// <summary>Bits of ParameterFlags: which filters follow the flags byte, in payload order.</summary>
	[Flags]
	private enum IncludedParameters : byte { None = 0, SectionLetter = 1, TableNumber = 2, Direction = 4 }

	public string? SectionLetterId { get; set; }
	public int? TableNumberId { get; set; }
	public B3I_Direction? Direction { get; set; }

	/// <summary>
	/// Checks the parameter combination that a logoff request presents: a Bridgemate
	/// is addressed by a section letter, optionally extended with a table
	/// number, and optionally extended with a direction. A table number is
	/// meaningless without the section letter it belongs to, and a direction is
	/// meaningless without the table it identifies a seat at: the wire format
	/// cannot express such a parameter on its own.
	/// </summary>
	/// <param name="sectionLetterId">The section letter, or null when absent.</param>
	/// <param name="tableNumberId">The table number, or null when absent.</param>
	/// <param name="direction">The direction, or null when absent.</param>
	/// <returns>
	/// The validation result, and the explanation when the combination is
	/// unsupported. A combination the payload can express, including the
	/// deliberate omissions (logging off a whole table, or a whole section),
	/// is SUCCESS with an empty explanation; an unsupported combination is
	/// BAD_PARAMETER.
	/// </returns>
	public static (CommunicationResult Result, string RejectionReason) ValidateLogoffParameters(
		string? sectionLetterId,
		int? tableNumberId,
		B3I_Direction? direction)
	{
		// A table number counts as present only when a non-blank section letter is given too.
		if (string.IsNullOrWhiteSpace(sectionLetterId) && tableNumberId.HasValue)
		{
			return (
				CommunicationResult.BAD_PARAMETER,
				$"Table {tableNumberId.Value} cannot be logged off without a section letter: the protocol " +
				$"cannot express a table number on its own.");
		}

		// A direction needs a table number; a section letter alone is not enough to address a
		// seat.
		if (!tableNumberId.HasValue && direction.HasValue)
		{
			return (
				CommunicationResult.BAD_PARAMETER,
				$"Direction {direction.Value} cannot be logged off without a table number: the protocol " +
				$"cannot express a direction on its own.");
		}

		// All-null parameters pass as well: they address the Bridgemate that sends the request.
		return (CommunicationResult.SUCCESS, string.Empty);
	}

	public override byte[] GetPayLoad()
	{
		// Each level requires the one before it, so an invalid combination is cut back to its
		// longest valid prefix rather than rejected, e.g. a table without a section becomes a
		// logoff of the sender alone.
		var hasSectionLetter = !string.IsNullOrWhiteSpace(SectionLetterId);
		var hasTableNumber = hasSectionLetter && TableNumberId.HasValue;
		var hasDirection = hasTableNumber && Direction.HasValue;

		(CommunicationResult validationResult, string rejectionReason) = ValidateLogoffParameters(
			SectionLetterId,
			TableNumberId,
			Direction);

		// A rejected combination is only logged; the payload is still built from the trimmed
		// parameters.
		if (validationResult != CommunicationResult.SUCCESS)
		{
			CompositeErrorLogger.Warn(
				$"LogoffBridgemateRequest: {rejectionReason} " +
				$"The parameter is left out of the payload.");
		}

		// The flags byte must describe exactly the fields written below, or the receiver misreads
		// the payload.
		IncludedParameters includedParameters = !hasSectionLetter
			? IncludedParameters.None
			: !hasTableNumber
				? IncludedParameters.SectionLetter
				: !hasDirection
					? IncludedParameters.SectionLetter | IncludedParameters.TableNumber
					: IncludedParameters.SectionLetter | IncludedParameters.TableNumber | IncludedParameters.Direction;

		using var memoryStream = new MemoryStream();
		using (var dataOutputStream = new DataOutputStream(memoryStream))
		{
			// Fields after the flags follow the order section letter, table number, direction,
			// each only when flagged.
			dataOutputStream.Write((byte) includedParameters);

			if (hasSectionLetter)
			{
				dataOutputStream.Write8(SectionLetterId!);
			}

			if (hasTableNumber)
			{
				dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId!.Value));
			}

			if (hasDirection)
			{
				dataOutputStream.Write((byte) Direction!.Value);
			}
		}

		return memoryStream.ToArray();
	}
}
