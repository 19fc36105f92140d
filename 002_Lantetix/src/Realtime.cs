/*
 * Numeric codes for a realtime message protocol, kept as nested enums in one class. They cover
 * field tags that label values inside cache items and messages, static-data change codes, message
 * type numbers and request numbers. Every member has an explicit value, so reordering or adding
 * names leaves the other numbers unchanged, but changing a value changes what that number means
 * wherever it is stored or exchanged. Field tags are grouped in blocks that mostly start at
 * multiples of 256. Several names share a value, either as aliases or as sub-values of the field
 * declared just above them.
 */
namespace Lantetix {
	/// <summary>
	/// Holds only nested enum types, with no fields or methods, so it serves as a container.
	/// Members are reached as Realtime.Defs.BID, Realtime.Request.TRADES and so on.
	/// </summary>
	public class Realtime {
		// Symbols for message flags used in cache items... 
		public enum Defs {
			/// <summary>
			/// Defs uses the default int underlying type. Any int can be cast to it, including
			/// values with no name, so Enum.IsDefined is the way to check that a tag read as a
			/// number is a known one. A C# switch cannot hold two case labels with the same
			/// constant, so only one name for each shared value below can appear as a case.
			/// </summary>
			SEPARATOR               = 0,
			EOP                     = 1,
			TYPE                    = 2,
			TEMPLATE                = 3,
			/// <summary>
			/// 4 is skipped here. The only member with that value is IDS_TRADES_RES_ACC_PRICE, at
			/// the end of the enum.
			/// </summary>
			SYMBOL                  = 5,
			FEED                    = 6,
			BID                     = 7,
			ASK                     = 8,
			LAST                    = 9,
			INCVOLUME               = 10,
			TRTYPE                  = 11,
			BUYER                   = 12,
			SELLER                  = 13,
			YLAST                   = 14,
			YBID                    = 15,
			ACVOLUME                = 16,
			TIME					= 17,
			SOURCE_SEQNU            = 18,
			HEADLINE                = 19,
			NEWS_ID                 = 20,
			NEWS_FSYM               = 21,
			NEWS_SYM                = 22,
			OPEN                    = 23,
			HIGH                    = 24,
			LOW                     = 25,
			TURNOVER                = 26,
			NEWS_TEXT               = 27,
			ISTRADE					= 28,
			FULLNAME                = 29,
			ISIN                    = 30,
			DATE					= 31,
			NSOURCE					= 32,
			BID_SIZE				= 33,
			ASK_SIZE				= 34,
			YIELD					= 35,
			BID_YIELD				= 36,
			ASK_YIELD				= 37,
			SYM_STAT				= 38,
			STORY_NU				= 39,
			BA_LEVEL				= 40,
			TRADE_ID				= 41,
			NUBIDS					= 42,
			NUASKS					= 43,
			ORDER_ID				= 44,
			BA_INDICATOR			= 45,
			TRADE_SEP				= 46,
			TEMPLATE_NU				= 47,
			ALAST					= 48,
			AINCVOLUME				= 49,
			TRTYPE_NU				= 50,
			SYMBOL_NU				= 51,
			MARKET					= 52,
			MID						= 53,
			TRADE_ID_NONSEQ			= 54,
			BA_MANAGEMENT			= 55,
			PMAP					= 56,
			VARIABLE_TICK_SIZE		= 57,
			/// <summary>
			/// The values jump from 57 to 64, so 58 to 63 have no name. For example, casting 60 to
			/// Defs gives a value whose ToString is "60".
			/// </summary>
			ORDERBOOK_MOVES			= 64,
			TRADE_MOVES				= 65,
			SUBSCRIBE				= 66,
			UNSUBSCRIBE				= 67,
			GEN_TIMESTAMP			= 68,
			TIME_SINCE_LAST			= 69,
			ONEXCH_VOLUME			= 70,
			ONEXCH_TURNOVER			= 71,
			RANK_TYPE				= 72,
			YYIELD					= 73,
			YBID_YIELD				= 74,
			BA_BROKER				= 75,
			YYLAST					= 76,
			FEED_SYMBOL_NU			= 77,
			VWAP					= 78,
			BID_ANALYTICS			= 79,
			ASK_ANALYTICS			= 80,
			TRADE_ANALYTICS			= 81,

			// Root stream (32)
			NEWS_ISIN				= 256,
			/// <summary>
			/// This block starts at 256 (0x100), the first value above the contiguous low tags. It
			/// runs only to 263.
			/// </summary>
			DELAY					= 257,
			RESET_SYMBOL			= 258,
			BA_RESET				= 259,
			NEWS_FG_COLOR			= 260,
			NEWS_BG_COLOR			= 261,
			LOWER_THRESHOLD			= 262,
			UPPER_THRESHOLD			= 263,

			// StaticData stream (47)
			STRIKE					= 512,
			/// <summary>
			/// This block starts at 512 (0x200). It continues without gaps from STRIKE at 512 to
			/// AUCTION_TIME at 590.
			/// </summary>
			SYMBOL_SUBTYPE			= 513,
			EXPIRY					= 514,
			OPENINT					= 515,
			DURATION				= 516,
			SORT_NU					= 517,
			SYMBOL_TYPE				= 518,
			STORY_URL				= 519,
			BUYSELL_BTN				= 520,
			CURRENCY				= 521,
			DB_NUMBER				= 522,
			CRC						= 523,
			MASTERTYPE				= 524,
			COOKIE					= 525,
			SETTLE					= 526,
			AFTER_FIX				= 527,
			UNDER_ISIN				= 528,
			SHARE_CAPITAL			= 529,
			BOARD_LOT				= 530,
			NU_SHARES				= 531,
			DIV_DATE				= 532,
			DIVIDEND				= 533,
			NOM_VALUE				= 534,
			NOM_RATE				= 535,
			COUPON_RATE				= 536,
			COUPON_DATE				= 537,
			RECORD_DATE				= 538,
			DAYS_SINCE_TRADED		= 539,
			EXCH_MSG_NU				= 540,
			EXCH_MSG				= 541,
			RESET_FEED				= 542,
			UNDER_FEED				= 543,
			UNDER_TICKER			= 544,
			START_DATE				= 545,
			END_DATE				= 546,
			VOLATIL					= 547,
			NEWS_FLASH				= 548,
			SYM_STAT_TXT			= 549,
			SHARES_PER_OPTION		= 550,
			INDIC_TRADE				= 551,
			INDIC_INCVOL			= 552,
			INDIC_HIGH				= 553,
			INDIC_LOW				= 554,
			NMS						= 555,
			INDIC_OPEN				= 556,
			INDIC_OPEN_VOL			= 557,
			DIVIDEND_ADJUST			= 558,
			NEWS_CATEGORY			= 559,
			NEWS_PNAC				= 560,
			BARRIER_LOW				= 561,
			BARRIER_HIGH			= 562,
			NEWS_FLAGS				= 563,
			DELETED					= 564,
			DB_TICK_ID				= 565,
			TICK_TO					= 566,
			TICK_SIZE				= 567,
			TR_HITTER_TAKER			= 568,
			FEED_TICK_ID			= 569,
			ORIGINAL_SYMBOL			= 570,
			DIVIDEND_CURRENCY		= 571,
			UNDER_BASE				= 572,
			UNDER_MIC				= 573,
			AUCTION_1_VOLUME		= 574,
			AUCTION_1_PRICE			= 575,
			AUCTION_2_VOLUME		= 576,
			AUCTION_2_PRICE			= 577,
			AUCTION_3_VOLUME		= 578,
			AUCTION_3_PRICE			= 579,
			MULTIPLIER				= 580,

