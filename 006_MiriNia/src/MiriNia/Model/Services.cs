using static Lantetix.Excel.Functions.Constants;

namespace MiriNia.Model
{
    // The numbers in Field.Services are Constants.ServiceType numbers. The enums below name some of
    // them as their callers do.

    /// <summary>
    /// Services grouped by the route that serves them (ServerService.GetURLFromField). The names
    /// are not ServiceType's; each takes the number of the ServiceType data its route serves.
    /// </summary>
    public enum proxyApi
    {
        // /timeserie/company/ or /timeserie/index/
        promptdata = (int)ServiceType.QUOTES,
        historical_data = (int)ServiceType.MARKETCAP,
        historical_data_by_security = (int)ServiceType.INDEX_QUOTES,
        orderbook = (int)ServiceType.TS_OUTSTANDING_SHARES,
        lastprice = (int)ServiceType.TS_TARGETPRICE,
        options_derivatives = (int)ServiceType.TS_DIVIDEND,
        consensus_holding = (int)ServiceType.TS_CONSENSUSRECO,
        // /company/esg
        esg_data_by_company = (int)ServiceType.ESGDATA,
        // /company/info/ or /index/info/
        metadata = (int)ServiceType.COMPANY_META,
        company_information = (int)ServiceType.COMPANY_INFO,
        isin_corporate_action = (int)ServiceType.INDEX_META,
        // /lantetix/timeserie/
        lantetix_historical_data_refinitiv_identifier = (int)ServiceType.LANTETIX_TS,
        // /calculator/
        calculator_pricer = (int)ServiceType.CALCULATOR,
        calculator_yield = (int)ServiceType.CALCULATION_ITEM,
        calculator_new = (int)ServiceType.TS_CALCULATOR,
        // /company/as-reported/ (INFGETTABLE)
        evolution_as_reported_data = (int)ServiceType.ESTIMATES_ASREPORTED,
        // /company/details/
        corporate_group_members_details = (int)ServiceType.SHAREHOLDERS,
        lantetix_fundamental_data_info = (int)ServiceType.OFFICERS,
        evolution_details = (int)ServiceType.UPCOMINGEVENTS
    }

    /// <summary>
    /// DataService fields are company information (the panel's isCompInfo), which needs no period.
    /// </summary>
    public enum LantetixService
    {
        DataService = (int)ServiceType.COMPANY_INFO
    }

    public static class Service
    {
        /// <summary>
        /// Volatility and beta take different default durations, and the consensus time series
        /// default to TODAY.
        /// </summary>
        public enum SERVICECode
        {
            BETA70column = (int)ServiceType.VOLATILITY,
            BETALOCALCUR = (int)ServiceType.BETA,
            CONSEST = (int)ServiceType.TS_TARGETPRICE,
            CONSRECO = (int)ServiceType.TS_CONSENSUSRECO
        }
    }

    /// <summary>
    /// A beta or volatility field that also serves index quotes has no compared instrument.
    /// </summary>
    public enum FieldCategories
    {
        INDEX = (int)ServiceType.INDEX_QUOTES,
        BETA = (int)ServiceType.BETA
    }
}
