namespace Lantetix.Excel.Common.Utils
{
    using System;
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Forms;
    using System.Reflection;
    using log4net;
    using System.Windows.Interop;
    using System.Windows.Media;
    using System.Drawing;
    using Point = System.Drawing.Point;

    public class WpfScreen
    {
        private readonly Screen screen;

        public static IEnumerable<WpfScreen> AllScreens()
        {
            foreach (Screen screen in System.Windows.Forms.Screen.AllScreens)
            {
                yield return new WpfScreen(screen);
            }
        }

        public static WpfScreen GetScreenFrom(Window window)
        {
            var windowInteropHelper = new WindowInteropHelper(window);
            Screen screen = System.Windows.Forms.Screen.FromHandle(windowInteropHelper.Handle);
            var wpfScreen = new WpfScreen(screen);
            return wpfScreen;
        }

        public static WpfScreen GetScreenFrom(Point point)
        {
            System.Drawing.Point drawingPoint = new System.Drawing.Point(point.X, point.Y);
            Screen screen = System.Windows.Forms.Screen.FromPoint(drawingPoint);
            var wpfScreen = new WpfScreen(screen);

            return wpfScreen;
        }

        public static WpfScreen Primary
        {
            get { return new WpfScreen(System.Windows.Forms.Screen.PrimaryScreen); }
        }

        internal WpfScreen(System.Windows.Forms.Screen screen)
        {
            this.screen = screen;
        }

        public System.Windows.Rect DeviceBounds
        {
            get { return this.GetRect(this.screen.Bounds); }
        }

        public System.Windows.Rect WorkingArea
        {
            get { return this.GetRect(this.screen.WorkingArea); }
        }

        private System.Windows.Rect GetRect(System.Drawing.Rectangle value)
        {
            // should x, y, width, height be device-independent-pixels ? 
            // we are that we are using here are really device-pixels
            return new System.Windows.Rect
            {
                X = value.X,
                Y = value.Y,
                Width = value.Width,
                Height = value.Height
            };
        }

        public bool IsPrimary
        {
            get { return this.screen.Primary; }
        }

        public string DeviceName
        {
            get { return this.screen.DeviceName; }
        }

        public static Point GetMousePositionWindowsForms()
        {
            var point = System.Windows.Forms.Control.MousePosition;
            return new Point(point.X, point.Y);
        }


        public static ScreenResolution GetScreenResolution()
        {
            var point = System.Windows.Forms.Control.MousePosition;
            if (point.IsEmpty)
                return null;

            ScreenResolution screenResolution = null;

            Screen screen = GetScreenFromName(point);
            if (screen == null)
            {
                // log this for debug purposes
                Log.Warn("It was not possible to retreive the screen resolution");
            }
            else 
            {
                screenResolution = new ScreenResolution();
                screenResolution.Width = screen.Bounds.Width;
                screenResolution.Height = screen.Bounds.Height;
            }
            return screenResolution;
        }

        public static Screen GetScreenFromName(Point point)
        {
            var name = WpfScreen.GetScreenFrom(point).DeviceName;
            // search for the actual Screen object using the name I found
            foreach (var actualScreen in Screen.AllScreens)
            {
                if (actualScreen.DeviceName.Equals(name))
                    return actualScreen;
            }
            return null;
        }

        public static ScreenResolution GetNativePrimaryScreenSize(Window window)
        {

            Matrix matrix = PresentationSource.FromVisual(window).CompositionTarget.TransformToDevice;
            var widthFactor = matrix.M11;
            var heightFactor = matrix.M22;
            var dpiXFactor = matrix.OffsetX;
            var dpiZFactor = matrix.OffsetY;



            ScreenResolution currentScreenResolution = GetScreenResolution();

            double height = currentScreenResolution.Height;
            double width = currentScreenResolution.Width;


            if (widthFactor > 1 && heightFactor > 1)
            {
                height = currentScreenResolution.Height / heightFactor;
                width = currentScreenResolution.Width / widthFactor;
            }

            return new ScreenResolution()
            {
                Width = Convert.ToInt32(width),
                Height = Convert.ToInt32(height)
            };
        }
        
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

    }
}