			/// <summary>
			/// These tags carry on the 512 block straight after MULTIPLIER at 580, so the block's
			/// count in its heading no longer matches its length.
			/// </summary>
			CLEAN_BID				= 581,
			CLEAN_ASK				= 582,
			BID_MODIFIER			= 583,
			ASK_MODIFIER			= 584,
			LAST_MODIFIER			= 585,
			CLEAN_OPEN				= 586,
			CLEAN_HIGH				= 587,
			CLEAN_LOW				= 588,
			CLEAN_LAST				= 589,
			AUCTION_TIME			= 590,

			// BrokerStats (32)
			BS_BROKER				= 592,
			/// <summary>
			/// This group starts at 592, one past AUCTION_TIME at 590, so 591 has no name. It ends
			/// at BS_HIT_ASK_TURN at 625, and 626 to 634 are also unnamed.
			/// </summary>
			BS_DESCR				= 593,
			BS_ACC					= 594,
			BS_NU_BUYS				= 595,
			BS_NU_SELLS				= 596,
			BS_NU_INT				= 597,
			BS_BUY_VOLUME			= 598,
			BS_SELL_VOLUME			= 599,
			BS_INT_VOLUME			= 600,
			BS_BUY_TURNOVER			= 601,
			BS_SELL_TURNOVER		= 602,
			BS_INT_TURNOVER			= 603,
			BS_OPEN_BUY				= 604,
			BS_HIGH_BUY				= 605,
			BS_LOW_BUY				= 606,
			BS_LAST_BUY				= 607,
			BS_OPEN_SELL			= 608,
			BS_HIGH_SELL			= 609,
			BS_LOW_SELL				= 610,
			BS_LAST_SELL			= 611,
			BS_OPEN_INT				= 612,
			BS_HIGH_INT				= 613,
			BS_LOW_INT				= 614,
			BS_LAST_INT				= 615,
			BS_BROKER_ID			= 616,
			BA_BUYER_ID				= 617,
			BA_SELLER_ID			= 618,
			BS_ACCUMULATE			= 619,
			BS_HIT_BID_COUNT		= 620,
			BS_HIT_BID_VOL			= 621,
			BS_HIT_BID_TURN			= 622,
			BS_HIT_ASK_COUNT		= 623,
			BS_HIT_ASK_VOL			= 624,
			BS_HIT_ASK_TURN			= 625,

			// ping/latency messages (/CACHESERVER)
			BA_BID_TYPE				= 635,
			/// <summary>
			/// 635 to 639 are contiguous. BA_BID_TYPE and BA_ASK_TYPE sit in this group even though
			/// their prefix matches other groups.
			/// </summary>
			BA_ASK_TYPE				= 636,
			PING_RESOLUTION			= 637,
			PING_SOURCE				= 638,
			PING_DATA				= 639,

			// User defined fields (16+16)
			CUSTOM_VALUE_1			= 640,
			/// <summary>
			/// There are 16 numeric slots at 640 to 655, then 16 string slots at 656 to 671.
			/// CUSTOM_VALUE_n equals 639 + n and CUSTOM_STRING_n equals 655 + n; for example
			/// CUSTOM_STRING_3 is 658.
			/// </summary>
			CUSTOM_VALUE_2			= 641,
			CUSTOM_VALUE_3			= 642,
			CUSTOM_VALUE_4			= 643,
			CUSTOM_VALUE_5			= 644,
			CUSTOM_VALUE_6			= 645,
			CUSTOM_VALUE_7			= 646,
			CUSTOM_VALUE_8			= 647,
			CUSTOM_VALUE_9			= 648,
			CUSTOM_VALUE_10			= 649,
			CUSTOM_VALUE_11			= 650,
			CUSTOM_VALUE_12			= 651,
			CUSTOM_VALUE_13			= 652,
			CUSTOM_VALUE_14			= 653,
			CUSTOM_VALUE_15			= 654,
			CUSTOM_VALUE_16			= 655,
			CUSTOM_STRING_1			= 656,
			CUSTOM_STRING_2			= 657,
			CUSTOM_STRING_3			= 658,
			CUSTOM_STRING_4			= 659,
			CUSTOM_STRING_5			= 660,
			CUSTOM_STRING_6			= 661,
			CUSTOM_STRING_7			= 662,
			CUSTOM_STRING_8			= 663,
			CUSTOM_STRING_9			= 664,
			CUSTOM_STRING_10		= 665,
			CUSTOM_STRING_11		= 666,
			CUSTOM_STRING_12		= 667,
			CUSTOM_STRING_13		= 668,
			CUSTOM_STRING_14		= 669,
			CUSTOM_STRING_15		= 670,
			CUSTOM_STRING_16		= 671,

			// News Expiry Data (5)
			NEWS_EXPIRY_DATE		= 768,
			/// <summary>
			/// This block starts at 768 (0x300) and runs to 772. The auction pair that follows
			/// starts at 800.
			/// </summary>
			NEWS_EXPIRY_TIME		= 769,
			NEWS_ALERT_TIME			= 770,
			NEWS_ALERT_TYPE			= 771,
			NEWS_ALERT_TEXT			= 772,

