using System;
using System.Drawing;
using System.Drawing.Imaging;
using Lantetix.Excel.Common.Properties;
using System.IO;
using log4net;
using System.Reflection;
using System.Windows.Media.Imaging;

namespace Lantetix.Excel.Common.Utils
{
    public static class BitmapExtension
    {
        public static BitmapImage ToBitmapImage(this Image image)
        {
            try
            {
                if (image == null) return null;

                MemoryStream ms = new MemoryStream();

                BitmapImage bmpImage = new BitmapImage();

                image.Save(ms, ImageFormat.Png);
                ms.Position = 0;

                bmpImage.BeginInit();
                bmpImage.StreamSource = ms;
                bmpImage.EndInit();
                bmpImage.Freeze();
                return bmpImage;
            }
            catch (Exception)
            {
                return null;
            }
        }

        private static FileStream GetFileStream(string path)
        {
            try
            {
                return new FileStream(path, FileMode.Open,
                       FileAccess.Read);
            }
            catch (Exception)
            {
                return null;
            }
        }

        private static Image getImage(string path)
        {
            try
            {

                using (FileStream stream = GetFileStream(path))
                using (Image img = Image.FromStream(stream))
                {
                    return new Bitmap(img);
                }
            }
            catch (Exception)
            {
                return null;
            }
        }



        public static Image getResourcesImage(string name)
        {
            try
            {
                object obj = Resources.ResourceManager.GetObject(name);
                if (obj == null)
                    obj = Resources.ResourceManager.GetObject("Addin_icon");

                return (Image)obj;
            }
            catch (Exception)
            {
                Log.Error("getResourcesImage -> File not found : " + name);
            }
            return null;
        }

        public static Icon getResourcesIcon(string name)
        {
            try
            {
                return (Icon)Resources.ResourceManager.GetObject(name);
            }
            catch (Exception)
            {
                Log.Error("getResourcesImage -> File not found : " + name);
            }
            return null;
        }


        public static string getResourcesFile(string name)
        {
            try
            {
                return (string)Resources.ResourceManager.GetString(name);
            }
            catch (Exception ex)
            {
                Log.Error("getResourcesFile", ex);
            }
            return null;
        }

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
