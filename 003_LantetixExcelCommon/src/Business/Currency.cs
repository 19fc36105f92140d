/*
 * Keeps one shared, fixed table of currencies in a static list that stays null until
 * CreateListCurrency fills it; each entry holds a three-letter code, a display name and a country
 * code. CurrencyItem reads this list, calling CreateListCurrency first when the list is null or
 * empty, and turns each entry into an item keyed by code. So the table order and the codes here
 * decide what lookups and menus find. The first two entries, REF and LOC, are reporting modes
 * rather than real currencies and carry no country code.
 */
using System.Collections.Generic;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>
	/// Currency class for Currency Menu treatment
	/// </summary>
	public class Currency
	{
		#region properties
		/// <summary>
		/// Used as the dictionary key when CurrencyItem builds its lookup, and searched with
		/// upper-cased input, so a code must be upper case to be found; a repeated code would make
		/// that build throw on Dictionary.Add.
		/// </summary>
		public string code
		{
			get;
			set;
		}

		/// <summary>
		/// Shown to users and searched by CurrencyItem.getCurrencyItemByName, which takes the first
		/// entry in table order whose name contains the search text, ignoring case.
		/// </summary>
		public string name
		{
			get;
			set;
		}

		/// <summary>
		/// Turned into a flag image resource name by prefixing it with drap_; REF and LOC leave it
		/// empty, so no prefix is added for them.
		/// </summary>
		public string countryCode
		{
			get;
			set;
		}

		/// <summary>
		/// Shared by every caller and replaced, not appended to, by CreateListCurrency;
		/// CurrencyItem caches items built from it, so later changes have no effect there until
		/// loadCurrencyItems runs again.
		/// </summary>
		public static List<Currency> currencies
		{
			get ;
			set ;
		}
		#endregion

		///Creates the list of currencies.
		public static void CreateListCurrency()
		{
			// Table order matters for name search: searching for Dollar returns Australian Dollar,
			// the first entry whose name contains it, ahead of US Dollar.
			currencies = new List<Currency>()
			{//creates array with properties: code, name, countryCode;
				new Currency("REF",	"Reference", ""),
				new Currency("LOC",	"Market Price", ""),
				new Currency("AED",	"Emirati Dirham", "ARE"),
				new Currency("AMD",	"Armenian Dram",   "ARM"),
				new Currency("ARS",	"Argentine Peso", "ARG"),
				new Currency("AUD",	"Australian Dollar", "AUS"),
				new Currency("AZN",	"Azerbaijan Manat", "AZE"),
				new Currency("BAM",	"Bosnian Convertible Mark", "BIH"),
				new Currency("BBD",	"Barbados Dollar", "BRB"),
				new Currency("BDT",	"Bangladeshi Taka", "BGD"),
				new Currency("BGN",	"Bulgarian Lev", "BGR"),
				new Currency("BHD",	"Bahraini Dinar", "BHR"),
				new Currency("BMD",	"Bermudian Dollar", "BMU"),
				new Currency("BOB",	"Boliviano", "BOL"),
				new Currency("BRL",	"Brazilian Real", "BRA"),
				new Currency("BSD",	"Bahamian Dollar", "BHS"),
				new Currency("BTN",	"Bhutanese Ngultrum", "BTN"),
				new Currency("BWP",	"Botswana Pula", "BWA"),
				new Currency("BYN",	"Belarusian Ruble", "BLR"),
				new Currency("CAD",	"Canadian Dollar", "CAN"),
				new Currency("CHF",	"Swiss Franc", "CHE"),
				new Currency("CLP",	"Chilean Peso", "CHL"),
				new Currency("CNY",	"Chinese Yuan Renminbi", "CHN"),
				new Currency("COP",	"Colombian Peso", "COL"),
				new Currency("CRC",	"Costa Rican Colon", "CRI"),
				new Currency("CVE",	"Cabo Verde Escudo", "CPV"),
				new Currency("CZK",	"Czech Koruna", "CZE"),
				new Currency("DKK",	"Danish Krone", "DNK"),
				new Currency("DOP",	"Dominican Peso", "DOM"),
				new Currency("EGP",	"Egyptian Pound", "EGY"),
				new Currency("EUR",	"Euro", "EUR"),
				new Currency("FJD",	"Fijian Dollar", "FJI"),
				new Currency("GBP",	"British Pound", "GBR"),
				new Currency("GEL",	"Georgian Lari", "GEO"),
				new Currency("GHS",	"Ghana Cedi", "GHA"),
				new Currency("GTQ",	"Guatemalan Quetzal", "GTM"),
				new Currency("GYD",	"Guyana Dollar", "GUY"),
				new Currency("HKD",	"Hong Kong Dollar", "HKG"),
				new Currency("HNL",	"Honduran Lempira", "HND"),
				new Currency("HRK",	"Croatian Kuna", "HRV"),
				new Currency("HUF",	"Hungarian Forint", "HUN"),
				new Currency("IDR",	"Indonesian Rupiah", "IDN"),
				new Currency("ILS",	"Israeli Shekel", "ISR"),
				new Currency("INR",	"Indian Rupee", "IND"),
				new Currency("IQD",	"Iraqi Dinar", "IRQ"),
				new Currency("IRR",	"Iranian Rial", "IRN"),
				new Currency("ISK",	"Iceland Krona", "ISL"),
				new Currency("JMD",	"Jamaican Dollar", "JAM"),
				new Currency("JOD",	"Jordanian Dinar", "JOR"),
				new Currency("JPY",	"Japanese Yen", "JPN"),
				new Currency("KES",	"Kenyan Shilling", "KEN"),
				new Currency("KGS",	"Kyrgyzstani Som", "KGZ"),
				new Currency("KRW",	"South Korean Won", "KOR"),
				new Currency("KWD",	"Kuwaiti Dinar", "KWT"),
				new Currency("KZT",	"Kazakhstani Tenge", "KAZ"),
				new Currency("LAK",	"Lao Kip", "LAO"),
				new Currency("LBP",	"Lebanese Pound", "LBN"),
				new Currency("LKR",	"Sri Lanka Rupee", "LKA"),
				new Currency("LYD",	"Libyan Dinar", "LBY"),
				new Currency("MAD",	"Moroccan Dirham", "MAR"),
				new Currency("MDL",	"Moldovan Leu", "MDA"),
				new Currency("MMK",	"Burmese Kyat", "MMR"),
				new Currency("MNT",	"Mongolian Tugrik", "MNG"),
				new Currency("MUR",	"Mauritius Rupee", "MUS"),
				new Currency("MWK",	"Malawi Kwacha", "MWI"),
				new Currency("MXN",	"Mexican Peso", "MEX"),
				new Currency("MYR",	"Malaysian Ringgit", "MYS"),
				new Currency("MZN",	"Mozambique Metical", "MOZ"),
				new Currency("NAD",	"Namibia Dollar", "NAM"),
				new Currency("NGN",	"Nigerian Naira", "NGA"),
				new Currency("NOK",	"Norwegian Krone", "NOR"),
				new Currency("NPR",	"Nepalese Rupee", "NPL"),
				new Currency("NZD",	"New Zealand Dollar", "NZL"),
				new Currency("OMR",	"Omani Rial", "OMN"),
				new Currency("PEN",	"Peruvian Sol", "PER"),
				new Currency("PGK",	"Papua New Guinean Kina", "PNG"),
				new Currency("PHP",	"Philippine Peso", "PHL"),
				new Currency("PKR",	"Pakistan Rupee", "PAK"),
				new Currency("PLN",	"Polish Zloty", "POL"),
				new Currency("PYG",	"Paraguayan Guarani", "PRY"),
				new Currency("QAR",	"Qatari Rial", "QAT"),
				new Currency("RON",	"Romanian Leu", "ROU"),
				new Currency("RSD",	"Serbian Dinar", "SRB"),
				new Currency("RUB",	"Russian Ruble", "RUS"),
				new Currency("RWF",	"Rwanda Franc", "RWA"),
				new Currency("SAR",	"Saudi Riyal", "SAU"),
				new Currency("SEK",	"Swedish Krona", "SWE"),
				new Currency("SGD",	"Singapore Dollar", "SGP"),
				new Currency("SYP",	"Syrian Pound", "SYR"),
				new Currency("SZL",	"Swazi Lilangeni", "SWZ"),
				new Currency("TND",	"Tunisian Dinar", "TUN"),
				new Currency("TRY",	"Turkish Lira", "TUR"),
				new Currency("TTD",	"Trinidad and Tobago Dollar", "TTO"),
				new Currency("TWD",	"Taiwan New Dollar", "TWN"),
				new Currency("TZS",	"Tanzanian Shilling", "TZA"),
				new Currency("UAH",	"Ukrainian Hryvnia", "UKR"),
				new Currency("UGX",	"Uganda Shilling", "UGA"),
				new Currency("USD",	"US Dollar", "USA"),
				new Currency("UYU",	"Uruguayan Peso", "URY"),
				new Currency("UZS",	"Uzbekistan Sum", "UZB"),
				new Currency("VUV",	"Ni-Vanuatu Vatu", "VUT"),
				new Currency("ZAR",	"South African Rand", "ZAF"),
				new Currency("ZMW",	"Zambian Kwacha", "ZMB")
			};
		}

		/// <summary>
		/// Stores the three values exactly as given, without trimming, upper-casing or checking
		/// them.
		/// </summary>
		public Currency(string code, string name, string countryCode)
		{
			this.code = code;
			this.name = name;
			this.countryCode = countryCode;
		}
	}
}