			// Auction Data (2)
			AUCTION_BID_SURPLUS		= 800,
			AUCTION_ASK_SURPLUS		= 801,

			// Symcache
			SYMCACHE_ID1			= 1280,
			/// <summary>
			/// This block starts at 1280 (0x500). The trade-history and common fields that follow
			/// carry on from 1283 up to 1309 with no gaps.
			/// </summary>
			SYMCACHE_ID2			= 1281,
			SYMCACHE_DELETED		= 1282,

			// RawHistory and /HIST_TRADES
			TRADES_START			= 1283,
			TRADES_END				= 1284,
			TRADES_RES_TYPE			= 1285,
			TRADES_RESOLUTION		= 1286,
			DAYS_BACK				= 1287,

			// Various common fields (10) (16)
			PING_TIME				= 1288,
			MAX_ITEMS				= 1289,
			OPTION_SEARCH			= 1290,
			USE_TAG					= 1291,
			FLAG_LIMIT_SYMS			= 1292,
			ACCOUNT					= 1293,
			NEWS_TOPIC				= 1294,
			NEWS_INDUSTRY			= 1295,
			NEWS_COUNTRY			= 1296,
			LANGUAGE				= 1297,
			ACCRUED_INTEREST		= 1298,
			START_TIME				= 1299,
			END_TIME				= 1300,
			START_EXPDATE			= 1301,
			END_EXPDATE				= 1302,
			NUM_DAYS				= 1303,
			SUBFEED					= 1304,
			NEWS_PRODUCT_CODE		= 1305,
			NEWS_MONEY_CODE			= 1306,
			NEWS_STATISTICS_CODE	= 1307,
			NEWS_GOVERNMENT_CODE	= 1308,
			NEWS_CONTRIBUTOR		= 1309,
			/// <summary>
			/// NEWS_AUTHOR is an alias. It has the same value, 1309, as NEWS_CONTRIBUTOR, so the
			/// two cannot be told apart once stored as a number.
			/// </summary>
			NEWS_AUTHOR				= NEWS_CONTRIBUTOR,

			// History RawHistory (55 + 21 +12)
			LAST_1W					= 1536,
			/// <summary>
			/// This block starts at 1536 (0x600) and runs without gaps from LAST_1W to LOW_SOY at
			/// 1570, 35 tags in all.
			/// </summary>
			LAST_1M					= 1537,
			LAST_3M					= 1538,
			LAST_6M					= 1539,
			LAST_1Y					= 1540,
			LAST_SOW				= 1541,
			LAST_SOM				= 1542,
			LAST_SOY				= 1543,
			LAST_TRADE_DATE			= 1544,
			LAST_TRADE				= 1545,
			HIGH_1W					= 1546,
			HIGH_1M					= 1547,
			HIGH_3M					= 1548,
			HIGH_6M					= 1549,
			HIGH_1Y					= 1550,
			LOW_1W					= 1551,
			LOW_1M					= 1552,
			LOW_3M					= 1553,
			LOW_6M					= 1554,
			LOW_1Y					= 1555,
			LAST_2Y					= 1556,
			LAST_3Y					= 1557,
			LAST_5Y					= 1558,
			HIGH_2Y					= 1559,
			HIGH_3Y					= 1560,
			HIGH_5Y					= 1561,
			LOW_2Y					= 1562,
			LOW_3Y					= 1563,
			LOW_5Y					= 1564,
			HIGH_SOW				= 1565,
			HIGH_SOM				= 1566,
			HIGH_SOY				= 1567,
			LOW_SOW					= 1568,
			LOW_SOM					= 1569,
			LOW_SOY					= 1570,

			// 71 more for adjusted history (and /RAW_HIST_MODE=7)
			LAST_1W_DIV			= 1571,
			/// <summary>
			/// Each _DIV tag equals its plain counterpart plus 35, so the two lists line up entry
			/// by entry. For example LAST_1W 1536 maps to LAST_1W_DIV 1571, and LOW_SOY 1570 maps
			/// to LOW_SOY_DIV 1605. Adding a tag to one list without the other breaks this offset.
			/// </summary>
			LAST_1M_DIV			= 1572,
			LAST_3M_DIV			= 1573,
			LAST_6M_DIV			= 1574,
			LAST_1Y_DIV			= 1575,
			LAST_SOW_DIV		= 1576,
			LAST_SOM_DIV		= 1577,
			LAST_SOY_DIV		= 1578,
			LAST_TRADE_DATE_DIV = 1579,
			LAST_TRADE_DIV		= 1580,
			HIGH_1W_DIV			= 1581,
			HIGH_1M_DIV			= 1582,
			HIGH_3M_DIV			= 1583,
			HIGH_6M_DIV			= 1584,
			HIGH_1Y_DIV			= 1585,
			LOW_1W_DIV			= 1586,
			LOW_1M_DIV			= 1587,
			LOW_3M_DIV			= 1588,
			LOW_6M_DIV			= 1589,
			LOW_1Y_DIV			= 1590,
			LAST_2Y_DIV			= 1591,
			LAST_3Y_DIV			= 1592,
			LAST_5Y_DIV			= 1593,
			HIGH_2Y_DIV			= 1594,
			HIGH_3Y_DIV			= 1595,
			HIGH_5Y_DIV			= 1596,
			LOW_2Y_DIV			= 1597,
			LOW_3Y_DIV			= 1598,
			LOW_5Y_DIV			= 1599,
			HIGH_SOW_DIV		= 1600,
			HIGH_SOM_DIV		= 1601,
			HIGH_SOY_DIV		= 1602,
			LOW_SOW_DIV			= 1603,
			LOW_SOM_DIV			= 1604,
			LOW_SOY_DIV			= 1605,

			// RawHistory (4)
			ACCHIST_CLIENT_SUPPORT	= 1615,
			/// <summary>
			/// After LOW_SOY_DIV at 1605, the values skip to 1615, leaving 1606 to 1614 unnamed.
			/// </summary>
			HIST_ADJUST_MODE		= 1616,
			HIST_FIELDS_MODE		= 1617,
			RAW_HIST_MODE			= 1618,


