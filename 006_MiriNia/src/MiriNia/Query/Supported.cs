using static Lantetix.Excel.Functions.Constants;

namespace MiriNia.Query
{
    /// <summary>
    /// Kinds of object in the INFGETHIST and INFGETTABLE answers, matched against their "entity"
    /// number, which is a Constants.EntityType number. A history answer holds the range kinds.
    /// </summary>
    public enum Supported
    {
        Error = (int)EntityType.ERROR_ITEM,
        TimePoint = (int)EntityType.TIME_POINT_RANGE,
        Dividends = (int)EntityType.DIVIDEND,
        TargetPrice = (int)EntityType.TARGET_PRICE_RANGE,
        ConsensusReco = (int)EntityType.CONSENSUS_RECO_RANGE,
        CompanyDetails = (int)EntityType.DETAILS_ITEM,
        TableMatrix = (int)EntityType.TABLE_MATRIX_RESPONSE,
        NumericWithDate = (int)EntityType.ESTIMATES_AS_REPORTED,

        // Price bars, which EntityType does not list, take the numbers after its last kind.
        OHLC = 34,
        OHLCV = 35,
        OHLC_EP = 36
    }
}
