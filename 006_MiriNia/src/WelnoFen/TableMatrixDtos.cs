/*
 * Models a table of estimates for an instrument. TableMatrixDto holds column descriptors and rows,
 * and each row holds a LinkedList of cells typed T. Cells derive from TableMatrixValueDto, whose
 * column methods throw NotSupportedException until overridden; EstimatesDetailsValuesData is the
 * override defined here, exposing level, measure, unit and the EstimatesDetailsData statistics.
 * Reading a row's Values caches the first cell's column names.
 */
using System;
using System.Collections.Generic;
using MiriNia.Model.WelnoFen;
using MiriNia.Model.WelnoFen.Converter;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WelnoFen
{
    /// <summary>
    /// Estimate statistics; snake_case JSON names map onto the Pascal-case properties, and a JSON
    /// null leaves the default 0 because nulls are ignored.
    /// </summary>
    [Serializable]
    public class EstimatesDetailsData
    {
        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Sum { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double High { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Low { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Mean { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Median { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public int Amount { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore, PropertyName = "approved_date")]
        public long ApprovedDate { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore, PropertyName = "quartile_one")]
        public double QuartileOne { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore, PropertyName = "quartile_three")]
        public double QuartileThree { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore, PropertyName = "values_std_dev")]
        public double ValuesStdDev { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore, PropertyName = "values_std_dev_percent")]
        public double ValuesStdDevPercent { get; set; }
    }

    [Serializable]
    public class EstimatesDetailsValuesData : TableMatrixValueDto
    {
        [JsonIgnore]
        private List<string> _properties;

        public int Level { get; set; }

        public string Currency { get; set; }

        public string Measure { get; set; }

        public string Unit { get; set; }

        public EstimatesDetailsData Data { get; set; }

        /// <summary>
        /// Fixed columns Level, Measure, Unit and Data, built once and reused.
        /// </summary>
        public override List<string> getProperties()
        {
            if (_properties == null)
            {
                _properties = new List<string>();
                _properties.Add("Level");
                _properties.Add("Measure");
                _properties.Add("Unit");
                _properties.Add("Data");
            }
            return _properties;
        }

        /// <summary>
        /// The headline value of a cell is the mean; Data must be non-null for this and the other
        /// accessors.
        /// </summary>
        public override double getValue()
        {
            return Data.Mean;
        }

        /// <summary>
        /// Selects a statistic by upper-case name (MEAN, MEDIAN, HIGH, LOW); any other name,
        /// including lower case, gives null rather than throwing.
        /// </summary>
        public override double? getData(string value)
        {
            switch (value)
            {
                case "MEAN":
                    return Data.Mean;
                case "MEDIAN":
                    return Data.Median;
                case "HIGH":
                    return Data.High;
                case "LOW":
                    return Data.Low;
                default:
                    return null;
            }
        }

        /// <summary>
        /// The Data entry holds only the mean, not the full statistics object.
        /// </summary>
        public override Dictionary<string, object> getDicoValue()
        {
            return new Dictionary<string, object>()
            {
                ["Level"] = Level,
                ["Measure"] = Measure,
                ["Unit"] = Unit,
                ["Data"] = Data.Mean
            };
        }
    }

    /// <summary>
    /// Generic row; T must override the column methods, because the Values getter calls
    /// getProperties on the first cell.
    /// </summary>
    [Serializable]
    public class TableMatrixRowsData<T> where T : TableMatrixValueDto
    {
        [JsonIgnore]
        private List<string> _properties;

        [JsonIgnore]
        private LinkedList<T> _values;

        public int id { get; set; }

        public string Name { get; set; }

        public string Attributes { get; set; }

        /// <summary>
        /// Cells go through DetailConverter during JSON handling. Apart from caching the first
        /// cell's column names, the getter only reads.
        /// </summary>
        [JsonProperty(ItemConverterType = typeof(DetailConverter))]
        public LinkedList<T> Values
        {
            get
            {
                if (_values != null)
                {
                    foreach (T value in _values)
                    {
                        if (_properties == null)
                            _properties = value.getProperties();
                    }
                }
                return _values;
            }
            set
            {
                _values = value;
            }
        }
    }

    /// <summary>
    /// Column descriptor with a display Name and an Id.
    /// </summary>
    [Serializable]
    public class TableMatrixColumnsData
    {
        public string Name { get; set; }

        public string Id { get; set; }
    }

    /// <summary>
    /// Base cell type derived from JObject; every column method throws NotSupportedException, so
    /// only subclasses can be queried.
    /// </summary>
    [Serializable]
    [JsonObject(ItemRequired = Required.Default)]
    public class TableMatrixValueDto : JObject, ItableResult
    {
        public int Entity { get; set; }

        public virtual List<string> getProperties()
        {
            throw new NotSupportedException();
        }

        public virtual double getValue()
        {
            throw new NotSupportedException();
        }

        public virtual double? getData(string value)
        {
            throw new NotSupportedException();
        }

        public virtual Dictionary<string, object> getDicoValue()
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Root of the table, pairing column descriptors with rows of the same cell type.
    /// </summary>
    [Serializable]
    public class TableMatrixDto<T> where T : TableMatrixValueDto
    {
        public int Entity { get; set; }

        public IntrumentData InstrumentData { get; set; }

        public LinkedList<TableMatrixColumnsData> Columns { get; set; }

        public LinkedList<TableMatrixRowsData<T>> Rows { get; set; }
    }
}