			// Insider (19)
			INSIDE_TYPE				= 1792,
			/// <summary>
			/// This block starts at 1792 (0x700) and runs without gaps to IMM_DATE_2 at 1809.
			/// </summary>
			INSIDE_ORG_NU			= 1793,
			INSIDE_INSIDER			= 1794,
			INSIDE_SHORTNAME		= 1795,
			INSIDE_POS1				= 1796,
			INSIDE_POS2				= 1797,
			INSIDE_POS3				= 1798,
			INSIDE_POS4				= 1799,
			INSIDE_POS5				= 1800,
			INSIDE_LINK_TO_NAME		= 1801,
			INSIDE_REASON			= 1802,
			INSIDE_COMMENT			= 1803,
			INSIDE_INSTR_TYPE		= 1804,
			TRADE_DATE				= 1805,
			BID_DMM					= 1806,
			BID_ZSPD				= 1807,
			IMM_DATE_1				= 1808,
			IMM_DATE_2				= 1809,

			// Generated items (33 from 4096 to 4128)
			CHANGE					= 4096,
			/// <summary>
			/// This block starts at 4096 (0x1000). From CHANGE to NU_ITEMS it counts up by one, so
			/// NU_ITEMS at 4128 equals 4096 plus the 32 tags before it.
			/// </summary>
			BID_CHANGE				= 4097,
			CHANGE_PST				= 4098,
			BID_CHANGE_PST			= 4099,
			NEWS_FLAG				= 4100,
			DATE_TIME				= 4101,
			BID_ARROW				= 4102,
			ASK_ARROW				= 4103,
			LAST_ARROW				= 4104,
			MARKETCAP				= 4105,
			THEORETICAL				= 4106,
			DELTA					= 4107,
			GAMMA					= 4108,
			THETA					= 4109,
			VEGA					= 4110,
			RHO						= 4111,
			ELAST					= 4112,
			BIDIMPVOL				= 4113,
			ASKIMPVOL				= 4114,
			LASTIMPVOL				= 4115,
			SHORTSYNTH				= 4116,
			LONGSYNTH				= 4117,
			VOLATILITY				= 4118,
			EXPIREDAYS				= 4119,
			EXPIREMONTH				= 4120,
			EXPIREDATE				= 4121,
			OPEN_CHANGE				= 4122,
			OPEN_PST_CHANGE			= 4123,
			COUNTRY_FLAG			= 4124,
			YIELD_CHANGE			= 4125,
			BID_YIELD_CHANGE		= 4126,
			BARRIER					= 4127,
			/// <summary>
			/// NU_ITEMS shares the value 4128 with ADJUST_TYPE below. A number 4128 read back
			/// cannot say which of the two was meant, and which name ToString returns is not
			/// specified.
			/// </summary>
			NU_ITEMS				= 4128,

			// Historic Adjustments (4)
			ADJUST_TYPE				= 4128,
			/// <summary>
			/// The adjustment tags start at 4128, reusing NU_ITEMS's value, and continue by one up
			/// to 4131. The later groups then run on without gaps to FILE_DATA at 4154.
			/// </summary>
			ADJUST_VALUE			= 4129,
			ADJUST_COMMENT			= 4130,
			ADJUST_DATE				= 4131,

			// Orderbook (8) generated
			IMPLIED_BID				= 4132,
			/// <summary>
			/// These tags follow ADJUST_DATE at 4131 directly, from 4132 to 4139.
			/// </summary>
			IMPLIED_ASK				= 4133,
			CALC_BEST_BID			= 4134,
			CALC_BEST_ASK			= 4135,
			IMPLIED_BID_SIZE		= 4136,
			IMPLIED_ASK_SIZE		= 4137,
			CALC_BEST_BID_SIZE		= 4138,
			CALC_BEST_ASK_SIZE		= 4139,

			// Futures Data (8)
			EXPIREMONTHYEAR			= 4140,
			/// <summary>
			/// The futures tags run from 4140 to 4146, seven values, although the heading counts
			/// eight.
			/// </summary>
			STRATEGY				= 4141,
			BUY_DEPOSIT				= 4142,
			SELL_DEPOSIT			= 4143,
			THEO_PRICE				= 4144,
			MARGIN_COVERED			= 4145,
			MARGIN_UNCOVERED		= 4146,

			// Orderbook (8) exchange
			ORDERBOOK_NOII_FLAG		= 4147,
			/// <summary>
			/// The exchange order book group starts at 4147 with ORDERBOOK_NOII_FLAG and ends at
			/// 4151.
			/// </summary>
			ORDERBOOK_NOII_BID		= 4148,
			ORDERBOOK_NOII_ASK		= 4149,
			ORDERBOOK_NOII_BID_SIZE	= 4150,
			ORDERBOOK_NOII_ASK_SIZE	= 4151,

			// Adjustment Data (2)
			ADJUST_NO_SYMBOL_CREATE	= 4152,

			// File transfer (2)
			FILENAME				= 4153,
			/// <summary>
			/// After FILE_DATA at 4154 the values jump to 8192, so 4155 to 8191 have no names.
			/// </summary>
			FILE_DATA				= 4154,

			// Static Data Fields (26)
			LIST					= 8192,
			/// <summary>
			/// This block starts at 8192 (0x2000) and holds static symbol fields. Two of the pairs
			/// below share a value: ALT_SECTOR with SECONDARY_SEGMENT, and SECTOR_NAME with
			/// PRIMARY_SEGMENT.
			/// </summary>
			STATIC_CODE				= 8193,
			COUNTRY					= 8194,
			SUBLIST					= 8195,
			GICS					= 8196,

