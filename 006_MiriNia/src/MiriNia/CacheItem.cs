/*
 * Holds one server-backed request for a sheet function: its parameters, Status, Result, access
 * times, caller id and the Excel observer to notify. RequestData dispatches on CallerFunctionId.
 * The download-based requests (INFGET, INFGETHIST, INFGETTABLE) and code conversion assign Result
 * within the call and leave Status and Observer untouched. Socket requests (searches, all
 * listings, contributions) return at once; a callback later sets Result, marks the item TERMINATED
 * and pushes Result to the observer. The cache classes read Status and Result to decide whether to
 * serve the item or request again, and CacheInfArrays reads LastAccessTime for eviction.
 */
using ExcelDna.Integration;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;
using log4net;
using Newtonsoft.Json.Linq;
using System;
using System.Linq;

namespace MiriNia
{
    /// <summary>
    ///     Represents a cached value that is downloaded from the server
    /// </summary>
    public class CacheItem
    {
        /// <summary>
        /// Positional request arguments whose meaning depends on the caller. For the download
        /// requests, index 0 goes into the URL, index 1 is looked up as a field id and index 2 is
        /// passed on to DownloadData.
        /// </summary>
        private readonly string[] _parameters;

        public CacheItem(CacheItemStatus status, string[] parameters, IExcelObserver observer,
                         object result, CacheItemCaller? callerID)
        {
            Status = status;
            _parameters = parameters;
            Observer = observer;
            Result = result;
            LastAccessTime = DateTime.Now;
            // LastRequestTime starts at DateTime.MinValue, earlier than any real time.
            LastRequestTime = DateTime.MinValue;
            // Without a callerID, CallerFunctionId keeps the enum's default value.
            if (callerID != null) CallerFunctionId = callerID.Value;
        }

        /// <summary>
        ///     Gets or sets the cached item status.
        /// </summary>
        public CacheItemStatus Status { get; set; }

        /// <summary>
        ///     Gets or sets the Excel ResultSet. Must set "Status" to CacheItemStatus.TERMINATED after
        ///     setting Result to its final value.
        /// </summary>
        public object Result { get; set; }

        /// <summary>
        ///     Gets or sets the LastAccessTime property.
        /// </summary>
        public DateTime LastAccessTime { get; set; }

        /// <summary>
        ///     Gets or sets the LastRequestTime property.
        /// </summary>
        public DateTime LastRequestTime { get; set; }

        /// <summary>
        ///     Gets or sets the ID of the calling function. Needed for updates.
        /// </summary>
        public CacheItemCaller CallerFunctionId { get; set; }

        /// <summary>
        ///     Gets or sets the Observer.
        /// </summary>
        public IExcelObserver Observer { get; set; }

        /// <summary>
        ///     Destructor for the Cache item
        /// </summary>
        ~CacheItem()
        {
            // Runs on the finalizer thread when the item is garbage collected, and completes any
            // observer the item still holds.
            if (Observer != null) Observer.OnCompleted();
        }

