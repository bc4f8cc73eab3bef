using System;
using System.IO;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Exceptions;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;

using static BM3Infrastructure.Enums.CommunicationResult;

namespace BellaLin.Bridgemate3.Client.Requests;

/// <summary> Request sent to Bridgemate3 using B3I-PUT-PARTICIPATION </summary>
public class PutParticipationRequest : DataPayload
{
    /// <summary>Bits of ParameterFlags: the six seat and player id fields, then the player details.</summary>
    [Flags]
    private enum IncludedParameters : byte { Partial = 0x3F, Player = 0x40, Full = Partial | Player }

    public bool IncludePlayerDetails { get; set; }

    public string?         SectionLetterId { get; set; }
    public int             TableNumberId   { get; set; }
    public int             RoundId         { get; set; }
    public B3I_Moment      Moment          { get; set; }
    public B3I_Direction   Position        { get; set; }
    public string?         PlayerId        { get; set; }
    public string          FirstName       { get; set; }
    public string          LastName        { get; set; }
    public string          CountryCode     { get; set; }

    public string NormalizedFirstName => FirstName.RemoveDiacritics();
    public string NormalizedLastName  => LastName.RemoveDiacritics();

    /// <summary>
    /// The search string is the two diacritic-free names joined by a space.
    /// </summary>
    public string SearchString => new[] { this.NormalizedFirstName, this.NormalizedLastName }.Concatenate(" ");

    public static PutParticipationRequest Create(ParticipationModel participationModel)
        => CreatePutParticipationRequest(participationModel.IncludePlayerDetails,
                                         participationModel.SectionLetterId , participationModel.TableNumberId, participationModel.RoundId, participationModel.Position,
                                         participationModel.PlayerNumberId, participationModel.Moment, playerFirstName: participationModel.PlayerFirstName, playerLastName: participationModel.PlayerLastName, playerCountryCode: participationModel.PlayerCountryCode);

    /// <summary>
    /// Creates a request to be sent to the BridgeMate 3 server.
    /// </summary>
    /// <param name="includePlayerDetails">
    /// If <br/><see langword="true"/> any following parameters (playerFirstName, playerLastName, playerCountryCode) are included.<br/>
    /// If <br/><see langword="false"/> any following parameters (playerFirstName, playerLastName, playerCountryCode) are not included.
    /// </param>
    /// <param name="sectionLetterId">Letter of the section in which the player sits.</param>
    /// <param name="tableNumberId">Table number at which to player sits.</param>
    /// <param name="roundId">Round number at which the player sits.</param>
    /// <param name="position">Position as which the player sits.</param>
    /// <param name="playerId">An unique id of the player.</param>
    /// <param name="moment">Moment at which the player sits. Defaults to <see cref="B3I_Moment.Open"/>.</param>
    /// <returns>A <see cref="PutParticipationRequest"/></returns>
    public static PutParticipationRequest CreatePutParticipationRequest(bool includePlayerDetails, string sectionLetterId, int tableNumberId, int roundId, B3I_Direction position, string? playerId,
                                                                        B3I_Moment? moment = null,
                                                                        string playerFirstName = "", string playerLastName  = "", string playerCountryCode = "")
    {
        string logMessage = $"{HELPER_NAME}.{nameof(CreatePutParticipationRequest)}({nameof(playerId)}: '{playerId,10}', {nameof(sectionLetterId)}: {sectionLetterId}, {nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}, {nameof(position)}: {position}, ";
        if (!playerLastName.IsNullOrWhiteSpace())
        {
            logMessage += $"{nameof(playerFirstName)}: {playerFirstName,-10}, {nameof(playerLastName)}: {playerLastName,-18}, {nameof(playerCountryCode)}: {playerCountryCode})";
        }

        DebugLogger.Debug(logMessage);
        NameLogger.Debug(logMessage);

        var putParticipationRequest = new PutParticipationRequest();

        // The flag set is Full plus Player when details are included, and Partial otherwise.
        IncludedParameters includeParameters = includePlayerDetails ? IncludedParameters.Full
                                                                    : IncludedParameters.Partial;

        if (includePlayerDetails) { includeParameters |= IncludedParameters.Player; }

        putParticipationRequest.ParameterFlags = (byte)includeParameters;
        putParticipationRequest.IncludePlayerDetails = includePlayerDetails;

        putParticipationRequest.SectionLetterId = sectionLetterId;
        putParticipationRequest.TableNumberId   = tableNumberId;
        putParticipationRequest.RoundId         = roundId;
        // A moment that is not given defaults to Open.
        putParticipationRequest.Moment          = moment ?? B3I_Moment.Open;
        putParticipationRequest.Position        = position;
        putParticipationRequest.PlayerId        = playerId;

        // Without details, the names and country stay unset. GetPayLoad then skips them, because
        // it uses the same IncludePlayerDetails test.
        if (includePlayerDetails)
        {
            putParticipationRequest.FirstName   = playerFirstName;
            putParticipationRequest.LastName    = playerLastName;
            putParticipationRequest.CountryCode = playerCountryCode;
        }

        return putParticipationRequest;
    }

    /// <inheritdoc />
    public override byte[] GetPayLoad()
    {
        using var    ms  = new MemoryStream();
        using (var outputStream = new DataOutputStream(ms))
        {
            outputStream.Write(ParameterFlags);
            // The payload order is flags, section, table, round, moment, position, player id, then
            // the optional detail strings.
            outputStream.Write8(SectionLetterId!);
            outputStream.Write(TableNumberId.ToBigEndian());
            outputStream.Write(RoundId.ToBigEndian());
            outputStream.Write((byte)Moment);
            outputStream.Write((byte)Position);
            outputStream.Write8(PlayerId!);
            if (IncludePlayerDetails)
            {
                outputStream.Write8(FirstName);
                outputStream.Write8(LastName);
                outputStream.Write8(CountryCode);
                // SearchString is derived from the names at write time, so it always matches the
                // names sent.
                outputStream.Write8(SearchString);
            }
        }

        return ms.ToArray();
    }

    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
