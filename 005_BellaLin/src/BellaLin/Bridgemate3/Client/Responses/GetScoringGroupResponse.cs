/*
 * Decodes scoring groups. Read takes a big-endian 16-bit count, then for each group a four-byte
 * big-endian id and a one-byte type. It builds a ScoringGroupModel from that pair and appends it
 * to ScoringGroupList.
 */
using System;
using System.Collections.Generic;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetScoringGroupResponse : DataPayload
    {
        #region Properties

        public int NumberOfScoringGroups { get; set; }
        public List<ScoringGroupModel> ScoringGroupList { get; set; }

        #endregion Properties

        /// <summary>
        /// Constructor
        /// </summary>
        public GetScoringGroupResponse()
        {
            ScoringGroupList = new List<ScoringGroupModel>();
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

            // The signed 16-bit count is widened into an int property; a negative value reads
            // nothing.
            NumberOfScoringGroups = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfScoringGroups; i > 0; i--)
            {
                // Each group takes exactly five bytes. The id and the type are read into locals in
                // wire order before the constructor call.
                var scoringGroupId = BigEndian.GetInt32(inputStream.ReadBytes(4));
                // The type byte is cast to ScoringTypes without a check, so unknown values pass
                // through.
                var scoringGroupType = inputStream.ReadByte();
                ScoringGroupList.Add(
                   new ScoringGroupModel(scoringGroupId, (ScoringTypes)scoringGroupType)
                );
            }
        }
    }
}
