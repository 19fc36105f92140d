namespace Lantetix.Excel.Common.Utils
{
    public class ScreenResolution
    {
        public int Width { get; set; }
        public int Height { get; set; }
    }


}
