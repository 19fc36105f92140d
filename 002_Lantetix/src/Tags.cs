namespace Lantetix
{
	/// <summary>
	/// Tag codes of the IDS records that the search, chains, Galsato and intraday requests send and
	/// read. Where Realtime.Defs or HistoricalData already fix a code, the same code is used.
	/// </summary>
	public static class Tags
	{
		public const int SEPARATOR = (int)Realtime.Defs.SEPARATOR;
		public const int SYMBOL = (int)Realtime.Defs.SYMBOL;
		public const int FEED = (int)Realtime.Defs.FEED;
		public const int FULLNAME = (int)Realtime.Defs.FULLNAME;
		public const int ISIN = (int)Realtime.Defs.ISIN;
		public const int SYMBOL_TYPE = (int)Realtime.Defs.SYMBOL_TYPE;
		public const int SYMBOL_SUBTYPE = (int)Realtime.Defs.SYMBOL_SUBTYPE;
		public const int CURRENCY = (int)Realtime.Defs.CURRENCY;
		public const int SORT = (int)Realtime.Defs.SORT_NU;
		public const int EXCH_SYMBOL = (int)Realtime.Defs.EXCH_SYMBOL;
		public const int CHAIN_NAME = (int)Realtime.Defs.CHAIN_NAME;
		public const int CHAIN_DESCRIPTION = (int)Realtime.Defs.CHAIN_DESCR;
		public const int CHAIN_FEED = (int)Realtime.Defs.CHAIN_FEED;
		public const int CHAIN_TYPE = (int)Realtime.Defs.CHAIN_TYPE;
		public const int CHAIN_SYMBOL_FEED = (int)Realtime.Defs.CHAIN_SYMBOL_FEED;
		public const int CHAIN_SYMBOL_TICKER = (int)Realtime.Defs.CHAIN_SYMBOL_TICKER;
		public const int CHAIN_PROVIDER_ID = 8225;
		public const int MIC = (int)Realtime.Defs.MIC;
		public const int OPERATING_MIC = (int)Realtime.Defs.OPERATING_MIC;
		public const int COMPANY_ID = (int)Realtime.Defs.COMPANY_ID;
		public const int BLOOMBERG_TICKER = (int)Realtime.Defs.BLOOMBERG_TICKER;
		public const int GALSATO_KEY = (int)Realtime.Defs.GALSATO_KEY;
		/// <summary>A request lists the tags it wants back as IN_DATA_begin items; a reply ends each record with IN_DATA_end.</summary>
		public const int IN_DATA_begin = 58;
		public const int IN_DATA_end = 59;
		public const int LOOKUP_QUERY = 60;
		public const int LIMIT = 61;

		// The names of the intraday request and reply (IntradayData).
		public const int Separator = SEPARATOR;
		public const int Symbol = SYMBOL;
		public const int Feed = FEED;
		public const int SourceFeed = 62;
		public const int DataSize = 63;
		public const int Date = (int)Realtime.Defs.DATE;
		public const int Time1 = (int)Realtime.Defs.TIME;
		public const int Open = (int)Realtime.Defs.OPEN;
		public const int High = (int)Realtime.Defs.HIGH;
		public const int Low = (int)Realtime.Defs.LOW;
		public const int Last = (int)Realtime.Defs.LAST;
		public const int TurnOver = (int)Realtime.Defs.TURNOVER;
		public const int Volume = (int)Realtime.Defs.ACVOLUME;
		public const int YieldToWorst = 1619;
		public const int ExDate = (int)Realtime.Defs.DIV_DATE;
		public const int Dividend = (int)Realtime.Defs.DIVIDEND;
		public const int QuoteCurrency = CURRENCY;
		public const int FromDate = 545;
		public const int ToDate = 546;
		public const int StartTime = (int)Realtime.Defs.START_TIME;
		public const int EndTime = (int)Realtime.Defs.END_TIME;
		public const int TradeResolution = (int)Realtime.Defs.TRADES_RESOLUTION;
		public const int OHLC_Volume1 = 1616;
		public const int AdjustmentDate = 4131;
		public const int AdjustmentFactor = 4129;
	}

	/// <summary>
	/// The service types (IdsServices.ServiceType) whose providers serve each request.
	/// NORM1 and NORM2 are the realtime and delayed market data a feed must have to be searched.
	/// </summary>
	public static class ReqField
	{
		public const int NORM = (int)IdsServices.ServiceType.FREETEXT_SEARCH;
		public const int NORM1 = (int)IdsServices.ServiceType.REALTIME;
		public const int NORM2 = (int)IdsServices.ServiceType.DELAYED;
		public const int SYMBOLSEARCH = (int)IdsServices.ServiceType.SYMBOLS;
		public const int GALSATO_KEY = (int)IdsServices.ServiceType.SYMBOLS_EXTRA;
	}

	/// <summary>
	/// The request codes (Realtime.Request) of search, Galsato look-up and chains.
	/// </summary>
	public enum RequestType
	{
		SEARCH = (int)Realtime.Request.FIND_SYMBOL,
		CHAINS_LIST = (int)Realtime.Request.CHAIN_LIST,
		CHAINS = (int)Realtime.Request.CHAIN_CONTENT,
		GALSATO_KEY_LOOKUP = (int)Realtime.Request.REQ_GALSATO_TO_LANTETIX
	}
}
