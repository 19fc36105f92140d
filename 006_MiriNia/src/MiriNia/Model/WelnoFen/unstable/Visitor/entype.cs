using static Lantetix.Excel.Functions.Constants;

namespace MiriNia.Model.WelnoFen.unstable.Visitor
{
    /// <summary>
    /// Kinds of detail row, matched against their "entity" number, which is a
    /// Constants.EntityType number.
    /// </summary>
    public enum entype
    {
        ETOPSHAREHOLDER = (int)EntityType.SHAREHOLDER_ITEM,
        EMANAGER = (int)EntityType.OFFICER_ITEM,
        EESTIMATEDETAILS = (int)EntityType.ESTIMATES_AS_REPORTED,
        EEVENT = (int)EntityType.UPCOMING_EVENT
    }
}
