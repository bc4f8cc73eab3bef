/*
 * Fills each hand record's optimal contracts, and in the batched path its par score, by sending
 * the deals to the DDS COM wrapper. CalculateOptimalContracts either groups records by
 * vulnerability and sends up to 32 deals per CalculateDeals call, or solves each record alone with
 * CalculateDeal and reuses the result for records already seen. Each solver call runs on the
 * thread pool through Task.Run with its own wrapper. Results are written back onto the records,
 * which are then passed to the progress callback, and errors are logged rather than thrown.
 */
namespace BellaLin.Bridge.Net5
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using DdsWrapper;
    using Domain;
    using Framework.Net5.Extensions;
    using Framework.Net5.Logging;
    using Interfaces;

    public static class HandRecordHelper
    {
        private static readonly Framework.Net5.Interfaces.ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");

        /// <summary>
        /// Any flag value other than the four listed throws; inside CalculateOptimalContracts that
        /// exception is caught and logged, so no later records are processed.
        /// </summary>
        private static DDSCOMWrapper.Vulnerable ConvertForDds(VulnerabilityFlags vulnerability)
        {
            switch (vulnerability)
            {
                case VulnerabilityFlags.None:
                    return DDSCOMWrapper.Vulnerable.Neither;
                
                case VulnerabilityFlags.NorthSouth:
                    return DDSCOMWrapper.Vulnerable.NSVul;
                
                case VulnerabilityFlags.EastWest:
                    return DDSCOMWrapper.Vulnerable.EWVul;
                
                case VulnerabilityFlags.All:
                    return DDSCOMWrapper.Vulnerable.Both;
                
                default:
                    throw new ArgumentOutOfRangeException(nameof(vulnerability));
            }
        }

        public static async Task CalculateOptimalContracts(List<BridgeHandrecord> handrecords, IProgress<BridgeHandrecord> progress = null, bool useMultiThreading = true)
        {
            try
            {
                if (progress == null)
                {
                    // A Progress with no handler lets both loops call Report without a null check.
                    progress = new Progress<BridgeHandrecord>();
                }

                var uniqueHandrecords = handrecords.NotNull().ToList();

                var wrapper = new DDSCOMWrapper();
                if (useMultiThreading)
                {
                    // Records are grouped by vulnerability because one CalculateDeals call takes a
                    // single vulnerability for every deal it is given.
                    var groups = uniqueHandrecords.GroupBy(hr => hr.Vulnerability);
                    foreach (var group in groups)
                    {
                        var currentVulnerability = group.Key;
                        var currenHandrecords = group.ToList();

                        var maxIndex = currenHandrecords.Count - 1;
                        var currentIndex = 0;
                        while (currentIndex <= maxIndex)
                        {
                            // The batch size is 32 or whatever remains: for 70 records, batches
                            // start at 0, 32 and 64 with sizes 32, 32 and 6.
                            var endindex = Math.Min(32, (maxIndex - currentIndex) + 1);
                            var batch = currenHandrecords.GetRange(currentIndex, endindex);

                            var (tableResults, parResults) = await GetOptimalContracts(currentVulnerability, batch);
                            // Results come back in batch order, so index i of both
                            // tableResults.Results and parResults belongs to batch[i]; the par
                            // score is taken from the first master result.
                            for (var index = 0; index <= batch.Count - 1; index++)
                            {
                                var result = tableResults.Results[index];
                                var parScore = parResults[index].MasterResults[0].Score;
                                var handrecord = batch[index];
                                handrecord.ParScore = parScore;
                                handrecord.SetOptimalContracts(result.ConvertToTwoDimensionalArray());
                                progress.Report(handrecord);
                            }

                            currentIndex = currentIndex + 32;
                        }
                    }
                }
                else
                {
                    // The cache is keyed on the record itself, so which records count as the same
                    // depends on BridgeHandrecord's equality; a repeat receives the same array
                    // instance as the first record.
                    var uniqueHandrecordsByDenomination = new ConcurrentDictionary<BridgeHandrecord, int[,]>();
                    foreach (var handrecord in uniqueHandrecords)
                    {
                        int[,] resultsByDenomination = null;
                        if (uniqueHandrecordsByDenomination.ContainsKey(handrecord))
                        {
                            // we eventually could wait for the original task, but this is not necessary. The mutation is done by reference, so the variable resultsByDenomination will be changed
                            await Task.Run(() => resultsByDenomination = uniqueHandrecordsByDenomination[handrecord]);
                        }
                        else
                        {
                            resultsByDenomination = await GetOptimalContracts(handrecord);
                            uniqueHandrecordsByDenomination.AddOrUpdate(handrecord, resultsByDenomination, (hr, rbd) => resultsByDenomination);
                        }

                        // In this path progress is reported before SetOptimalContracts, the
                        // reverse of the batched path.
                        progress.Report(handrecord);
                        handrecord.SetOptimalContracts(resultsByDenomination);
                    }
                }

                // This runs only when every batch or deal finished without an exception, since a
                // throw jumps straight to the catch.
                wrapper.ReclameMemory();
            }
            catch (Exception e)
            {
                // Exceptions are not rethrown, so the returned task completes normally and records
                // handled before the failure keep their results.
                ErrorLogger.Error(e);
            }
        }

        private static async Task<int[,]> GetOptimalContracts(BridgeHandrecord handrecord)
        {
            // The array is passed by ref to CalculateDeal, which fills it on a thread-pool thread;
            // a new wrapper is made for each deal.
            var resultsByDenomination = new int[5, 4];
            var cards = handrecord.CreateCardsArray();

            var wrapper = new DDSCOMWrapper();
            var vulnerable = ConvertForDds(handrecord.Vulnerability);
            await Task.Run(() => wrapper.CalculateDeal(cards, ref resultsByDenomination, vulnerable));
            return resultsByDenomination;
        }

        private static async Task<(TableResults tableResults, List<ParResultsMasterSides> parResults)> GetOptimalContracts(
            VulnerabilityFlags vulnerability,
            IEnumerable<BridgeHandrecord> handrecords)
        {
            var wrapper = new DDSCOMWrapper();
            // Select is deferred, so CreateCardsArray runs only when CalculateDeals enumerates the
            // sequence.
            var deals = handrecords.Select(hr => hr.CreateCardsArray());
            var vulnerable = ConvertForDds(vulnerability);
            return await Task.Run(() => wrapper.CalculateDeals(deals, vulnerable));
        }
    }
}
