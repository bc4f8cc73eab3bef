/*
 * Result objects for communication with a Bridgemate server, each built on
 * CompositeCommunicationResult with a server type. ServerUpdatedResult holds the sections and
 * tables touched by an update and offers filtered views of them. Each view clones every section
 * and keeps only the tables whose chosen status matches. A result built from an initialization
 * result marks itself as initialized instead and adopts that result's sections. SectionInfo and
 * TableInfo carry the per-section counts and the per-table TableUpdateResult statuses that the
 * views read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using Enums = BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
{
    public class ServerUpdatedResult : CompositeCommunicationResult
    {
        public ServerUpdatedResult(ServerInfo.BridgemateServerType serverType, bool isUpdated, Enums.ResultCode resultCode, bool wasInitializedInstead = false) : base(serverType, resultCode)
        {
            IsUpdated = isUpdated;
            UpdatedSections = new List<SectionInfo>();
            WasInitializedInstead = wasInitializedInstead;
        }

        /// <summary>
        /// IsUpdated is true only when the initialization result code is Executed, and
        /// WasInitializedInstead is always true on this path.
        /// </summary>
        public ServerUpdatedResult(ServerInitializationResult initResult) : this(initResult.ServerType,
            initResult.ResultCode == Enums.ResultCode.Executed, initResult.ResultCode, true)
        {
            // The exception is recorded under this result's code, which the chained constructor
            // copied from the initialization result.
            if (initResult.HasException) SetException(ResultCode, initResult.Exception);
            // This replaces the empty list from the chained constructor with the same list
            // instance the initialization result holds.
            UpdatedSections = initResult.SectionInfos;
        }

        public bool IsUpdated { get; }
        public bool WasInitializedInstead { get; }
        public List<SectionInfo> UpdatedSections { get; set; }

        /// <summary>
        /// Every section yields one output section, even when none of its tables match, so the
        /// output has as many sections as UpdatedSections. For example, tables with statuses Added,
        /// NotUpdated and Error keep only the Added and Error ones.
        /// </summary>
        private List<SectionInfo> SectionsTakingPart(Func<TableInfo, TableInfo.TableUpdateResult> updateResult)
        {
            List<SectionInfo> result = new();
            foreach (var sectionInfo in UpdatedSections)
            {
                // The clone is shallow, so assigning its Tables leaves the source section's list
                // untouched, but the TableInfo objects are shared.
                SectionInfo resultSection = sectionInfo.Clone();
                resultSection.Tables = sectionInfo.Tables.Where(t => updateResult(t) != TableInfo.TableUpdateResult.NotSet && updateResult(t) != TableInfo.TableUpdateResult.NotUpdated)
                    .ToList();
                result.Add(resultSection);
            }

            return result;
        }

        public IEnumerable<SectionInfo> ResettedTables()
        {
            return SectionsTakingPart(t => t.WasReset);
        }

        public List<SectionInfo> RemovedTables()
        {
            return SectionsTakingPart(t => t.WasDeleted);
        }

        public List<SectionInfo> MovementUpdatedTables()
        {
            return SectionsTakingPart(t => t.HasUpdatedRounds);
        }

        public List<SectionInfo> SettingsUpdatedTables()
        {
            return SectionsTakingPart(t => t.HasSettingsUpdate);
        }

        /// <summary>
        /// Unlike MovementUpdatedTables, this keeps only tables whose round status is exactly
        /// Added, so Updated and Error tables are left out.
        /// </summary>
        public List<SectionInfo> AdedTables()
        {
            List<SectionInfo> result = new();
            foreach (var sectionInfo in UpdatedSections)
            {
                SectionInfo resultSection = sectionInfo.Clone();
                resultSection.Tables = sectionInfo.Tables.Where(t => t.HasUpdatedRounds == TableInfo.TableUpdateResult.Added)
                    .ToList();
                result.Add(resultSection);
            }

            return result;
        }
    };

    public class ServerInfoResult : CompositeCommunicationResult
    {
        public ServerInfoResult(ServerInfo.BridgemateServerType serverType) : base(serverType)
        {
            
        }

        public ServerInfo ServerInfo { get; set; }
    }

    public class BatteryLevelResult : CompositeCommunicationResult
    {
        public BatteryLevelResult(ServerInfo.BridgemateServerType serverType) : base(serverType)
        {
        }

        public int Level { get; set; }
    }

    public class RegionChannelResult : CompositeCommunicationResult
    {
        public RegionChannelResult(ServerInfo.BridgemateServerType serverType) : base(serverType)
        {
        }

        public ServerInfo.Regions Region { get; set; }
        public int Channel { get; set; }
    }

    public class ServerTypeResult : CompositeCommunicationResult
    {
        public ServerTypeResult(ServerInfo.BridgemateServerType serverType) : base(serverType)
        {
        }
    }


    public class EventQueueItemsResult : CompositeCommunicationResult
    {
        public EventQueueItemsResult(ServerInfo.BridgemateServerType serverType) : base(serverType)
        {
            // The list starts empty so callers can add items without a null check.
            EventQueueItems = new List<Models.EventQueue.EventQueueItem>();
        }

        public List<Models.EventQueue.EventQueueItem> EventQueueItems { get; set; }
    }

    public class SectionInfo
    {
        public SectionInfo()
        {
            Tables = new();
        }

        public string SectionLetters { get; set; }
        public int NumberOfHandrecords { get; set; }
        public int NumberOfBoardResults { get; set; }
        public bool HasUpdatedHandrecords { get; set; }
        public bool HasUpdatedBoardResults { get; set; }

        public List<TableInfo> Tables { get; set; }

        public SectionInfo Clone()
        {
            // The copy shares the Tables list with the original until one of them is reassigned.
            return (SectionInfo)MemberwiseClone();
        }
    }

    public class TableInfo
    {
        public enum TableUpdateResult
        {
            NotSet,
            Added,
            Updated,
            NotUpdated,
            Error
        }

        /// <summary>
        /// Every status starts as NotUpdated, so the ServerUpdatedResult filters exclude a table
        /// until some status is set on it. HasDeletedRounds is not set here and defaults to NotSet,
        /// the first enum member.
        /// </summary>
        public TableInfo()
        {
            HasUpdatedRounds = TableUpdateResult.NotUpdated;
            HasSettingsUpdate = TableUpdateResult.NotUpdated;
            WasReset = TableUpdateResult.NotUpdated;
            WasDeleted = TableUpdateResult.NotUpdated;
            DeletedRounds = new();
            UpdatedRounds = new();
            UpdatedBoardResults = new();
        }

        public int NumberOfRounds { get; set; }
        public int NumberOfBoards { get; set; }
        public TableUpdateResult HasSettingsUpdate { get; set; }
        public TableUpdateResult HasDeletedRounds { get; set; }
        public TableUpdateResult HasUpdatedRounds { get; set; }
        public TableUpdateResult WasReset { get; set; }
        public TableUpdateResult WasDeleted { get; set; }
        public List<int> UpdatedRounds { get; set; }
        public List<(int roundTableNumber, int boardNumber, bool deleted)> UpdatedBoardResults { get; set; }

        public List<int> DeletedRounds { get; set; }
        /// <summary>
        /// TableNumber is a public field, not a property, and defaults to 0 until it is assigned.
        /// </summary>
        public int TableNumber;
    }
}