			SECTOR					= 8197,
			ALT_SECTOR				= 8198,
			SECONDARY_SEGMENT		= 8198, // Note: Equivalent to ALT_SECTOR
			SECTOR_NAME				= 8199,
			PRIMARY_SEGMENT			= 8199, // Note: Equivalent to SECTOR_NAME
			EXCH_SYMBOL				= 8200,
			EXCH_USYMBOL			= 8201,
			LIST_ID					= 8202,
			LIST_NAME				= 8203,
			SUBLIST_NAME			= 8204,
			LOCAL_LIST_NAME			= 8205,
			LOCAL_SUBLIST_NAME		= 8206,
			SUBLIST_ID				= 8207,
			LISTSUBLIST_ID			= 8208,
			CS_MAJOR				= 8209,
			CS_MINOR				= 8210,
			CUSIP					= 8211,
			SEDOL					= 8212,
			SECTOR_ID				= 8213,
			CHAIN_NAME				= 8214,
			CHAIN_DESCR				= 8215,
			CONTRACT_SIZE			= 8216,
			DEFAULT_ECN				= 8217,
			CHAIN_LOCAL_DESCR		= 8218,
			CHAIN_FEED				= 8219,
			STRIKE_DECIMALS			= 8220,
			CHAIN_TYPE				= 8221,
			FRACTION_TYPE			= 8222,
				/// <summary>
				/// PRICE_DISPLAY is an alias for FRACTION_TYPE at 8222. 8225 is then skipped
				/// between NOT_FOR_DISPLAY at 8224 and UNDER_DESCR at 8226.
				/// </summary>
				PRICE_DISPLAY		= 8222,
			FEED_SORT_NU			= 8223,
			NOT_FOR_DISPLAY			= 8224,
			UNDER_DESCR				= 8226,
			SPLIT_ID				= 8227,
			MATURITY_DATE			= 8228,
			COMBO_FEED				= 8229,
			COMBO_TICKER			= 8230,
			COMBO_VOLUME			= 8231,
			COMBO_SEPARATOR			= 8232,
			SUBTYPE_DESCR			= 8233,
			TYPE_DESCR				= 8234,
			COMBO_DBNUMBER			= 8235,
			PROVIDER_ID				= 8236,
			COMSTOCK_SYMBOL			= 8237,
			ISSUE_DATE				= 8238,
			COUPONS_PER_YEAR		= 8239,
			FINANCING_LEVEL			= 8240,
			LEVERAGE				= 8241,
			STOP_LOSS				= 8242,
			MULTILEG_PRICING_MODEL	= 8243,
			PRIMARY_SEGMENT_DESCRIPTION	= 8244,
			MIC						= 8245,
			SECONDARY_SEGMENT_DESCRIPTION	= 8246,
			EXCH_INSTR_TYPE			= 8247,
			/// <summary>
			/// The values jump from 8247 to 8251 and then from 8251 to 8260, leaving 8248 to 8250
			/// and 8252 to 8259 unnamed.
			/// </summary>
			OPERATING_MIC			= 8251,
			LEG_VOLUME_TYPE			= 8260,
			LEG_PRICE_QUOTATION_FACTOR = 8261,
			CHAIN_NAME_TOTAL		= 8262,
			CHAIN_SEGMENT			= 8263,
			CHAIN_SYMBOL_FEED		= 8264,
			CHAIN_SYMBOL_TICKER		= 8265,
			USAGE_COUNTER			= 8266,
			USAGE_TIMER				= 8267,
			CHAIN_WEIGHT			= 8268,
			CHAIN_NUM_SHARES		= 8269,
			CHAIN_OLD_NUM_SHARES	= 8270,
			CHAIN_FX_RATE			= 8271,
			CHAIN_OLD_FX_RATE		= 8272,
			BROKER_NAME				= 8273,

			// Company static fields (11)
			COMPANY_DESCR			= 8448,
			/// <summary>
			/// The company block starts at 8448 (0x2100). The investor, fund, estimate, bond and
			/// watchlist groups that follow carry on from it without gaps up to 8497.
			/// </summary>
			REPORT_DATE				= 8449,
			CAPITAL					= 8450,
			SHORT_TERM_DEBT			= 8451,
			LONG_TERM_DEBT			= 8452,
			REVENUE					= 8453,
			EARNINGS				= 8454,

			// Investor static fields (8)
			FEED_INV_ID				= 8455,
			POSITION				= 8456,
			INV_FULLNAME			= 8457,
			NU_STOCKS				= 8458,
			PERCENTAGE				= 8459,
			PREV_NU_STOCKS			= 8460,
			ISSUER					= 8461,

			// Fund fields (5)
			FUND_BETA			= 8462,
			/// <summary>
			/// The fund group holds eight tags, from 8462 to 8469, although its heading says five.
			/// </summary>
			FUND_R2				= 8463,
			FUND_JENSENS_ALPHA	= 8464,
			FUND_SHARPES_RATIO	= 8465,
			FUND_TRACKING_ERROR	= 8466,
			FUND_TREYNOR		= 8467,
			FUND_TYPE			= 8468,
			ISSUER_FULL_NAME	= 8469,

			// Company estimate/reported fields (8)
			EPS_ESTIMATE	= 8470,
			EBIT_ESTIMATE	= 8471,

			// Bond static fields (19)
			AMORTIZATION_TYPE			= 8472,
			/// <summary>
			/// These bond tags run from 8472 to 8482, eleven values, continuing straight on from
			/// EBIT_ESTIMATE at 8471.
			/// </summary>
			ACTUAL_MATURITY_DATE	= 8473,
			INTEREST_DATE		= 8474,
			FIRST_COUPON_DATE			= 8475,
			FIRST_PAYMENT_DATE			= 8476,
			BASE_INDEX_VALUE		= 8477,
			INDEXATION_TYPE			= 8478,
			BOND_SECTOR		= 8479,
			DAY_COUNT_CONVENTION	= 8480,
			PAYMENTS_PER_YEAR		= 8481,
			USE_CLEAN_PRICE		= 8482,

			// Short term/Mid-term/Long term watchlist component
			EPS						= 8483,
			NET_SALES				= 8484,
			NET_SALES_ESTIMATE		= 8485,
			NET_PROFIT				= 8486,
			NET_PROFIT_ESTIMATE		= 8487,
			EBIT					= 8488,
			EBITDA					= 8489,
			EBITDA_ESTIMATE			= 8490,
			PE						= 8491,
			PE_ESTIMATE				= 8492,
			RSI14_GAIN				= 8493,
			RSI14_LOSS				= 8494,
			RSI14_PERIODS			= 8495,
			MULTIPACKET				= 8496,
			TENOR					= 8497,
			/// <summary>
			/// 8498 is skipped here. The three _DIV tags sit at 8499 to 8501, each two above its
			/// plain RSI14 counterpart at 8493 to 8495.
			/// </summary>
			RSI14_GAIN_DIV			= 8499,
			RSI14_LOSS_DIV			= 8500,
			RSI14_PERIODS_DIV		= 8501,
			CURR1					= 8502, // Currency 1 (as in “ EUR/USD”)
			CURR2					= 8503, // Currency 2 (as in “ EUR/USD”)

