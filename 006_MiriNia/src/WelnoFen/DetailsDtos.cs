/*
 * Models per-company detail lists (upcoming events, shareholders, officers), where each row type
 * derives from DetailsDto and exposes its columns through getProperties, getValue and
 * getDicoValue. CompanyDetailsDto<T> holds such rows in a LinkedList. Reading Details stamps each
 * row with the container's Id and caches the first row's column names, and getListProperties
 * merges rows into lists of values keyed by column name. The nbProperty argument selects columns:
 * 0 means all, and a positive number picks the single column at that 1-based position in the row
 * type's fixed order.
 */
using System;
using System.Collections.Generic;
using MiriNia.Model.WelnoFen.Converter;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WelnoFen
{
    [Serializable]
    public class CompanyDetailsDto<T> where T : DetailsDto
    {
        private LinkedList<T> _details;
        /// <summary>
        /// Column names of the first row, filled lazily by the Details getter through
        /// getProperties(0).
        /// </summary>
        private List<string> _properties;

        public int Entity { get; set; }

        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        /// <summary>
        /// Each element goes through DetailConverter during JSON handling. Reading the property
        /// writes this container's Id into every row, so all rows carry the parent Id whatever was
        /// deserialized into them; the column list is requested from the first row only, because
        /// _properties is non-null after that.
        /// </summary>
        [JsonProperty(ItemConverterType = typeof(DetailConverter))]
        public LinkedList<T> Details
        {
            get
            {
                if (_details != null)
                {
                    foreach (T detail in _details)
                    {
                        detail.Id = Id;
                        if (_properties == null)
                            _properties = detail.getProperties(0);
                    }
                }
                return _details;
            }
            set
            {
                _details = value;
            }
        }

        /// <summary>
        /// Merges the rows' getDicoValue maps into one map whose lists grow in row order. It reads
        /// _details directly, so the Details getter's Id stamping does not happen here, and a null
        /// list throws. With nbRank 0 every row is merged; otherwise rows before the 1-based
        /// position nbRank are skipped and that row alone is merged. Trace for nbRank 3: indexes 0
        /// and 1 are skipped, the third row is merged, index becomes 3 and the loop breaks. For two
        /// officers and nbProperty 0 the result is Title:[t1,t2], Name:[n1,n2].
        /// </summary>
        public Dictionary<string, List<object>> getListProperties(int nbProperty = 0, int nbRank = 0)
        {
            Dictionary<string, List<object>> result = new Dictionary<string, List<object>>();
            int index = 0;

            foreach (T detail in _details)
            {
                if (nbRank != 0 && index < nbRank - 1)
                {
                    index++;
                }
                else
                {
                    foreach (KeyValuePair<string, List<object>> pair in detail.getDicoValue(nbProperty))
                    {
                        string key = pair.Key;
                        if (!result.ContainsKey(key))
                            result.Add(key, new List<object>());

                        result[key].AddRange(pair.Value);
                    }

                    index++;
                    // Stops right after the requested row; an nbRank beyond the row count merges
                    // nothing.
                    if (nbRank != 0 && index == nbRank)
                        break;
                }
            }

            return result;
        }
    }

    /// <summary>
    /// Base row type for detail lists, derived from Newtonsoft's JObject. Its three column methods
    /// throw NotSupportedException, so every row type used as T must override them.
    /// </summary>
    [Serializable]
    [JsonObject(ItemRequired = Required.Default)]
    public class DetailsDto : JObject
    {
        public int Entity { get; set; }

        public IntrumentData InstrumentData { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public string Id { get; set; }

        public string Source { get; set; }

        public virtual List<string> getProperties(int nbProperty = 0)
        {
            throw new NotSupportedException();
        }

        public virtual object getValue(string value)
        {
            throw new NotSupportedException();
        }

        public virtual Dictionary<string, List<object>> getDicoValue(int nbProperty = 0)
        {
            throw new NotSupportedException();
        }
    }

    [Serializable]
    public class UpComingEventsDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public LinkedList<UpComingEventData> Events { get; set; }
    }

    [Serializable]
    public class UpComingEventData : DetailsDto
    {
        private List<string> _properties;
        private string _time;

        /// <summary>
        /// Hides the inherited Source with separate storage, so a base-typed reference sees a
        /// different value.
        /// </summary>
        public new string Source { get; set; }

        public string Name { get; set; }

        public string Date { get; set; }

        public bool TimeSet { get; set; }

        /// <summary>
        /// When TimeSet is false, the getter overwrites the stored time with "-" and returns that,
        /// so a time assigned earlier is lost on the first such read.
        /// </summary>
        public string Time
        {
            get
            {
                if (!TimeSet)
                    _time = "-";

                return _time;
            }
            set
            {
                _time = value;
            }
        }

        /// <summary>
        /// Columns are Date (1) then Event (2). The list is built once, for the nbProperty of the
        /// first call, and returned unchanged on later calls whatever they pass.
        /// </summary>
        public override List<string> getProperties(int nbProperty = 0)
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                if (nbProperty == 0 || nbProperty == 1)
                    _properties.Add("Date");
                if (nbProperty == 0 || nbProperty == 2)
                    _properties.Add("Event");
            }
            return _properties;
        }

        /// <summary>
        /// Looks values up by column name. Time is reachable here although it is not a listed
        /// column, and unknown names give null.
        /// </summary>
        public override object getValue(string value)
        {
            switch (value)
            {
                case "Event":
                    return Name;
                case "Date":
                    return Date;
                case "Time":
                    return Time;
                default:
                    return null;
            }
        }

        /// <summary>
        /// The Date column combines date and time as "Date - Time"; for example, date D with
        /// TimeSet false gives "D - -". Event carries Name. Each list holds one value so the
        /// container can append across rows.
        /// </summary>
        public override Dictionary<string, List<object>> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, List<object>> result = new Dictionary<string, List<object>>();
            if (nbProperty == 0 || nbProperty == 1)
                result.Add("Date", new List<object>() { Date + " - " + Time });
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Event", new List<object>() { Name });
            return result;
        }
    }

    [Serializable]
    public class ShareHoldersDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string Period { get; set; }

        public LinkedList<ShareHolderData> ShareHolders { get; set; }
    }

    [Serializable]
    public class ShareHolderData : DetailsDto
    {
        private List<string> _properties;

        public string Name { get; set; }

        public long NbShares { get; set; }

        public double PctShares { get; set; }

        public double PctVotes { get; set; }

        /// <summary>
        /// Columns are Name (1), Position (2) and % OS (3), cached on the first call as in the
        /// other row types.
        /// </summary>
        public override List<string> getProperties(int nbProperty = 0)
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                if (nbProperty == 0 || nbProperty == 1)
                    _properties.Add("Name");
                if (nbProperty == 0 || nbProperty == 2)
                    _properties.Add("Position");
                if (nbProperty == 0 || nbProperty == 3)
                    _properties.Add("% OS");
            }
            return _properties;
        }

        /// <summary>
        /// Position maps to NbShares and % OS to PctShares; PctVotes can only be fetched by its own
        /// name, never as a column.
        /// </summary>
        public override object getValue(string value)
        {
            switch (value)
            {
                case "Name":
                    return Name;
                case "Position":
                    return NbShares;
                case "% OS":
                    return PctShares;
                case "PctVotes":
                    return PctVotes;
                default:
                    return null;
            }
        }

        public override Dictionary<string, List<object>> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, List<object>> result = new Dictionary<string, List<object>>();
            if (nbProperty == 0 || nbProperty == 1)
                result.Add("Name", new List<object>() { Name });
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Position", new List<object>() { NbShares });
            if (nbProperty == 0 || nbProperty == 3)
                result.Add("% OS", new List<object>() { PctShares });
            return result;
        }
    }

    [Serializable]
    public class OfficersDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string Period { get; set; }

        public LinkedList<OfficerData> Officers { get; set; }
    }

    [Serializable]
    public class OfficerData : DetailsDto
    {
        [JsonIgnore]
        private List<string> _properties;

        /// <summary>
        /// Entity and Source are hidden with their own storage. Id, by contrast, forwards to the
        /// base property, so the container's Id stamping through a DetailsDto reference and reads
        /// through OfficerData agree.
        /// </summary>
        public new int Entity { get; set; }

        public new string Source { get; set; }

        public string Name { get; set; }

        public int Rank { get; set; }

        public string Title { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public new string Id { get { return base.Id; } set { base.Id = value; } }

        /// <summary>
        /// Columns are Title (1) then Name (2), cached on the first call; Rank is available through
        /// getValue but is never a column.
        /// </summary>
        public override List<string> getProperties(int nbProperty = 0)
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                if (nbProperty == 0 || nbProperty == 1)
                    _properties.Add("Title");
                if (nbProperty == 0 || nbProperty == 2)
                    _properties.Add("Name");
            }
            return _properties;
        }

        public override object getValue(string value)
        {
            switch (value)
            {
                case "Name":
                    return Name;
                case "Rank":
                    return Rank;
                case "Title":
                    return Title;
                default:
                    return null;
            }
        }

        public override Dictionary<string, List<object>> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, List<object>> result = new Dictionary<string, List<object>>();
            if (nbProperty == 0 || nbProperty == 1)
                result.Add("Title", new List<object>() { Title });
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Name", new List<object>() { Name });
            return result;
        }
    }
}
