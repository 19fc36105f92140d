using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace WelnoFen
{
    /// <summary>
    /// An error object in a server answer ("errorCode", "message").
    /// </summary>
    [Serializable]
    public class ErrorItemDto
    {
        public int ErrorCode { get; set; }

        public string Message { get; set; }
    }

    [Serializable]
    public class RateDto
    {
        public string Quote { get; set; }
    }

    /// <summary>
    /// One dated value of a time series; in an INFGETHIST answer the dates are the rows.
    /// </summary>
    [Serializable]
    public class TimePointDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ValueDate { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Value { get; set; }

        public bool IsNullVal { get; set; }

        /// <summary>
        /// The row's one column, keyed by the field id; a null value shows "#N/A".
        /// </summary>
        public Dictionary<string, object> getDicoValue()
        {
            return new Dictionary<string, object> { { Id, IsNullVal ? (object)"#N/A" : Value } };
        }
    }

    /// <summary>
    /// One dividend, dated by its execution date.
    /// </summary>
    [Serializable]
    public class DividendsDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ExecutionDate { get; set; }

        public string PaymentDate { get; set; }

        public string Currency { get; set; }

        [JsonProperty(NullValueHandling = NullValueHandling.Ignore)]
        public double Value { get; set; }

        public bool IsNullVal { get; set; }

        /// <summary>
        /// Same layout as the consensus columns: index 1 is the Id value, 2 the currency and 3 the
        /// payment date; 0 gives all three.
        /// </summary>
        public Dictionary<string, object> getDicoValue(int nbProperty = 0)
        {
            Dictionary<string, object> result = new Dictionary<string, object>();
            if (nbProperty == 0 || nbProperty == 1)
                result.Add(Id, IsNullVal ? (object)"#N/A" : Value);
            if (nbProperty == 0 || nbProperty == 2)
                result.Add("Currency", Currency);
            if (nbProperty == 0 || nbProperty == 3)
                result.Add("Payment Date", PaymentDate);
            return result;
        }
    }

    /// <summary>
    /// A calculated value; Transparency holds the items it was calculated from.
    /// </summary>
    [Serializable]
    public class CalculatedItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }

        public List<object> Transparency { get; set; }
    }

    // The items below are read from a server answer only to be shown in the audit view. Value is
    // kept as the text the server sent.

    [Serializable]
    public class FinancialItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string ValueDate { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class FinancialMetaItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class CompanyInfoItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class CompanyMetaItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string Source { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class IndexTimePointDto
    {
        public string Instrument { get; set; }

        public string Id { get; set; }

        public string ValueDate { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class IndexMetaItemDto
    {
        public string Instrument { get; set; }

        public string Id { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class BetaItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string ValueDate { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class VolatilityItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string ValueDate { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class VwapItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Id { get; set; }

        public string ValueDate { get; set; }

        public string Value { get; set; }

        public bool IsNullVal { get; set; }
    }
}