			/// <summary>
			/// RESPONSE_CODE stands alone at 8512, with 8504 to 8511 unnamed before it.
			/// </summary>
			RESPONSE_CODE			= 8512,

			// Estimates fields
			ESTIMATES_CURRENCY					= 8528,
			/// <summary>
			/// The estimate, contributor, recommendation, dividend and cash-flow tags run without
			/// gaps from 8528 to 8554. The next two tags carry on at 8555 and 8556.
			/// </summary>
			ESTIMATES_REPORTED_DATE				= 8529,
			START_DATE_ESTIMATE					= 8530,
			END_DATE_ESTIMATE					= 8531,
			START_DATE_REPORTED					= 8532,
			END_DATE_REPORTED					= 8533,
			EPS_ESTIMATE_CONTRIBUTORS			= 8534,
			NET_SALES_ESTIMATE_CONTRIBUTORS		= 8535,
			NET_PROFIT_ESTIMATE_CONTRIBUTORS	= 8536,
			EBIT_ESTIMATE_CONTRIBUTORS			= 8537,
			EBITDA_ESTIMATE_CONTRIBUTORS		= 8538,

			EPS_CONTRIBUTORS					= 8539,
			NET_SALES_CONTRIBUTORS				= 8540,
			NET_PROFIT_CONTRIBUTORS				= 8541,
			EBIT_CONTRIBUTORS					= 8542,
			EBITDA_CONTRIBUTORS					= 8543,
			
			RECOMMENDATION_BUY					= 8544,
			RECOMMENDATION_OVERWEIGHT			= 8545,
			RECOMMENDATION_HOLD					= 8546,
			RECOMMENDATION_UNDERWEIGHT			= 8547,
			RECOMMENDATION_SELL					= 8548,
			// End of estimates fields
			
			DIVIDEND_REPORTED					= 8549,
			DIVIDEND_ESTIMATE					= 8550,
			DIVIDEND_ESTIMATE_CONTRIBUTORS		= 8551,
			
			CASHFLOW_PER_SHARE					= 8552,
			CASHFLOW_PER_SHARE_ESTIMATE			= 8553,
			CASHFLOW_PER_SHARE_ESTIMATE_CONTRIBUTORS = 8554,
			// End of corporate information

			DLL_SEND_TICKCOUNT		= 8555,
			MINIMUM_ICEBERG_SIZE	= 8556,

			SHARIA_STATUS			= 8557,
			CHAIN_WITH_WEIGHTS		= 8558,

			// Bond static fields
			BOND_OPEN_CLOSE_NEW_ISSUES		= 8560,
			BOND_DRAW_DATE					= 8561,
			BOND_DRAWING_PRICE				= 8562,
			BOND_TYPE						= 8563,
			BOND_COUPON_TYPE				= 8564,
			BOND_OUTSTANDING_AMOUNT_FACE_VALUE = 8565,
			BOND_DIRECT_YIELD				= 8566,
			BOND_YIELD_BEFORE_TAX			= 8567,
			BOND_YIELD_AFTER_TAX_1			= 8568,
			BOND_YIELD_AFTER_TAX_2			= 8569,
			BOND_YIELD_ADJUSTMENT_FACTOR_BEFORE_TAX		= 8570,
			BOND_YIELD_ADJUSTMENT_FACTOR_AFTER_TAX_1	= 8571,
			BOND_YIELD_ADJUSTMENT_FACTOR_AFTER_TAX_2	= 8572,

			// Sector Classification
			ICB							= 8573,

			// PrimaryClassification
			PRIMARY_CLASSIFICATION		= 8574,

			// for use with /SEARCH_FREETEXT=
			SEARCH_FREETEXT				= 8575,

			// for use with /CALCULATED_HISTORY
			CALCULATED_HISTORY_TYPE		= 8576,
				/// <summary>
				/// The _MA and _EMA members are small values carried by CALCULATED_HISTORY_TYPE,
				/// not field tags. They share the numbers 1 and 2 with EOP and TYPE, so a Defs
				/// value of 1 prints under only one of those names.
				/// </summary>
				CALCULATED_HISTORY_TYPE_MA	= 1,
				CALCULATED_HISTORY_TYPE_EMA = 2,
			CALCULATED_HISTORY_PARAM	= 8577,
			CALCULATED_HISTORY_VALUE	= 8578,
			
			CONTROL_STATUS				= 8579,
				/// <summary>
				/// These are values of CONTROL_STATUS, not tags. 1, 2 and 3 are the same numbers as
				/// EOP, TYPE and TEMPLATE, so comparing a read status against them works, but the
				/// name ToString shows for such a value is not specified.
				/// </summary>
				CONTROL_STATUS_OPEN		= 1,
				CONTROL_STATUS_LOCKED	= 2,
				CONTROL_STATUS_HIDDEN	= 3,
			
			USER_RESTRICTION			= 8580,
				/// <summary>
				/// These are values of USER_RESTRICTION, not tags. They reuse 1 to 3 in the same
				/// way as the CONTROL_STATUS values above.
				/// </summary>
				USER_RESTRICTION_FREE	 = 1,
				USER_RESTRICTION_LANTETIX = 2,
				USER_RESTRICTION_WINDOWS = 3,

			CHAIN_HIERARCHY				= 8581,

			// for Macroeconomic calendar
			MARKET_CALENDAR_PREVIOUS	= 8582,
			MARKET_CALENDAR_EXPECTED	= 8583,
			MARKET_CALENDAR_ANNOUNCED	= 8584,

			NAV							= 8585,
			OPTION_ADJUSTED_BASIS_POINT_VALUE = 8586,
			SWAP_OPTION_ADJUSTED_SPREAD = 8587,
			GOVERNMENT_BOND_BENCHMARK_OPTION_ADJUSTED_SPREAD = 8588,
			OPTION_ADJUSTED_CONVEXITY	= 8589,
			EMPIRICAL_BASIS_POINT_VALUE	= 8590,

			SEARCH_ITEM_TYPE			= 8591,
			EXPIRY_TYPE					= 8592,
			OFFICIAL_CLOSE				= 8593,
			OFFICIAL_CLOSE_DATE			= 8594,
			
