/*
 * Keeps a shared, case-insensitive catalogue of market indexes for validating and naming index
 * ids. Both loaders add entries from a ServerService call into one dictionary keyed by upper-cased
 * name and never remove any, so the first source to supply a key wins. getIndexes loads lazily
 * from the API list when the catalogue is empty, and the query methods go through it under the
 * same lock. Index pairs each entry with a flag image for display.
 */
using MiriNia;
using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace MiriNia
{
    public class IndexInfoListDto
    {
        public string Name { get; set; }

        public string CountryCode { get; set; }
    }

    public class CalculatedIndicator
    {
        public int lastPending;

        public CalculatedIndicator()
        {
            lastPending = 0;
        }
    }


    public class Index {
        /// <summary>
        /// The country code gives the flag, built here once as a System.Drawing image and once as a
        /// WPF BitmapImage converted from it.
        /// </summary>
        public Index(string indexId, string indexName, string indexCountry)
        {
            IndexId = indexId;
            IndexName = indexName;
            IndexCountry = indexCountry;
            FlagIcon = Lantetix.Excel.Common.Business.CurrencyItem.GetImage(IndexCountry, true);
            BitmapImg = Lantetix.Excel.Common.Utils.BitmapExtension.ToBitmapImage(FlagIcon);
        }

        #region Properties

        public string IndexId { get; set; }

        public string IndexName { get; set; }

        public string IndexCountry { get; set; }

        public System.Drawing.Image FlagIcon { get; set; }

        public System.Windows.Media.Imaging.BitmapImage BitmapImg { get; set; }

        #endregion Properties

        /// <summary>
        /// Lists and combo boxes that render items through ToString show the index name.
        /// </summary>
        public override string ToString()
        {
            return IndexName;
        }

    }
    public static class IndexManager
    {
    
    private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Keyed by upper-cased index id. It is also the lock object for every guarded access in
        /// this class.
        /// </summary>
        private static Dictionary<string, Index> IndexDico = new Dictionary<string, Index>();

        /// <summary>
        /// Each response item is read as an array: element 0 gives both the upper-cased id and the
        /// name in its original case, and element 1 gives the country. A bad item is logged and
        /// skipped, and a duplicate id is ignored.
        /// </summary>
        internal static void LoadIndexEurofin()
        {
            try
            {
                var serverService = new ServerService();
                var resp = serverService.GetListOfIndex();

                lock (IndexDico)
                {
                    if (resp != null)
                    {
                        foreach (var item in resp)
                        {
                            try
                            {
                                var index = new Index(((string)item[0]).ToUpper(), (string)item[0], (string)item[1]);
                                if (!IndexDico.ContainsKey(index.IndexId))
                                    IndexDico.Add(index.IndexId, index);
                            }
                            catch (Exception e)
                            {
                                log.Warn("LoadIndex->IndexDico.Add", e);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                log.Error("LoadIndex", e);
            }
        }
        /// <summary>
        /// Uses each item's Name, upper-cased, as the key and its CountryCode for the flag; any
        /// failure ends the whole load with an error log.
        /// </summary>
        internal static void LoadIndexApi()
        {
            try
            {
                var serverService = new ServerService();
                var resp = serverService.GetListOfIndexList();

                lock (IndexDico)
                {
                    foreach (var item in resp)
                    {


                        var name = item.Name.ToUpper();

                        if (!IndexDico.ContainsKey(name))
                        {
                            var index = new Index(name, item.Name, item.CountryCode);
                            IndexDico.Add(name, index);
                        }

                    }
                }
            }
            catch (Exception e)
            {
                log.Error("LoadIndex", e);
            }
        }
        /// <summary>
        /// Holds the lock while calling getIndexes, which may lock again and load; C# locks are
        /// re-entrant on the same thread. Returns false for an empty catalogue or a blank id,
        /// otherwise matches the upper-cased id, so case does not matter.
        /// </summary>
        internal static bool isValidIndex(string index)
        {
            lock (IndexDico)
            {
                if (!getIndexes().Any()) { return false; }
                if (string.IsNullOrWhiteSpace(index)) { return false; }
                if (IndexDico.ContainsKey(index.ToUpper())) { return true; }
                return false;
            }
        }
        /// <summary>
        /// Returns the stored name for an id given in any case, or an empty string.
        /// </summary>
        internal static string getIndexName(string indexID)
        {
            lock (IndexDico)
            {
                if (!getIndexes().Any()) { return string.Empty; }
                if (IndexDico.ContainsKey(indexID.ToUpper())) { return IndexDico[indexID.ToUpper()].IndexName; }
                return string.Empty;
            }
        }
        /// <summary>
        /// Checks the count outside the lock, then again inside it, so when several threads find
        /// the catalogue empty only one runs LoadIndexApi. An empty result leaves it empty, and the
        /// next call retries. Returns the shared instance itself, not a copy.
        /// </summary>
        public static Dictionary<string, Index> getIndexes()
        {
            //Try to connect
            if (IndexDico.Count == 0)
            {
                lock (IndexDico)
                {
                    if (IndexDico.Count == 0)
                        LoadIndexApi();
                }
            }

            return IndexDico;
        }
    }
}
