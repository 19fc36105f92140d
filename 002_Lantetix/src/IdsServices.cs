/*
 * Declares the ServiceType enumeration inside an IdsServices class that has no other members.
 */
namespace Lantetix
{
	public class IdsServices
	{
		public IdsServices()
		{
		}

		/// <summary>
		/// No member has an explicit value, so each takes its position from zero (REALTIME 0,
		/// DELAYED 1, HISTORICAL 2), and inserting or reordering members shifts every later number.
		/// </summary>
		public enum ServiceType
		{
			REALTIME,
			DELAYED,
			HISTORICAL,
			CHAT,
			ORDER_ENTRY,
			INTERNAL,
			MNGMT,
			FILE,
			SPOOL,
			FUNDAMENTALS,
			SYMBOLS,
			SPOOLDIST,
			LOGGER,
			NEWSCONTRIB,
			FILESERVER,
			FS_UPLOADER,
			CHAINS,
			OE_MNGMT,
			OWN_ORDERS,
			AUX_DATA,
			CAMA,
			INDEX_WEIGHT,
			OE_MONITORING,
			ORDER_MONITOR,
			IM,
			FX_TRADING,
			FREETEXT_SEARCH,
			CALC,
			CONSOLIDATED,
			COMUNICATIONS_DIRECTORY,
			REMOTE_CONTROL,
			ALERT,
			HISTORICAL_EXTRA,
			SYMBOLS_EXTRA,
			MOTION_DETECTION,
			REMOTE_CONTROL_MASTER,
			FEEDBACK,
			REALTIME_NEWS,
			PORTFOLIO_TRACKER,
			PRICE_CONTRIBUTION
		}
	}
}