			COMPANY_ID					= 8608,
			COMPANY_URL					= 8609,
			PEER_FEED					= 8610,
			PEER_TICKER					= 8611,
			COMPANY_NAME				= 8612,
			COMPANY_SOURCE				= 8613,
			COMPANY_BETA_1Y				= 8614,
			COMPANY_INDEX_TICKER		= 8615,
			COMPANY_INDEX_FEED			= 8616,
			COMPANY_ENTERPRISE_VALUE	= 8617,
			COMPANY_ENTERPRISE_CURRENCY	= 8618,
			COMPANY_JALTAREL_SECTOR_CODE = 8619,
			// 8619 taken by COMPANY_JALTAREL_SECTOR_CODE
			LANTETIX_COMPANY_ID			= 8655,

			/// <summary>
			/// The values are out of numeric order here: 8624 lies below the 8655 declared just
			/// above it, and the next member's 775 falls between the news expiry block and the
			/// auction block. Only the explicit numbers matter, and Enum.GetValues returns members
			/// sorted by value, not by declaration.
			/// </summary>
			BLOOMBERG_TICKER			= 8624,
			GALSATO_KEY						= 775,
			
			/// <summary>
			/// This group starts at 8704 and runs by one up to INDEX_DESCRIPTION at 8712. The next
			/// group starts at 8720.
			/// </summary>
			ENABLE_DELETED_SYMBOLS		= 8704,
			NEWS_END					= 8705,
			BS_INCLUDE_HISTORY			= 8706,
			NEWS_STREAMING_ID			= 8707,
			DELAY_DISPLAY				= 8708,
			JALTAREL_GPRV			= 8709,
			JALTAREL_MAINVIEW		= 8710,
			JALTAREL_FACTSHEET		= 8711,
			INDEX_DESCRIPTION			= 8712,

			CLEARING_VENUE				= 8720,
			CURRENT_COUPON_RATE			= 8721,
			BOND_COUPON_INFORMATION		= 8722,
			BOND_FACE_VALUE				= 8723,
			BOND_TRUSTEE_COMPANY		= 8724,
			BOND_PAYING_COMPANY			= 8725,
			BOND_ISSUE_TYPE				= 8726,
			BOND_DIRTY_PRICE			= 8727,

			// Shortpool trade monitoring
			TRD_SHORTPOOL__RESERVED_BEGIN		= 16384,
			/// <summary>
			/// This block starts at 16384 (0x4000). The two __RESERVED markers bound it, 16384 to
			/// 16431, and are not fields themselves. A range test has to compare against both
			/// markers, and only three slots inside the range have names.
			/// </summary>
			TRD_SHORTPOOL_INITIAL				= 16385,
			TRD_SHORTPOOL_RESERVED				= 16386,
			TRD_SHORTPOOL_AVAILABLE				= 16387,
			TRD_SHORTPOOL__RESERVED_END			= 16431,

			// Experimental Trade monitoring and equity options are from track ALP (Account List Port)
			TRD_MONITOR__RESERVED_BEGIN			= 16432,
			/// <summary>
			/// TRD_MONITOR__RESERVED_BEGIN at 16432 sits right after the shortpool end marker at
			/// 16431. This range runs to 16543, and its named fields take 16433 to 16454.
			/// </summary>
			TRD_MONITOR_TRADING_POWER			= 16433,
			TRD_MONITOR_OVERNIGHT_TRADING_POWER	= 16434,
			TRD_MONITOR_TOTAL_CASH				= 16435,
			TRD_MONITOR_COLLATERAL				= 16436,
			TRD_MONITOR_TOTAL_MARGIN			= 16437,
			TRD_MONITOR_MARGIN					= 16438,
			TRD_MONITOR_AVAILABLE_COLLATERAL	= 16439,
			TRD_MONITOR_AVAILABLE_MARGIN		= 16440,
			TRD_MONITOR_INTRADAY_CREDIT			= 16441,
			TRD_MONITOR_PORTFOLIO_STATE			= 16442,
			TRD_MONITOR_PORTFOLIO_STATE_TEXT	= 16443,
			TRD_MONITOR_CURRENT_MARGIN_LEVEL	= 16444,
			TRD_MONITOR_BOUGHT_TODAY			= 16445,
			TRD_MONITOR_SOLD_TODAY				= 16446,
			TRD_MONITOR_OPEN_BUYS				= 16447,
			TRD_MONITOR_OPEN_SELLS				= 16448,
			TRD_MONITOR_CURRENT_RESERVED_MARGIN	= 16449,
			TRD_MONITOR_PENDING_RESERVED_MARGIN	= 16450,
			TRD_MONITOR_CURRENT_INITIAL_MARGIN	= 16451,
			TRD_MONITOR_PENDING_INITIAL_MARGIN	= 16452,
			TRD_MONITOR_CURRENT_MARKET_VALUE	= 16453,
			TRD_MONITOR_CURRENT_PORTFOLIO_VALUE	= 16454,
			TRD_MONITOR__RESERVED_END			= 16543,

			/// <summary>
			/// Defs.DB_QUERY is 16544, while Request.DB_QUERY is 66. The same name means different
			/// numbers in the two enums, so it must always be qualified with the enum type.
			/// </summary>
			DB_QUERY					= 16544,
			DB_VALUE_1					= 16545,
			DB_VALUE_2					= 16546,
			DB_VALUE_3					= 16547,
			DB_VALUE_4					= 16548,
			DB_VALUE_5					= 16549,
			DB_VALUE_6					= 16550,
			DB_VALUE_7					= 16551,
			DB_VALUE_8					= 16552,
			DB_VALUE_9					= 16553,

				// 20,000 range start
			SETUP_MAX_DECIMALS  		= 20480,
			/// <summary>
			/// This block starts at 20480 (0x5000) and counts up by one, ending with SPOOL_FEED at
			/// 20491.
			/// </summary>
			SETUP_TRADE_ID_TYPE 		= 20481,
			SETUP_ORDER_ID_TYPE 		= 20482,
			SETUP_ORDER_ID_TYPE_CONVERT_INT64 = 20483,
			SETUP_CHECK_TRADE_ID		= 20484,
			CHECKPOINT_PHASE1			= 20485,
			CHECKPOINT_PHASE2			= 20486,
			CHECKPOINT_PHASE3			= 20487,
			SETUP_TIMEZONE				= 20488,
			SPOOL_SOURCE_PROCESS		= 20489,
			SPOOL_SOURCE_MACHINE		= 20490,
			SPOOL_FEED					= 20491,

