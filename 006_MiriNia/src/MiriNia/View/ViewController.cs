/*
 * Builds the option lists, date values and description text that the add-in's panels show, and
 * turns a formula's parsed arguments back into panel parameters. Most methods return fixed lists
 * or read from FieldManager, RTDFieldManager and FunctionsAddin. The period builders instead each
 * assign a new list to the shared static _Periods and return it, so combining methods overwrite
 * that field several times. The period codes built here (CWS, CMS, CYS, YESTERDAY, TODAY and the
 * duration units) are the same ones GetDate, GetComposedDate and GetYearFromComposedDuration
 * interpret. IsDarkTheme is read from the registry when the type is first used, and changes only
 * through UpdateDarkThemeInfo.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using static Lantetix.Excel.Functions.Constants;
using MiriNia.Model;
using log4net;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace MiriNia.View
{
#pragma warning disable CS8602 // Dereference of a possibly null reference.
    public class ViewController
    {
        /// <summary>
        /// Logger named after this class through reflection; only IsOfficeThemeDark writes to it.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Scratch list shared by the period builders. Each builder replaces it with a new list
        /// rather than clearing it, so lists already handed to callers stay intact. The field
        /// reflects only the last builder that ran.
        /// </summary>
        private static List<Period> _Periods;

        /// <summary>
        /// Static initializers run in textual order, so Log is already set when this first theme
        /// check runs and its catch block can log.
        /// </summary>
        internal static bool IsDarkTheme = IsOfficeThemeDark();

        #region DataSets

        /// <summary>
        /// Flattens the category map for a field picker. Each category's fields are preceded by a
        /// title entry with an empty FieldId and a name like "-- TIMESERIES --". With TSFilter set,
        /// only TIMESERIES appears in full, plus one field each from two other categories. All
        /// remaining categories are skipped.
        /// </summary>
        internal static IEnumerable<Field> GetFields(bool TSFilter = false)
        {
            var categories = FieldManager.GetMapCategoryFieldList();
            var List = new List<Field>();

            foreach (var key in categories.Keys)
            {

                if (TSFilter)
                {
                    if (key.EqualsIgnoreCase("TIMESERIES"))
                    {
                        List.Add(new Field() { FieldId = "", Name = "-- " + key + " --" }); //TIMESERIES TITLE
                        List.AddRange(categories[key]);
                    }


                    if (key.EqualsIgnoreCase("FINANCIAL STATEMENTS"))
                    {
                        List.Add(new Field() { FieldId = "", Name = "-- " + key + " --" }); //FINANCIAL STATEMENTS TITLE
                        // Takes only the fourth field (index 3). ElementAt throws
                        // ArgumentOutOfRangeException if the category has fewer than four fields,
                        // and which field is picked depends on FieldManager's ordering.
                        List.Add(categories[key].ElementAt(3));
                    }

                    if (key.EqualsIgnoreCase("ESTIMATES SPECIFIC"))
                    {
                        List.Add(new Field() { FieldId = "", Name = "-- " + key + " --" }); //ESTIMATES SPECIFIC TITLE
                        // Takes only the third field (index 2), with the same out-of-range
                        // exception if the category has fewer than three fields.
                        List.Add(categories[key].ElementAt(2));
                    }
                }
                else
                {
                    List.Add(new Field() { FieldId = "", Name = "-- " + key + " --" }); //OTHERS TITLE
                    List.AddRange(categories[key]);
                }

            }

            return List;
        }

        /// <summary>
        /// Same flattening as the unfiltered GetFields, using title items with an empty
        /// rtd_field_id.
        /// </summary>
        internal static IEnumerable<RTDFields> GetRTDFields()
        {
            var categories = RTDFieldManager.GetMapCategoryFieldList();
            var List = new List<RTDFields>();

            foreach (var key in categories.Keys)
            {
                List.Add(new RTDFields() { rtd_field_id = "", name = "-- " + key + " --" });
                List.AddRange(categories[key]);
            }

            return List;
        }

        /// <summary>
        /// Each of these statistic codes has a GetCustomDefinition text that never appends a date
        /// range.
        /// </summary>
        internal static IEnumerable<string> GetStatsParameters()
        {
            return new List<string>() { "MEDIAN", "HIGH", "LOW", "MEAN", "NUMEST", "STDDEV", "RELSTDDEV" };
        }


        /// <summary>
        /// Collects calculation codes through independent checks on the field's kinds, without
        /// removing duplicates. A null field gets only AVG, CAGR and GROWTH. A calculation field
        /// that is also a time-series field lists AVG twice. A quotes field whose FieldId is VOLUME
        /// gets DATE and CUMULATIVE but not VWAP.
        /// </summary>
        internal static IEnumerable<string> GetCalculationFields(Field? myField = null)
        {
            var list = new List<string>();

            if (myField == null || FieldManager.isCalculationField(myField))
            {
                list.Add("AVG");
                list.Add("CAGR");
                list.Add("GROWTH");

            }

            if (myField != null)
            {
                if (FieldManager.isTimeSeriesField(myField))
                {
                    list.Add("AVG");
                    list.Add("PERF");
                    list.Add("MIN");
                    list.Add("MAX");
                }

                if (FieldManager.isQuotesField(myField))
                {

                    if (!myField.FieldId.EqualsIgnoreCase("VOLUME"))
                    {
                        list.Add("VWAP");
                    }
                    list.Add("DATE");
                }

                if (myField.FieldId.EqualsIgnoreCase("VOLUME"))
                {
                    list.Add("CUMULATIVE");
                }

                if (myField.FieldId.EqualsIgnoreCase("MARKETCAP"))
                {
                    list.Add("DATE");
                }

            }

            return list;
        }

        /// <summary>
        /// Returns the start of a duration that ends at toDate, as a short date string in the
        /// current culture. It returns an empty string when isDate is false. Units match
        /// case-insensitively as a letter, a singular word or a plural word, or as YTD. For
        /// example, number "2" with "WEEKS" gives toDate minus 14 days. A non-numeric number makes
        /// Convert.ToInt32 throw FormatException.
        /// </summary>
        internal static string GetYearFromComposedDuration(string number, string period, System.DateTime toDate, bool isDate)
        {
            if (isDate)
            {
                // Fallback when a period matches no unit: the result is today, not toDate.
                var year = DateTime.Today;

                // YTD is honoured only when number is also non-empty. With an empty number the
                // final else returns toDate's own date.
                if (period.IsNotEmpty() && number.IsNotEmpty())
                {
                    if (period.EqualsIgnoreCase("Y") || period.EqualsIgnoreCase("year") || period.EqualsIgnoreCase("YEARS"))
                    {
                        year = toDate.AddYears(-Convert.ToInt32(number));
                    }


                    // This starts a new if chain instead of continuing the year test. A year unit
                    // matches none of its branches, so the year result is kept.
                    if (period.EqualsIgnoreCase("YTD"))
                    {
                        year = new DateTime(toDate.Year, 1, 1);
                    }
                    else
                    if (period.EqualsIgnoreCase("M") || period.EqualsIgnoreCase("month") || period.EqualsIgnoreCase("MONTHS"))
                    {
                        year = toDate.AddMonths(-Convert.ToInt32(number));
                    }
                    else
                    if (period.EqualsIgnoreCase("W") || period.EqualsIgnoreCase("week") || period.EqualsIgnoreCase("WEEKS"))
                    {
                        year = toDate.AddDays(-Convert.ToInt32(number) * 7);
                    }
                    else
                    if (period.EqualsIgnoreCase("D") || period.EqualsIgnoreCase("day") || period.EqualsIgnoreCase("DAYS"))
                    {
                        year = toDate.AddDays(-Convert.ToInt32(number));
                    }

                }
                else
                if (number.IsNotEmpty())
                {
                    year = toDate.AddYears(-Convert.ToInt32(number));
                }
                else
                {
                    year = new DateTime(toDate.Year, toDate.Month, toDate.Day);
                }
                return year.ToShortDateString();


            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Moves startDate to the reference date named by a GetReferenceDates code. TODAY, null and
        /// unknown codes reach the default case and return startDate unchanged.
        /// </summary>
        internal static System.DateTime GetDate(string datePeriod, System.DateTime startDate)
        {
            switch (datePeriod)
            {
                case "CMS":
                    startDate = new System.DateTime(startDate.Year, startDate.Month, 1);
                    break;
                case "CYS":
                    startDate = new System.DateTime(startDate.Year, 1, 1);
                    break;
                case "YESTERDAY":
                    startDate = startDate.AddDays(-1);
                    break;
                case "CWS":
                    // A Wednesday goes back 2 days to Monday, and a Monday stays as it is.
                    while (startDate.DayOfWeek != DayOfWeek.Monday)
                    {
                        startDate = startDate.AddDays(-1);
                    }
                    break;
                default:
                    break;
            }
            return startDate;
        }

        /// <summary>
        /// Resolves the reference date as GetDate does, then shifts it only when both sign and
        /// index are given. Without a letter, the unit depends on the code: months for CMS, years
        /// for CYS, days for YESTERDAY, weeks for CWS. A letter overrides this through
        /// CalculateDate. Example: CMS with sign "-" and index "2" gives the first day of the month
        /// two months earlier.
        /// </summary>
        internal static string GetComposedDate(string datePeriod, System.DateTime startDate, string? sign=null, string? index=null, string? letter=null)
        {
            // Parsed before the code is examined, so a non-numeric index throws FormatException
            // even for codes that apply no shift. A sign other than "-" leaves the number
            // positive.
            int number = index!=null? Convert.ToInt32(index) : 0;

            if(sign!=null && sign.Equals("-"))
            {
                number = -number;
            }

            switch (datePeriod)
            {
                case "CMS":
                    startDate = new System.DateTime(startDate.Year, startDate.Month, 1);

                    if (sign!=null && index!=null)
                    {
                        if (letter != null)
                        {
                            startDate = CalculateDate(startDate, number, letter);
                        }
                        else
                        {
                            startDate = startDate.AddMonths(number);
                        }
                    }

                    break;
                case "CYS":
                    startDate = new System.DateTime(startDate.Year, 1, 1);

                    if (sign != null && index != null)
                    {
                        if (letter != null)
                        {
                            startDate = CalculateDate(startDate, number, letter);
                        }
                        else
                        {
                            startDate = startDate.AddYears(number);
                        }
                    }
                    break;
                case "YESTERDAY":
                    startDate = startDate.AddDays(-1);

                    if (sign != null && index != null)
                    {
                        if (letter != null)
                        {
                            startDate = CalculateDate(startDate, number, letter);
                        }
                        else
                        {
                            startDate = startDate.AddDays(number);
                        }
                    }

                    break;
                case "CWS":
                    // Same step back to Monday as in GetDate, so on a Monday the base is that day.
                    while (startDate.DayOfWeek != DayOfWeek.Monday)
                    {
                        startDate = startDate.AddDays(-1);
                    }

                    if (sign != null && index != null)
                    {
                        if (letter != null)
                        {
                            startDate = CalculateDate(startDate, number, letter);
                        }
                        else
                        {
                            startDate = startDate.AddDays(number * 7);
                        }
                    }
                    break;
                // An empty code gives an empty string. TODAY and unknown codes go to default
                // instead, which formats startDate with no shift even when sign and index are set.
                case "":
                    return string.Empty;
                default:
                    break;
            }

            return startDate.ToShortDateString();

        }

        /// <summary>
        /// Shifts by number units from a case-insensitive letter: D days, W seven-day weeks, M
        /// months, Y years. Any other letter returns startDate unchanged. Month and year shifts
        /// clamp to the month's last valid day, so moving the 31st back one month lands on the last
        /// day of a shorter month.
        /// </summary>
        internal static System.DateTime CalculateDate(System.DateTime startDate,int number, string letter)
        {

            switch (letter)
            {
                case "D":
                case "d":
                    startDate = startDate.AddDays(number);
                    break;
                case "W":
                case "w":
                    startDate = startDate.AddDays(number*7);
                    break;
                case "M":
                case "m":
                    startDate = startDate.AddMonths(number);
                    break;
                case "Y":
                case "y":
                    startDate = startDate.AddYears(number);
                    break;
                default:
                    break;
            }
            return startDate;
        }

        /// <summary>
        /// Builds the description text for a statistic or calculation code. Statistic codes never
        /// mention dates. Calculation codes append " from &lt;fromDate&gt; to &lt;toDate&gt;" when
        /// dateDetail is true, while DATE appends only fromDate and a backpadding note. Example:
        /// CAGR for Sales gives "Compound Annual Growth Rate of Sales from A to B". Unknown codes
        /// return an empty string.
        /// </summary>
        internal static string GetCustomDefinition(string customSelected, string fieldName, string fromDate, string toDate, bool dateDetail = true)
        {
            var definition = string.Empty;

            switch (customSelected)
            {
                case "HIGH":
                    definition = "Maximum value of the consensus estimates for " + fieldName;
                    break;
                case "LOW":
                    definition = "Minimum value of the consensus estimates for " + fieldName;
                    break;
                case "MEAN":
                    definition = "Average value of the consensus estimates for " + fieldName;

                    break;
                case "MEDIAN":
                    definition = "Median value of the consensus estimates for " + fieldName;

                    break;
                case "NUMEST":
                    definition = "Number of analyts of the consensus estimates for " + fieldName;

                    break;
                case "STDDEV":
                    definition = "Error standard deviation of the consensus estimates for " + fieldName;

                    break;
                case "RELSTDDEV":
                    definition = "Relative standard deviation of the consensus estimates for " + fieldName;

                    break;
                case "AVG":
                    definition = "Average value of " + fieldName;
                    
                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }

                    break;
                case "CAGR":
                    definition = "Compound Annual Growth Rate of " + fieldName;
                   
                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }

                    break;
                case "GROWTH":
                    definition = "Growth rate of " + fieldName;
                    
                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }

                    break;
                case "PERF":
                    definition = "Performance of " + fieldName;

                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }

                    break;
                case "MIN":
                    definition = "Minimal value of " + fieldName;
                   
                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }
                    break;
                case "MAX":
                    definition = "Maximal value of " + fieldName;
                    
                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }
                    break;
                case "VWAP":
                    definition = "Volume Weighted Average Price of " + fieldName;

                    if (dateDetail)
                    {
                        definition += " from " + fromDate + " to " + toDate;
                    }
                    break;
                case "CUMULATIVE":
                    definition = "Cumulative " + fieldName;
                  
                    if (dateDetail)
                    {
                        definition = definition + " from " + fromDate + " to " + toDate;
                    }
                    break;
                case "DATE":
                    definition = "Last point retrieved for " + fieldName;

                    if (dateDetail)
                    {
                        definition = definition + " from " + fromDate + " including the backpadding";
                    }
                    break;
                default:
                    break;
            }
            return definition;
        }



        internal static IEnumerable<int> GetCalculationDurationIndex()
        {
            return new List<int>() { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
        }

        /// <summary>
        /// Each unit offered here is one that GetYearFromComposedDuration recognises.
        /// </summary>
        internal static IEnumerable<string> GetCalculationDurationPeriod(bool fundamentals = true)
        {
            if (fundamentals)
                return new List<string>() { "YEARS" };
            else
                return new List<string>() { "DAYS", "WEEKS", "MONTHS", "YEARS", "YTD" };
        }

        /// <summary>
        /// Combines the annual and interim reference periods with the reference dates. Both parts
        /// are separate lists, so the final assignment leaves _Periods holding the combined result.
        /// </summary>
        internal static IEnumerable<Period> GetPeriods(bool isCalculated = false, bool isCAGR = false)
        {
            var listRefDate = GetReferenceDates();
            var listRefPeriod = GetRefencePeriods(isCalculated, isCAGR);

            _Periods = new List<Period>();
            _Periods.AddRange(listRefPeriod);
            _Periods.AddRange(listRefDate);

            return _Periods;
        }

        internal static IEnumerable<Period> GetRefencePeriods(bool isCalculated = false, bool isCAGR=false)
        {

            var listAnnual = GetAnnualPeriods(isCalculated, isCAGR);
            var listInterim = GetInterimPeriods(isCalculated, isCAGR);

            _Periods = new List<Period>();
            _Periods.AddRange(listAnnual);
            _Periods.AddRange(listInterim);

            return _Periods;

        }

        /// <summary>
        /// Lists five calendar-year Ids, from two years before the current year to two after, then
        /// LASTY, LTM, NTM, CY and FY-1 to FY3. Descriptions show the year each code maps to today;
        /// in year Y, FY1 shows Y+1. isCalculated drops LTM and NTM.
        /// </summary>
        internal static IEnumerable<Period> GetAnnualPeriods(bool isCalculated = false, bool isCAGR = false)
        {
            var year = DateTime.Today;

            _Periods= new List<Period>();

            _Periods.Add(new Period() { Id = string.Format("{0}", year.Year - 2), Description = "" });
            _Periods.Add(new Period() { Id = string.Format("{0}", year.Year - 1), Description = "" });
            _Periods.Add(new Period() { Id = string.Format("{0}", year.Year), Description = ""});
            _Periods.Add(new Period() { Id = string.Format("{0}", year.Year + 1), Description = "" });
            _Periods.Add(new Period() { Id = string.Format("{0}", year.Year + 2), Description = "" });
            _Periods.Add(new Period() { Id = "LASTY", Description = "Last Company Available Year" });
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = "LTM", Description = "Last Twelve Months" });
            }
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = "NTM", Description = "Next Twelve Months" });
            }
            _Periods.Add(new Period() { Id = "CY", Description = string.Format("Current Year ({0})", year.Year)  });
            _Periods.Add(new Period() { Id = "FY-1", Description = string.Format("Rolling Year Forecast Current-1 ({0})", year.Year-1) });
            _Periods.Add(new Period() { Id = "FY0", Description = string.Format("Rolling Year Forecast Current ({0})", year.Year) });
            _Periods.Add(new Period() { Id = "FY1", Description = string.Format("Rolling Year Forecast Current+1 ({0})", year.Year+1) });
            _Periods.Add(new Period() { Id = "FY2", Description = string.Format("Rolling Year Forecast Current+2 ({0})", year.Year+2) });
            _Periods.Add(new Period() { Id = "FY3", Description = string.Format("Rolling Year Forecast Current+3 ({0})", year.Year+3) });


            return _Periods;

        }

        /// <summary>
        /// Lists LASTINT unless isCAGR is set, then last year's first semester and the four
        /// quarters of two years back, newest first. Ids look like "&lt;year&gt;:S1". isCalculated
        /// drops the semester and quarters, so with both flags set the list is empty.
        /// </summary>
        internal static IEnumerable<Period> GetInterimPeriods(bool isCalculated = false, bool isCAGR = false)
        {
            var year = DateTime.Today;
            _Periods = new List<Period>();

            if (!isCAGR)
            {
                _Periods.Add(new Period() { Id = "LASTINT", Description = "Last Company Available Interim" });
            }
            
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = string.Format("{0}:{1}", year.Year-1, "S1"), Description = "First semester of " + (year.Year-1) });
            }
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = string.Format("{0}:{1}", year.Year-2, "Q4"), Description = "Last quarter of " + (year.Year-2) });
            }
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = string.Format("{0}:{1}", year.Year-2, "Q3"), Description = "Third quarter of " + (year.Year-2) });
            }
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = string.Format("{0}:{1}", year.Year-2, "Q2"), Description = "Second quarter of " + (year.Year-2)});
            }
            if (!isCalculated)
            {
                _Periods.Add(new Period() { Id = string.Format("{0}:{1}", year.Year-2, "Q1"), Description = "First quarter of " + (year.Year-2) });
            }
            

            return _Periods;
        }


        /// <summary>
        /// Country and Regional always come first, followed by every loaded index in the
        /// dictionary's enumeration order. The returned list is new, but the Index objects are the
        /// ones held in _indexes.
        /// </summary>
        internal static IEnumerable<Index> GetIndex()
        {
            var countryRegional = new List<Index>() { new Index("Country", "Country", ""), new Index("Regional", "Regional", ""),  };

            countryRegional.AddRange(FunctionsAddin._indexes.Values.ToList());

            return countryRegional;
        }

                
        /// <summary>
        /// GetDate and GetComposedDate move the date for CWS, CMS, CYS and YESTERDAY, while TODAY
        /// falls to their default case and keeps the start date.
        /// </summary>
        internal static IEnumerable<Period> GetReferenceDates()
        {
            _Periods = new List<Period>();

            _Periods.Add(new Period() { Id = "CWS", Description = "Current Week Start (Monday)"  });
            _Periods.Add(new Period() { Id = "CMS", Description = "Current Month Start" });
            _Periods.Add(new Period() { Id = "CYS", Description = "Current Year Start" });

            _Periods.Add(new Period() { Id = "YESTERDAY", Description = "" });
            _Periods.Add(new Period() { Id = "TODAY", Description = "" });

            return _Periods;
        }
        
        /// <summary>
        /// Builds its result in a local list, so _Periods ends up holding only the duration list.
        /// </summary>
        internal static IEnumerable<Period> GetRefDateAndDuration()
        {

            var list = new List<Period>();
            list.AddRange(GetReferenceDates());
            list.AddRange(GetDuration());

            return list;
        }
        
        /// <summary>
        /// Each Id is a count and a unit joined by a hyphen, ranging from 30 days to 5 years.
        /// </summary>
        internal static IEnumerable<Period> GetDuration()
        {

            _Periods = new List<Period>();

            _Periods.Add(new Period() { Id = "30-days", Description = "" });
            _Periods.Add(new Period() { Id = "60-days", Description = "" });
            _Periods.Add(new Period() { Id = "90-days", Description = "" });
            _Periods.Add(new Period() { Id = "1-month", Description = "" });
            _Periods.Add(new Period() { Id = "2-months", Description = "" });
            _Periods.Add(new Period() { Id = "3-months", Description = "" });
            _Periods.Add(new Period() { Id = "6-months", Description = "" });
            _Periods.Add(new Period() { Id = "9-months", Description = "" });
            _Periods.Add(new Period() { Id = "1-year", Description = "" });
            _Periods.Add(new Period() { Id = "2-years", Description = "" });
            _Periods.Add(new Period() { Id = "3-years", Description = "" });
            _Periods.Add(new Period() { Id = "4-years", Description = "" });
            _Periods.Add(new Period() { Id = "5-years", Description = "" });

            return _Periods;
        }

        /// <summary>
        /// Returns at most one entry, chosen by priority: referenceperiod, then referencedate, then
        /// duration. For example, {"referencedate":"CMS","duration":"1-year"} yields only
        /// referencedate. An empty string gives an empty dictionary, and non-JSON text makes
        /// JObject.Parse throw.
        /// </summary>
        internal static Dictionary<string, string> GetJsonPeriod(string json)
        {
            var dic = new Dictionary<string, string>();

            JObject? parsedJSON=null;

            if (json.IsNotEmpty())
            {
                parsedJSON = JObject.Parse(json);
            }

            if (parsedJSON!=null)
            {
                if (parsedJSON.ContainsKey("referenceperiod"))
                {
                    // The string cast throws if the value is a JSON object or array.
                    dic.Add("referenceperiod", (string)parsedJSON.GetValue("referenceperiod"));
                }
                else
                if (parsedJSON.ContainsKey("referencedate"))
                {
                    dic.Add("referencedate", (string)parsedJSON.GetValue("referencedate"));
                }
                else
                if (parsedJSON.ContainsKey("duration"))
                {
                    dic.Add("duration", (string)parsedJSON.GetValue("duration"));
                }
            }

            return dic;
        }

        /// <summary>
        /// Auto and MorningStar are always offered. Lantetix is added in both branches. S&amp;P,
        /// and Clarity for ESG fields, are added only when RegEfFull.isLantetixIPT() is false.
        /// </summary>
        internal static IEnumerable<string> GetSources(bool isEsgField = false)
        {
            var val = new List<string>() { "Auto","MorningStar" };
            if (RegEfFull.isLantetixIPT())
            {
                val.Add("Lantetix");
            }
            else
            {
                val.Add("Lantetix");
                val.Add("S&P");

                if (isEsgField)
                {
                    val.Add("Clarity");
                }
 
            }
            return val;
        }

        internal static IEnumerable<string> GetDatasetTypes()
        {
            return new List<string>() { "historical", "forecast" };
        }

        internal static IEnumerable<CurrencyItem> GetCurrencies()
        {
            return FunctionsAddin.GetCurrencies();
        }

        internal static IEnumerable<string> GetScalesFactor()
        {
            return FunctionsAddin.GetScaleParameters();
        }

        internal static IEnumerable<string> GetFormatOutput(bool RTDpanel = false)
        {
            if (RTDpanel)
            {
                return new List<string>() { "[Active Cell] Simple Function", "[Active Sheet] Simple Table" };
            }

            return new List<string>() { "[Active Cell] Simple Function", "[Active Sheet] Simple Table", 
                                        "[Active Sheet] Simple Transposed Table", "[New Sheet] Full Table", "[New\u00A0Sheet] Full Transposed Table" };
        }

        internal static IEnumerable<string> GetFrequencies(bool isTargetPrice = false)
        {
            var freqs = new List<string>();
            if (!isTargetPrice)
            {
                freqs.Add("Daily");
            }

            freqs.Add("Weekly");
            freqs.Add("Monthly");

            return freqs;
        }

        /// <summary>
        /// Returns the validated parameter names with a flag for each. company, field, source,
        /// currency, scalefactor, backpadding, roundingdecimals, frequency and duration are always
        /// present. fromDate, toDate, sort, adjustment and property appear only for a matrix; the
        /// period, calculation, dataset, STAT_EST and comparedinstrument keys appear only
        /// otherwise. referenceperiod is the only entry set to false.
        /// </summary>
        internal static Dictionary<string, bool> GetValidators(bool fromMatrix = false)
        {
            var validators = new Dictionary<string, bool>();

            validators.Add("company", true);
            validators.Add("field", true);
            if (!fromMatrix)
            {
                validators.Add("period", true);
            }

            if (!fromMatrix)
            {
                validators.Add("referenceperiod", false);
            }
            if (!fromMatrix)
            {
                validators.Add("referencedate", true);
            }
            if (fromMatrix)
            {
                validators.Add("fromDate", true);

            }
            if (fromMatrix)
            {
                validators.Add("toDate", true);

            }
            if (fromMatrix)
            {
                validators.Add("sort", true);

            }
            validators.Add("source", true);
            validators.Add("currency", true);
            if (!fromMatrix)
            {
                validators.Add("datasettype", true);
            }
            if (fromMatrix)
            {
                validators.Add("adjustment", true);
            }
            validators.Add("scalefactor", true);
            validators.Add("backpadding", true);
            validators.Add("roundingdecimals", true);
            if (!fromMatrix)
            {
                validators.Add("STAT_EST", true);
            }
            if (!fromMatrix)
            {
                validators.Add("calculation", true);
            }
            if (!fromMatrix)
            {
                validators.Add("calculationDuration", true);
            }
            if (!fromMatrix)
            {
                validators.Add("calculationDurationPeriod", true);
            }
            if (!fromMatrix)
            {
                validators.Add("comparedinstrument", true);
            }

            validators.Add("frequency", true);
            validators.Add("duration", true);
            if (fromMatrix)
            {
                validators.Add("property", true);
            }

            return validators;
        }

        internal static List<string> GetAdjustment()
        {
            return new List<string>() { "Split", "No" };
        }

        internal static List<string> GetSort()
        {
            return new List<string>() { "ASC", "DESC" };
        }

        internal static List<string> GetOrientation()
        {
            return new List<string>() { "Vertical", "Horizontal" };
        }

        internal static List<string> GetHeader()
        {
            return new List<string>() { "Header", "Header & dates", "Dates", "None" };
        }

        /// <summary>
        /// Rebuilds panel parameters from a formula's arguments, keyed by position and visited in
        /// dictionary order. offset is how many arguments are handled one by one: 4 by default, 5
        /// for INFGETHIST and 7 for RTD. Each argument is evaluated in Excel, then either kept as a
        /// reference or reduced through GetValueFromEvaluateFormula, and empty results are dropped.
        /// </summary>
        internal static List<string> GetParameters(Dictionary<int,string> parseFormula, CacheItemCaller? callerId = null)
        {

            var listParameters = new List<string>();
            var offset = 4; // Num of org parameters
            if(callerId != null && callerId == CacheItemCaller.INFGETHIST)
            {
                offset = 5;
            }
            else if(callerId != null && callerId == CacheItemCaller.RTD)
            {
                offset = 7;
            }

            foreach (int idxParam in parseFormula.Keys)
            {
                var param = parseFormula[idxParam];

                // Past offset, the argument at that key is joined with the next as "=a:b" and the
                // loop stops. Example: with default keys 1 to 6, key 4 "A1" and key 5 "A5" give
                // "=A1:A5", and key 6 is never read. A missing next key leaves a trailing ":".
                if (parseFormula.Count > offset && idxParam == offset)
                {
                    parseFormula.TryGetValue(idxParam+1, out var value);
                    listParameters.Add("=" + param + ":" + value);
                    break;
                }

                var evaluatedValue = string.Empty;
                try
                {

                    // If the evaluated Formula holds no "=" or calls INFCODECONVERT, the argument
                    // stays a reference "=param" and is not reduced further.
                    evaluatedValue = FunctionsAddin.XLapp.Evaluate(param).Formula;
                    if (!evaluatedValue.Contains("=") || evaluatedValue.Contains("INFCODECONVERT"))
                    {
                        listParameters.Add("=" + param);
                        continue;
                    }
                    // Otherwise the displayed Text replaces the formula, so a computed cell passes
                    // on what it shows.
                    evaluatedValue = FunctionsAddin.XLapp.Evaluate(param).Text;
                }
                catch
                {
                    // Any exception while evaluating or reading the result leaves the raw argument
                    // text for the next step.
                    evaluatedValue = param;
                }

                var valueParameter = GetValueFromEvaluateFormula(evaluatedValue, idxParam, callerId);
                if(valueParameter.IsNotEmpty())
                {
                    listParameters.Add(valueParameter);
                }
            }

            return listParameters;
        }

        /// <summary>
        /// Returns the value unchanged when it is the argument at key 1, starts with "{", or is a
        /// known field id or name. Otherwise, for callers other than RTD, analyzeKeyWord may map it
        /// to a keyword, with its flag set for INFGETHIST. When no keyword is found, the value
        /// itself is returned, so the result is empty only for empty input.
        /// </summary>
        private static string GetValueFromEvaluateFormula(string evaluatedValue, int idxParam, CacheItemCaller? callerId = null)
        {
            if(idxParam == 1 || evaluatedValue.StartsWith("{") || FieldManager.getFieldById(evaluatedValue) != null ||
               FieldManager.GetFieldIdbyName(evaluatedValue).IsNotEmpty()) {
                return evaluatedValue;
            }

            if(callerId == null || callerId != CacheItemCaller.RTD)
            {
                var keyword = Functions.analyzeKeyWord(evaluatedValue, null, callerId == CacheItemCaller.INFGETHIST);
                if (keyword.IsNotEmpty())
                {
                    return keyword;
                }
            }

            return evaluatedValue;
        }

        #endregion

        #region Utils
        /// <summary>
        /// Items that are null are hidden, an empty filter shows everything, and non-Field items
        /// are always shown. A Field is tested on Name, then FieldId, then each alias. The first
        /// text that matches is written to FullName, so the call changes the item it tests.
        /// </summary>
        internal static bool FilterFieldItem(object value, string currentFilter)
        {

            if (value == null)
                return false;
            if (currentFilter.Length == 0)
                return true;

            var itemFull = value as Field;
            if (itemFull == null)
            {
                return true;
            }


            if (FilterContains(itemFull.Name, currentFilter))
            {
                itemFull.FullName = itemFull.Name;
                return true;
            }

            if (FilterContains(itemFull.FieldId, currentFilter))
            {
                itemFull.FullName = itemFull.FieldId;
                return true;
            }

            if (itemFull.Alias == null || itemFull.Alias.Count == 0)
            {
                return false;
            }
            else
            {
                foreach (var alias in itemFull.Alias)
                {
                    if (FilterContains(alias, currentFilter))
                    {
                        itemFull.FullName = alias;
                        return true;
                    }

                }
            }


            return false;
        }

        /// <summary>
        /// Matches at the start of the text or at the start of any word after a space, ignoring
        /// case. For example, "cap" matches "Market Cap" but not "Recap", and "time" matches the
        /// title "-- TIMESERIES --".
        /// </summary>
        private static bool FilterContains(string text, string filter)
        {
            return text.StartsWithIgnoreCase(filter) || text.ContainsIgnoreCase(" " + filter);
        }

        /// <summary>
        /// Refreshes the cached flag, which otherwise keeps the value read when the class was first
        /// used.
        /// </summary>
        internal static void UpdateDarkThemeInfo()
        {
            IsDarkTheme = IsOfficeThemeDark();
        }

        /// <summary>
        /// Opens the current user's Office Common key read-only, with a path built from
        /// XLapp.Version. Only a "Ui Theme" value whose text is "3" gives true. A missing key or
        /// value, or any exception, gives false, and an exception is also logged at debug level.
        /// </summary>
        internal static bool IsOfficeThemeDark()
        {
            var version = FunctionsAddin.XLapp.Version;
            var key = @"Software\Microsoft\Office\" + version + @"\Common";
            var result = false;

            try
            {
                var ksimXllog = Registry.CurrentUser.OpenSubKey(key, writable: false);
                if (ksimXllog != null)
                {
                    var val = ksimXllog.GetValue("Ui Theme");
                    if (val!=null && val.ToString().Equals("3"))
                    {
                        result = true;
                    }

                    ksimXllog.Close();
                }
            }
            catch (Exception ex)
            {
                Log.Debug(nameof(IsOfficeThemeDark), ex);
            }
            return result;
        }
        #endregion
    }
}