        /// <summary>
        ///     Requests the data for the calling function
        /// </summary>
        public void RequestData()
        {
            // The three socket requests run only when FunctionsAddin.IsActiveIdpManager() is true.
            // Otherwise, as for any caller not listed, nothing is requested and Status and Result
            // stay as they were.
            switch (CallerFunctionId)
            {
                case CacheItemCaller.CC_COMPANY_CALLER:
                case CacheItemCaller.CC_INSTRUMENT_CALLER:
                case CacheItemCaller.INFCODECONVERT:
                    RequestCodeConvertData();
                    break;
                case CacheItemCaller.INFGETHIST:
                    RequestInfGetMatrixData();
                    break;
                case CacheItemCaller.INFGETTABLE:
                    RequestInfGetEstimatesData();
                    break;
                case CacheItemCaller.INFINSTRUMENTSEARCH:
                    if (!FunctionsAddin.IsActiveIdpManager()) break;
                    RequestInstrumentSearch();
                    break;
                case CacheItemCaller.INFALLLISTINGS:
                    if (!FunctionsAddin.IsActiveIdpManager()) break;
                    RequestAllListings();
                    break;
                case CacheItemCaller.INFGET:
                    RequestInfGetData();
                    break;
                case CacheItemCaller.INFCONTRIBUTE:
                    if (!FunctionsAddin.IsActiveIdpManager()) break;
                    RequestInstrumentContribution();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        ///     Download the value from the server
        /// </summary>
        public void RequestInfGetData()
        {
            var server = new ServerService();
            var val = ServerService.DownloadData(
                          ServerService.GetURLFromField(FieldManager.getFieldById(_parameters[1]), _parameters[0]),
                          _parameters[2], false);
            // Result is replaced with the parsed value, but Status is not changed here.
            Result = ServerService.GetResultFromData(val, null);
        }

        /// <summary>
        ///     Request a code Convert
        /// </summary>
        public void RequestCodeConvertData()
        {
            var server = new ServerService();
            // Builds the key the same way as CacheCodeConvert lookups, FROM_TO_CODE uppercased;
            // e.g. a, b, x123 gives A_B_X123.
            var cacheKey = CacheCodeConvert.GetKey(_parameters[0], _parameters[1], _parameters[2]);
            Result = server.RequestConvertedCode(_parameters[0], _parameters[1], _parameters[2], cacheKey);
        }

        /// <summary>
        ///     Requests an instrument search
        /// </summary>
        public void RequestInstrumentSearch()
        {
            // Returns at once; displayLantetixResults later stores the response and terminates the
            // item.
            FunctionsAddin.socketClient.SearchInstrument(_parameters[0], displayLantetixResults);
        }

        /// <summary>
        ///     Search all instrument listings and select first isin
        /// </summary>
        public void RequestAllListings()
        {
            // Starts a two-step search: cb_all_listings receives this response and, when it has
            // results, starts a second search on the first result's isin.
            FunctionsAddin.socketClient.SearchInstrument(_parameters[0], cb_all_listings, 1);
        }

        public void RequestInstrumentSearch(string isin)
        {
            FunctionsAddin.socketClient.SearchInstrument(isin, displayLantetixResults);
        }

        public void RequestInstrumentContribution()
        {
            // When SendContribution returns false, the callback is called directly with null. The
            // item still ends TERMINATED with Result "[]" and the observer is still notified.
            if (!FunctionsAddin.socketClient.SendContribution(_parameters[0], _parameters[1], _parameters[2],
                displayContributionResult))
                displayContributionResult(null);
        }

        private void displayLantetixResults(JObject myObject)
        {
            // A null response still terminates the item with a null Result. Observer must be set,
            // since every callback calls it without a null check.
            if (myObject == null)
            {
                Result = null;
                Status = CacheItemStatus.TERMINATED;
                Observer.OnNext(Result);
                Observer.OnCompleted();
                return;
            }

            // Result ends up as the DTO or null; both branches assign the same value.
            var result = Transparency.CreateGenericItem<WelnoFen.LantetixItemsDto>(myObject);
            if (result == null)
                Result = null;
            else
                Result = result;

            Status = CacheItemStatus.TERMINATED;
            Observer.OnNext(Result);
            Observer.OnCompleted();
        }

        private void cb_all_listings(JObject myObject)
        {
            if (myObject == null)
            {
                Result = null;
                Status = CacheItemStatus.TERMINATED;
                Observer.OnNext(Result);
                Observer.OnCompleted();
                return;
            }

            var result = Transparency.CreateGenericItem<WelnoFen.LantetixItemsDto>(myObject);
            // An empty result list ends the chain here, with the empty DTO as Result rather than
            // null.
            if (result == null || (result != null && result.results.Count == 0))
            {
                Result = result == null ? null : result;
                Status = CacheItemStatus.TERMINATED;
                Observer.OnNext(Result);
                Observer.OnCompleted();
                return;
            }

            // Only the first listing's isin is used. The item stays unterminated until
            // displayLantetixResults handles the second search's response.
            var isin = result.results.First().isin;
            RequestInstrumentSearch(isin);
        }

        private void displayContributionResult(JObject myObject)
        {
            // This static counter rises on every callback, including the direct null call after a
            // failed send.
            SocketClient.contribution_receive_count++;
            if (myObject == null)
            {
                // Contribution results fall back to the string "[]" rather than null, so Result is
                // either that string or a ContributionItemDto.
                Result = "[]";
                Status = CacheItemStatus.TERMINATED;
                Observer.OnNext(Result);
                Observer.OnCompleted();
                return;
            }

            var result = Transparency.CreateGenericItem<WelnoFen.ContributionItemDto>(myObject);
            if (result == null)
                Result = "[]";
            else
                Result = result;

            Status = CacheItemStatus.TERMINATED;
            Observer.OnNext(Result);
            Observer.OnCompleted();
        }

        /// <summary>
        ///     Download the value from the server
        /// </summary>
        public void RequestInfGetMatrixData()
        {
            var server = new ServerService();
            // The matrix request appends "range" to the field URL and parses the data with the
            // INFGETHIST tag. Status is left as it was.
            var data = ServerService.DownloadData(
                           ServerService.GetURLFromField(FieldManager.getFieldById(_parameters[1]), _parameters[0]) +
                           "range",
                           _parameters[2], false);
            Result = ServerService.GetResultFromData(data, "INFGETHIST");
        }

        /// <summary>
        ///     Download the tblestimates and tblestimatesrevision value from the server
        /// </summary>
        public void RequestInfGetEstimatesData()
        {
            var server = new ServerService();
            // Passes INFGETTABLE to GetURLFromField, and uses it as the GetResultFromData tag;
            // Status is left as it was.
            var data = ServerService.DownloadData(
                           ServerService.GetURLFromField(FieldManager.getFieldById(_parameters[1]), _parameters[0],
                               CacheItemCaller.INFGETTABLE), _parameters[2], false);
            Result = ServerService.GetResultFromData(data, "INFGETTABLE");
        }
    }
}