			// Trade Types
			IDS_TRADES_RES_TICK_BY_TICK	= 0x00000001,  // Tick by tick
			/// <summary>
			/// The IDS_TRADES_RES values 1 to 5 are resolution codes, not field tags. Apart from 4,
			/// each shares its number with one of EOP, TYPE, TEMPLATE or SYMBOL.
			/// </summary>
			IDS_TRADES_RES_MINUTES		= 0x00000002,  // Minute history
			IDS_TRADES_RES_HOURS		= 0x00000003,  // End of day history (not used)
			IDS_TRADES_RES_ACC_PRICE	= 0x00000004,  // Accumulated histogram
			IDS_TRADES_RES_PRICE_VOLUME = 0x00000005   // Intraday histogram showing accumulated trades over price

		}

		// Defintion for used symbols... 
		public enum IDS_CRUD {
			/// <summary>
			/// IDS_CRUD values all fit in one byte, from 0x43 to 0x55.
			/// </summary>
			STATIC_INSERT	= 0x0049,
			STATIC_DELETE	= 0x0044,
			STATIC_UPDATE	= 0x0055,
			STATIC_SYMBOL	= 0x0053,
			/// <summary>
			/// STATIC_UNKNOWN has the same value, 0x0055, as STATIC_UPDATE. A received 0x0055
			/// matches both names, and which one ToString or a switch case reports cannot be
			/// decided from the value.
			/// </summary>
			STATIC_UNKNOWN	= 0x0055,
			STATIC_CHANGE	= 0x0043
		}

		// Trade types... 
		public enum IDS_Type {
			/// <summary>
			/// IDS_Type values run without gaps from 1 to 19. Any other number cast to this enum,
			/// such as 0 or 20, is a valid int but has no name, so Enum.IsDefined tells the two
			/// cases apart.
			/// </summary>
			TYPE_TRADES				= 1,
			TYPE_STATIC				= 2,
			TYPE_NEWS_TEXT			= 3,
			TYPE_HISTORIC			= 4,
			TYPE_INSIDER			= 5,
			TYPE_CACHESERVER		= 6,
			TYPE_RANKING			= 7,
			TYPE_SPLIT				= 8,
			TYPE_RANK_INC			= 9,
			TYPE_RANK_DEC			= 10,
			TYPE_RANK_TURNOVER		= 11,
			TYPE_TRADES_DEFERRED	= 12,
			TYPE_FEED_PING			= 13,
			TYPE_STATS_NEWS			= 14,
			TYPE_STATS_FEED			= 15,
			TYPE_STATS_SYMBOL		= 16,
			TYPE_HISTORIC_PV		= 17,
			TYPE_STATIC_BROKER		= 18,
			TYPE_FX_MODIFIER		= 19
		}

		/// <summary>
		/// Request values start at 5, not at 0 or 1, and count up by one to 70 except where noted
		/// below.
		/// </summary>
		public enum Request {
			FEEDS					= 5,
			SYMBOLS					= 6,
			TRADES					= 7,
			HEADLINES				= 8,
			STORY					= 9,
			SYMBOL_DATA				= 10,
			SYMBOL_FEED				= 11,
			SYMBOL_HIST				= 12,
			SYMBOL_FUND				= 13,
			BROKERS					= 14,
			BROKER_STAT				= 15,
			BROKER_SYM_STAT			= 16,
			SYMBOL_CACHE			= 26,
				/// <summary>
				/// MASTER_INFO is an alias with the same value, 26, as SYMBOL_CACHE.
				/// </summary>
				MASTER_INFO				= 26,
			INTRADAY				= 27,
			SYM_BROKER_STAT			= 28,
			SYMBOL_VOLATIL			= 29,
			LIST_CACHE				= 30,
			ACC_HISTORY				= 31,
			RANKING					= 32,
			FIND_SYMBOL				= 33,
			FIND_BROKER				= 34,
			FIND_TRADE_TYPE			= 35,
			INSIDER_HOLDINGS		= 36,
			INSIDER_TRADES			= 37,
			CHAIN_LIST				= 38,
			CHAIN_CONTENT			= 39,
			FEED_DATE				= 40,
				INDEX_GENERATOR			= 41,
			YEST_DATA				= 42,
			EXCH_MSGS				= 43,
			TOP_20_COMP				= 44,
			TOP_20_INV				= 45,
			TOP_20_ALL_INV			= 46,
			NEWS_CODES				= 47,
			HIST_DB					= 48,
			TICK_SIZE				= 49,
			VWAP					= 50,
			HIST_DB_STATUS			= 51,
			ISSUERS					= 52,
			RAW_HISTORY				= 53,
			NEWSCONTRIB				= 54,
			HIST_ADJUSTMENTS		= 55,
			TOP_TRADED				= 56,
			HIST_TRADES_DB			= 57,
			HIST_TRADES_DB_STATUS	= 58,
			USAGE					= 59,
			ROLLING_CONTRACTS		= 60,
			SYMBOLS_VIA_ISIN		= 61,
			NEWS_SYMBOL_DATES		= 62,
			CALCULATED_HISTORY		= 63,
			HT_COMPL_STATUS			= 64,
			GET_FILE				= 65,
			DB_QUERY				= 66,
			CONSOLIDATED_SYMBOLS	= 67,
			CONSOLIDATED_HISTORY	= 68,
			COMPANY_DATA			= 69,
			COMPANY_SYMBOLS			= 70,
			/// <summary>
			/// After COMPANY_SYMBOLS at 70 the values jump to 108 and 109, so 71 to 107 have no
			/// name.
			/// </summary>
			REQ_GALSATO_TO_LANTETIX		= 108,
			REQ_LANTETIX_TO_GALSATO		= 109,
			/// <summary>
			/// CACHE_DELETE is 0x1005, which is 4101. That is the same number as Defs.DATE_TIME, so
			/// a bare int does not show which enum it came from; only the enum type does.
			/// </summary>
			CACHE_DELETE			= 0x1005
		}
	}
}
