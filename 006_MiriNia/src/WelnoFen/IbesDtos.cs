/*
 * Serializable analyst-data records: a consensus recommendation breakdown, a target price with its
 * distribution statistics, and a plain target price. The first two expose a column list and a
 * column-to-value map selected by nbProperty, where 0 means all columns and a positive number the
 * single column at that position. Position 1 is the headline value, keyed by the record's own Id
 * and shown as "#N/A" when IsNullVal is set; it never appears in the column list.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace WelnoFen
{
    [Serializable]
    public class ConsensusRecoDto
    {
        private List<string> _properties;
        private string _value;

        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ValueDate { get; set; }

        public bool IsNullVal { get; set; }

        /// <summary>
        /// With NullValueHandling.Ignore, a JSON null is skipped on read, leaving the count at 0;
        /// the same holds for the other counts below.
        /// </summary>
        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int Buy { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int OverPound { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int Neutral { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int UnderPound { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int Sell { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int nbReco { get; set; }

        /// <summary>
        /// When IsNullVal is set, the getter overwrites the stored value with "#N/A" and returns
        /// it, so the original text is lost on that read.
        /// </summary>
        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public string value
        {
            get
            {
                if (IsNullVal)
                    _value = "#N/A";

                return _value;
            }
            set
            {
                _value = value;
            }
        }

        /// <summary>
        /// Positions 2 to 7 are Nb Analysts, Buy, Strong Buy, Sell, Strong Sell and Hold. The list
        /// is built once for the first call's nbProperty and returned unchanged afterwards.
        /// </summary>
        public List<string> getProperties(int nbProperty = 0)
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                if (nbProperty == 0 || nbProperty == 2)
                    _properties.Add("Nb Analysts");
                if (nbProperty == 0 || nbProperty == 3)
                    _properties.Add("Buy");
                if (nbProperty == 0 || nbProperty == 4)
                    _properties.Add("Strong Buy");
                if (nbProperty == 0 || nbProperty == 5)
                    _properties.Add("Sell");
                if (nbProperty == 0 || nbProperty == 6)
                    _properties.Add("Strong Sell");
                if (nbProperty == 0 || nbProperty == 7)
                    _properties.Add("Hold");
            }
            return _properties;
        }

        /// <summary>
        /// Display labels map to counts as follows: Buy from OverPound, Strong Buy from Buy, Sell
        /// from UnderPound, Strong Sell from Sell and Hold from Neutral; Nb Analysts comes from
        /// nbReco. Position 1 uses Id as a dictionary key, so Id must be non-null when 0 or 1 is
        /// passed, or Dictionary.Add throws.
        /// </summary>
        public Dictionary<string, object> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, object> result = new Dictionary<string, object>();
            if (nbProperty == 0 || nbProperty == 1)
            {
                if (IsNullVal)
                    result.Add(Id, "#N/A");
                else
                    result.Add(Id, value);
            }
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Nb Analysts", nbReco);
            if (nbProperty == 0 || nbProperty == 3)
                result.Add("Buy", OverPound);
            if (nbProperty == 0 || nbProperty == 4)
                result.Add("Strong Buy", Buy);
            if (nbProperty == 0 || nbProperty == 5)
                result.Add("Sell", UnderPound);
            if (nbProperty == 0 || nbProperty == 6)
                result.Add("Strong Sell", Sell);
            if (nbProperty == 0 || nbProperty == 7)
                result.Add("Hold", Neutral);
            return result;
        }
    }

    [Serializable]
    public class TargetPriceMatrixDto
    {
        private List<string> _properties;

        public IntrumentData InstrumentData { get; set; }

        public string Instrument { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ValueDate { get; set; }

        /// <summary>
        /// Rate record whose Quote supplies the Currency column.
        /// </summary>
        public RateDto FxRate { get; set; }

        public bool IsNullVal { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int estimatesNumber { get; set; }

        /// <summary>
        /// Headline target price, returned at position 1 unless IsNullVal is set.
        /// </summary>
        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Value { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Median { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Mean { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double High { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Low { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double stddev { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double relstddev { get; set; }

        /// <summary>
        /// Positions 2 to 8 are Nb Estimates, Median, High, Low, Std dev, Rel Std dev and Currency;
        /// Mean has no column. The list is cached on the first call like the consensus list.
        /// </summary>
        public List<string> getProperties(int nbProperty = 0)
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                if (nbProperty == 0 || nbProperty == 2)
                    _properties.Add("Nb Estimates");
                if (nbProperty == 0 || nbProperty == 3)
                    _properties.Add("Median");
                if (nbProperty == 0 || nbProperty == 4)
                    _properties.Add("High");
                if (nbProperty == 0 || nbProperty == 5)
                    _properties.Add("Low");
                if (nbProperty == 0 || nbProperty == 6)
                    _properties.Add("Std dev");
                if (nbProperty == 0 || nbProperty == 7)
                    _properties.Add("Rel Std dev");
                if (nbProperty == 0 || nbProperty == 8)
                    _properties.Add("Currency");
            }
            return _properties;
        }

        /// <summary>
        /// Returns the headline value at position 1 keyed by Id, then the statistics. Currency is
        /// read from FxRate.Quote, so FxRate must be set when 0 or 8 is passed. Example with
        /// nbProperty 3: only the Median entry is returned.
        /// </summary>
        public Dictionary<string, object> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, object> result = new Dictionary<string, object>();
            if (nbProperty == 0 || nbProperty == 1)
            {
                if (IsNullVal)
                    result.Add(Id, "#N/A");
                else
                    result.Add(Id, Value);
            }
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Nb Estimates", estimatesNumber);
            if (nbProperty == 0 || nbProperty == 3)
                result.Add("Median", Median);
            if (nbProperty == 0 || nbProperty == 4)
                result.Add("High", High);
            if (nbProperty == 0 || nbProperty == 5)
                result.Add("Low", Low);
            if (nbProperty == 0 || nbProperty == 6)
                result.Add("Std dev", stddev);
            if (nbProperty == 0 || nbProperty == 7)
                result.Add("Rel Std dev", relstddev);
            if (nbProperty == 0 || nbProperty == 8)
                result.Add("Currency", FxRate.Quote);
            return result;
        }
    }

    /// <summary>
    /// Plain target price with its FX rate and null flag, without column logic.
    /// </summary>
    [Serializable]
    public class TargetPriceDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Instrument { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ValueDate { get; set; }

        public RateDto FxRate { get; set; }

        public double Value { get; set; }

        public bool IsNullVal { get; set; }
    }
}
