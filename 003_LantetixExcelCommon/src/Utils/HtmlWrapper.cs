using System;
using HtmlAgilityPack;
using System.Linq;
using log4net;
using Lantetix.Excel.Common.Utils;
using System.Reflection;

namespace Lantetix.Excel.Common.Utils
{
    public class HtmlWrapper
    {


        public static string[][] LoadIndex(string htmlTable, int skipRows = 0)
        {

            try
            {
                HtmlDocument doc = new HtmlDocument();
                doc.LoadHtml(htmlTable);


                return doc.DocumentNode.SelectSingleNode("//table")
                    .Descendants("tr")
                    .Skip(skipRows)
                    .Where(tr => tr.Elements("td").Count() > 1)
                    .Select(tr => tr.Elements("td").Select(td => td.InnerText.Trim()).ToArray())
                    .ToArray();
            }
            catch (Exception ex)
            {
                Log.Error("LoadIndex", ex);
                return null;
            }
        }

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
