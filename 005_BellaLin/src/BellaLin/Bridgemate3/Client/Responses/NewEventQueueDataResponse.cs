/*
 * Decodes a response that lists queued events: a length prefix, a 16-bit big-endian record count,
 * then one record per event. Each record has a shared header (object id, guid string, type byte,
 * an ignored 16-bit length, section byte, table number, direction byte) followed by a body whose
 * layout depends on the type. Read dispatches on the type byte to one Add helper per type. Each
 * helper reads its remaining fields in order, skips a trailing 64-bit time, builds the matching
 * queue item tagged with Source and appends it to Contents. Each helper must consume exactly its
 * body, or every later record is read from the wrong offset. GetPayLoad and Write throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;
using static BellaLin.Bridgemate3.Infrastructure.Models.BridgemateModel;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using ConnectEventQueueItem = BellaLin.Bridgemate3.Infrastructure.Models.EventQueue.ConnectEventQueueItem;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class NewEventQueueDataResponse : DataPayload
    {
        /// <summary>
        /// This hides the base member named Source, and the Add helpers resolve Source to this
        /// constant, so every decoded item is marked Remote.
        /// </summary>
        public new const B3I_Source Source = B3I_Source.Remote;
        public const int NoNewDataEventQueueItemId = -1;

        /// <summary>
        /// Set by Read from the count field; a zero or negative count makes the record loop run no
        /// times.
        /// </summary>
        public short NumberOfRecords { get; private set; }

        /// <summary>
        /// Read appends without clearing, so reading twice into the same instance keeps the items
        /// from both reads.
        /// </summary>
        public List<EventQueueItem> Contents { get; set; }

        public NewEventQueueDataResponse()
        {
            Contents = new List<EventQueueItem>();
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
            // Consumes the length prefix; its value is discarded because the record count drives
            // the loop.
            DecodePayloadLength(inputStream);
            NumberOfRecords = inputStream.ReadBigEndianInt16();
            // Counts down from NumberOfRecords, so a count of 3 decodes exactly three records in
            // stream order.
            for (var i = NumberOfRecords; i > 0; i--)
            {
                var objectId = inputStream.ReadBigEndianInt32();
                var eventGuid = inputStream.ReadString8();
                var eventType = (EventQueueItemType)inputStream.ReadByte();
                // Each helper knows how many bytes its own type takes, so the per-record length is
                // not used to find the next record.
                inputStream.ReadBigEndianInt16(); // length
                // The section byte is mapped to section letters before being handed to the helper.
                var sectionLetters = SectionModelMapping.ConvertToSectionLetters(inputStream.ReadByte());
                var tableNumber = inputStream.ReadBigEndianInt16();
                // Converts the header direction from the protocol encoding to B3I_Direction; the
                // helpers receive it as bridgemateDirection, separate from any direction byte in
                // the body.
                var direction = Bridgemate3Protocol.ConvertDirection((Bridgemate3Protocol.ProtocolDirection)inputStream.ReadByte());
                switch (eventType)
                {
                    case EventQueueItemType.Connect:
                        AddConnectEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;

                    case EventQueueItemType.Disconnect:
                        AddDisconnectEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;

                    case EventQueueItemType.SetPlayerNumber:
                        AddSetPlayerNumberEvent(inputStream, eventGuid, objectId, 
                            sectionLetters, tableNumber, direction);
                        break;
                    // The SetPlayerName helper throws, so a record of this type ends the whole
                    // read with NotSupportedException.
                    case EventQueueItemType.SetPlayerName:
                        AddSetPlayerNameEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.SetPlayerData:
                        AddSetPlayerDataEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.SaveBoardResult:
                        AddSaveBoardResultEvent(inputStream, eventGuid, objectId, 
                            sectionLetters, tableNumber, direction);
                        break;	
                    case EventQueueItemType.DeleteBoardResult:
                        AddDeleteBoardResultEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.SetHandRecord:
                        AddSetHandrecordEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.DeleteHandRecord:
                        AddDeleteHandrecordEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.CallTd:
                        AddCallTDEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    case EventQueueItemType.SwapPlayers:
                        AddSwapPlayersEvent(inputStream, eventGuid, objectId,
                            sectionLetters, tableNumber, direction);
                        break;
                    // An unrecognised type byte throws, naming the value; items decoded before it
                    // remain in Contents.
                    default:
                        throw new NotSupportedException("Unknown eventqueue item type: " + eventType);
                }
            }
        }

        /// <summary>
        /// Connect body: option byte, one string, then the time.
        /// </summary>
        private void AddConnectEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber, B3I_Direction bridgemateDirection)
        {
            var connectOption = (ConnectEventQueueItem.ConnectOption)inputStream.ReadByte();
            // The body carries no connection mode, so every connect item gets the default
            // ConnectionMode.
            const ConnectionMode connMode = default(ConnectionMode);
            var connect = inputStream.ReadString8();
            inputStream.ReadBigEndianInt64(); // Time ignored
            var connectEvent = new ConnectEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, connectOption, connMode, connect);
            Contents.Add(connectEvent);
        }

        /// <summary>
        /// Disconnect body: one string, then the time.
        /// </summary>
        private void AddDisconnectEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters,
            short tableNumber, B3I_Direction bridgemateDirection)
        {
            var disconnect = inputStream.ReadString8();
            inputStream.ReadBigEndianInt64(); // Time ignored
            var disconnectEvent = new DisconnectEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, disconnect);
            Contents.Add(disconnectEvent);
        }

        /// <summary>
        /// SetPlayerNumber body: a raw direction byte, a moment byte, a pair direction converted
        /// from the protocol encoding, the number string, then the time.
        /// </summary>
        private void AddSetPlayerNumberEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters,
            short tableNumber, B3I_Direction bridgemateDirection)
        {
            // The body direction is kept as a raw byte, unlike the converted header direction.
            var direction = inputStream.ReadByte();
            var moment = (B3I_Moment)inputStream.ReadByte();
            var pairDirection = Bridgemate3Protocol.ConvertDirection((Bridgemate3Protocol.ProtocolDirection)inputStream.ReadByte());
            var number = inputStream.ReadString8();
            inputStream.ReadBigEndianInt64(); // Time ignored
            var playernumberEvent = new SetPlayerNumberEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction, moment, number, pairDirection);
            Contents.Add(playernumberEvent);
        }

        private void AddSetPlayerNameEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters,
            short tableNumber, B3I_Direction direction)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// SetPlayerData body: direction byte, moment byte, a scoring byte, pair direction, a
        /// '|'-separated data string, then the time.
        /// </summary>
        private void AddSetPlayerDataEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters,
            short tableNumber, B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var moment = (B3I_Moment)inputStream.ReadByte();
            inputStream.ReadByte(); // Scoring field not necessary
            var pairDirection = Bridgemate3Protocol.ConvertDirection((Bridgemate3Protocol.ProtocolDirection)inputStream.ReadByte());
            // Splits the data string on '|'. For example, "a|b|c" gives the fields a, b and c; any
            // fields past the third are ignored.
            var data = inputStream.ReadString8().Split('|').ToList();
            inputStream.ReadBigEndianInt64(); // Time ignored
            while (data.Count < 3) data.Add(String.Empty);
            // data[0] is passed right after moment, while data[1] and data[2] follow
            // pairDirection, matching the constructor's parameter order.
            var setPlayerdataEvent = new SetPlayerDataEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction, moment,
                     data[0], pairDirection, data[1], data[2]
                );
            Contents.Add(setPlayerdataEvent);
        }

        /// <summary>
        /// SaveBoardResult body: direction, vulnerability, dealer, level and suit bytes, four
        /// big-endian 32-bit ints (two scores, then two declarer values), then the time.
        /// </summary>
        private void AddSaveBoardResultEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters,
            short tableNumber, B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var vulnerability = inputStream.ReadByte();
            var dealer = inputStream.ReadByte();
            var level = inputStream.ReadByte();
            var suit = inputStream.ReadByte();
            var scoreNS = inputStream.ReadBigEndianInt32();
            var scoreEW = inputStream.ReadBigEndianInt32();
            var declarerNS = inputStream.ReadBigEndianInt32();
            var declarerEW = inputStream.ReadBigEndianInt32();
            inputStream.ReadBigEndianInt64(); // Time ignored
            // Dealer, level and suit are combined with the vulnerability from the byte into a
            // three-item tuple, whose items are passed in order to the constructor.
            var contract = (dealer, level, suit, ((int)vulnerability).Vulnerability()).ToContract();
            // The two declarer values must be both zero or both non-zero; a mix of one zero and
            // one non-zero value throws.
            if (declarerNS == 0 && declarerEW != 0) throw new InvalidOperationException("West is supposed to be zero but is " + declarerEW);
            if (declarerEW == 0 && declarerNS != 0) throw new InvalidOperationException("South is supposed to be zero but is " + declarerNS);
            // After the checks above, this is true only when both declarer values are zero.
            var ownedByNs = declarerEW == 0;

            // When ownedByNs is true, the scores fill the first two slots and the rest are null;
            // for example, declarers 0/0 with scores 420/-420 give (420, -420, null, null, null,
            // null, null). Otherwise, declarers 3/5 give (null, null, scoreNS, scoreEW, 3, 5,
            // null).
            var saveEvent = new SaveBoardResultEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection,
                direction, vulnerability, contract.Item1, contract.Item2, contract.Item3,
                ownedByNs ? scoreNS : new int?()
                , ownedByNs ? scoreEW : new int?()
                , ownedByNs ? new int?(): scoreNS
                , ownedByNs ? (int?)null: scoreEW
                , ownedByNs ? (int?)null: declarerNS
                , ownedByNs ? (int?)null : declarerEW
                , null);
            Contents.Add(saveEvent);
        }

        /// <summary>
        /// DeleteBoardResult body: direction and vulnerability bytes, then the time, which is
        /// skipped; the item is stamped with the local DateTime.Now instead.
        /// </summary>
        private void AddDeleteBoardResultEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber, B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var vulnerability = inputStream.ReadByte();
            inputStream.ReadBigEndianInt64(); // Time ignored
            var deleteEvent = new DeleteBoardResultEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction, vulnerability, DateTime.Now);
            Contents.Add(deleteEvent);
        }

        /// <summary>
        /// SetHandRecord body: a direction byte, a fixed 13-byte block converted by ToHandrecord,
        /// then the time.
        /// </summary>
        private void AddSetHandrecordEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber,
            B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var pbnBytes = inputStream.ReadBytes(13);
            inputStream.ReadBigEndianInt64(); // Time ignored
            var handrecord = pbnBytes.ToHandrecord();
            var setHandrecordEvent = new SetHandRecordBoardEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection,
                direction, handrecord);
            Contents.Add(setHandrecordEvent);
        }

        /// <summary>
        /// DeleteHandRecord body: only a direction byte and the time.
        /// </summary>
        private void AddDeleteHandrecordEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber,
            B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            inputStream.ReadBigEndianInt64(); // Time ignored
            var deleteEvent = new DeleteHandRecordBoardEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction);
            Contents.Add(deleteEvent);
        }

        /// <summary>
        /// CallTD body: direction byte, then a retreat byte, where only the value 1 means true and
        /// every other value means false.
        /// </summary>
        private void AddCallTDEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber, B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var retreat = inputStream.ReadByte() == 1;
            inputStream.ReadBigEndianInt64(); // Time ignored
            var callTdEvent = new CallTDEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction, retreat);
            Contents.Add(callTdEvent);
        }

        /// <summary>
        /// SwapPlayers body: direction, moment, scoring side, and a retreat byte where only 1 means
        /// true, then the time.
        /// </summary>
        private void AddSwapPlayersEvent(IDataInputStream inputStream, string eventGuid, int id, string sectionLetters, short tableNumber, B3I_Direction bridgemateDirection)
        {
            var direction = inputStream.ReadByte();
            var moment = (B3I_Moment)inputStream.ReadByte();
            var scoringSide = (B3I_ScoringSide)inputStream.ReadByte();
            var retreat = inputStream.ReadByte() == 1;
            inputStream.ReadBigEndianInt64(); // Time ignored
            var swapEvent = new SwapPlayersEventQueueItem(eventGuid, id, Source, sectionLetters, tableNumber, bridgemateDirection, direction, moment, scoringSide, retreat);
            Contents.Add(swapEvent);
        }
    }
}
