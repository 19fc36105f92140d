using ExcelDna.Integration;
using MiriNia.Model;

namespace MiriNia
{
    /// <summary>
    /// The macros that Excel runs by name: the engine's GetNewCsv once it has written a report's
    /// answer, and the REFRESH and EDIT buttons that HandlerBase.AddButton puts on reports.
    /// </summary>
    public static class EfFullCommand
    {
        public static void XL_MenuConnect()
        {
            XmlCreator.CommandXml("ShowLogin");
        }

        [ExcelCommand]
        public static void GetNewCsv()
        {
            HandlerBase.GetNewCsv();
        }

        [ExcelCommand]
        public static void XL_UPDATETS()
        {
            XmlCreator.RefreshTS(ExternalMacro.GetRangeCaller(TypeRequest.TS21));
        }

        [ExcelCommand]
        public static void XL_EditSettingsNewTS()
        {
            XmlCreator.EditTS(ExternalMacro.GetRangeCaller(TypeRequest.TS21));
        }

        [ExcelCommand]
        public static void RefreshActiveQR()
        {
            XmlCreator.RefreshQR(ExternalMacro.GetRangeCaller(TypeRequest.QR21));
        }

        [ExcelCommand]
        public static void XL_EditSettingsNewQR()
        {
            XmlCreator.EditQR(ExternalMacro.GetRangeCaller(TypeRequest.QR21));
        }
    }
}
