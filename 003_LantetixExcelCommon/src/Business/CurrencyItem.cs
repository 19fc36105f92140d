using Lantetix.Excel.Common.Utils;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Xaml;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>
	/// Display model for a currency: a flag image, a description, and a static catalogue keyed by
	/// code.
	/// </summary>
	public class CurrencyItem
	{
		#region Properties
		public string Code
		{
			get;
			set;
		}

		public string Name
		{
			get;
			set;
		}

		public string CountryCode
		{
			get;
			set;
		}

		public Image flagIcon
		{
			get;
			set;
		}

		public BitmapImage BitmapImg
		{
			get;
			set;
		}

		public string description;



		/// <summary>
		/// Keys are the codes as listed in Currency, which are upper case. Lookups therefore
		/// upper-case their input.
		/// </summary>
		static Dictionary<string, CurrencyItem> Currencies

		{
			get;
			set;
		}

		#endregion

		public static CurrencyItem CreateCurrency(Currency currency, bool fromFM)
		{
			CurrencyItem ci = new CurrencyItem() { Code = currency.code, Name = currency.name };
			ci.description = ci.GetDescription(currency.code, ci.Name);
			ci.CountryCode = currency.countryCode;
			ci.flagIcon = GetImage(currency.countryCode, fromFM);
			// Converts the flag to a BitmapImage for use in WPF.
			ci.BitmapImg = (ci.flagIcon).ToBitmapImage();
			return ci;
		}

		public static string GetDisplayText(string code)
		{
			string codeUp = code.ToUpper();
			switch (codeUp)
			{
				case "LOCAL":
					return "Market Price";
				case "LOCINF":
					return "Reference";
				case "LOC":
					return "Market Price";
				case "REF":
					return "Reference";
				default:
					// Returns null for an unknown code, in which case the code itself is shown.
					return getCurrencyItemBycode(codeUp)?.Name ?? code;
			}
		}

		private string GetDescription(string code, string name)
		{
			switch (code.ToUpper())
			{
				case "LOCAL":
					return "Displays data converted in the main listing currency";
				case "LOCINF":
					return "Displays data converted in the currency used by the company when reporting its financial statements.";
				case "LOC":
					return "Displays data converted in the main listing currency";
				case "REF":
					return "Displays data converted in the currency used by the company when reporting its financial statements.";
				default:
					return "Displays data converted in " + name;
			}
		}

		/// <summary>
		/// A failed resource lookup falls back to the add-in icon. An empty country code looks up
		/// an empty resource name.
		/// </summary>
		public static Image GetImage(string CountryCode, bool fromFM)
		{
			try
			{
				var res = "";
				if (CountryCode.IsNotEmpty())
				{
					res = "drap_" + CountryCode;
				}
				return BitmapExtension.getResourcesImage(res);
			}
			catch (Exception)
			{
				return BitmapExtension.getResourcesImage("Addin_icon");
			}
		}

		public static void loadCurrencyItems(bool fromFM = false)
		{
			if (Currency.currencies == null || Currency.currencies.Count == 0)
			{
				Currency.CreateListCurrency();
			}
			Dictionary<string, CurrencyItem> currencies = new Dictionary<string, CurrencyItem>();
			foreach (Currency c in Currency.currencies)
			{
				var item = CreateCurrency(c, fromFM);
				// Dictionary.Add throws on a duplicate code, and Currencies then stays unchanged.
				currencies.Add(item.Code, item);
			}
			Currencies = currencies;
		}

		public static CurrencyItem getCurrencyItemBycode(string code)
		{
			try
			{
				if (Currencies == null || Currencies.Count == 0)
				{
					loadCurrencyItems(true);
				}
				if (Currencies.TryGetValue(code.ToUpper(), out CurrencyItem cu))
				{
					return cu;
				}
				return null;
			}
			catch (Exception)
			{
				return null;
			}
		}

		public static string getCurrencyNameAndCode(string code)
		{
			try
			{
				if (Currencies == null || Currencies.Count == 0)
				{
					loadCurrencyItems(true);
				}
				if (Currencies.TryGetValue(code.ToUpper(), out CurrencyItem cu))
				{
					return cu.Name + " - " + cu.Code;
				}
				return code;
			}
			catch (Exception)
			{
				return code;
			}
		}

		/// <summary>
		/// Returns the first catalogue entry whose name contains the text. The order follows the
		/// dictionary. Throws if the catalogue was never loaded.
		/// </summary>
		public static CurrencyItem getCurrencyItemByName(string name)
		{
			foreach (var currency in Currencies)
			{
				if (currency.Value.Name.ContainsIgnoreCase(name))
				{
					return currency.Value;
				}
			}
			return null;
		}

		///This func is to show a diplayable currency
		public static string transformLocalCurrencies(string selectedCurrency, bool fromFM = false)
		{
			string u = selectedCurrency.ToUpper();
			switch (u)
			{
				case "LOC":
					return "LOCAL";
				case "REF":
					if (fromFM)
					{
						return "REFERENCE";
					}
					return "LOCINF";
				case "LOCAL":
					return "LOC";
				case "LOCINF":
					return "REF";
				case "REFERENCE":
					return "REF";
				default:
					break;
			}

			CurrencyItem currency;
			//if fromFM the currency code is uppercase, else, it's a currency code in the format of Excel
			if (fromFM && selectedCurrency.Length == 3)
			{
				currency = getCurrencyItemBycode(selectedCurrency);
			}
			else
			{
				currency = getCurrencyItemByName(selectedCurrency);
			}

			//we are fine with either 3 letters capitalized 
			if (currency == null && selectedCurrency.Length == 3)
			{
				return selectedCurrency.ToUpper();
			}

			//no need to find the currency if no condition
			if (fromFM && currency != null)
			{
				//we need to send the code, unless we are in excel we need to send the localized value
				return currency.Code;
			}

			return selectedCurrency.ToUpper();
		}

		/// <summary>
		/// usefull for func
		/// </summary>
		public static CurrencyItem GetCurrency(string codeOrName)
		{
			CurrencyItem currency = null;
			//could be catch exception if the method is called withouth init

			try
			{
				currency = getCurrencyItemBycode(codeOrName);
				//could be the local currency position or the name
				if (currency == null)
				{
					// Second attempt, so a currency name or a local alias such as "LOCAL" also
					// resolves.
					currency = getCurrencyItemBycode(transformLocalCurrencies(codeOrName, true));
				}
			}
			catch (Exception)
			{

			}
			return currency;
		}

		/// <summary>
		/// usefull to tooltip items like SPM app
		/// </summary>
		public static List<CurrencyItem> GetCurrencyItems(bool fromFM)
		{
			if (Currencies == null || Currencies.Count == 0)
			{
				loadCurrencyItems(fromFM);
			}
			return Currencies.Values.ToList();
		}

		/// <summary>
		/// usefull to tooltip items like SPM app
		/// </summary>
		public static Dictionary<string, CurrencyItem> GetCurrencyItemsDico(bool fromFM)
		{
			if (Currencies == null || Currencies.Count == 0)
			{
				loadCurrencyItems(fromFM);
			}
			return Currencies;
		}

		public override string ToString()
		{
			return Name;
		}
	}
}
