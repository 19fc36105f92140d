/*
 * Maps a JSON property to a brush for WPF binding, choosing by the JSON type of the property's
 * value and by the shared ViewController.IsDarkTheme flag. Each case has one brush for the dark
 * theme and one for the light theme. Integers and floats share a case. Any other value type, or an
 * input that is not a JProperty, is passed back unchanged, so the binding falls back to its own
 * handling.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using MiriNia.View;
using Newtonsoft.Json.Linq;

namespace MiriNia.AuditViewer.ValueConverters
{
    public sealed class JPropertyTypeToColorConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is JProperty jproperty)
            {
                string color;
                switch (jproperty.Value.Type)
                {
                    case JTokenType.String:
                        color = ViewController.IsDarkTheme ? "#FFACFF5E" : "#FF4E9A06";
                        // A new BrushConverter parses the ARGB hex string on every call, so the
                        // brush follows the theme flag at the moment of binding.
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Integer:
                    case JTokenType.Float:
                        color = ViewController.IsDarkTheme ? "#FFFFACF6" : "#FFAD7FA8";
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Boolean:
                        color = ViewController.IsDarkTheme ? "#FFFFD000" : "#FFC4A000";
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Null:
                        // The dark branch is cast to SolidColorBrush so both arms of the
                        // conditional share one type; the light branch uses the named OrangeRed
                        // color instead of a hex string.
                        var brush = ViewController.IsDarkTheme ? (SolidColorBrush)new BrushConverter().ConvertFrom("#FFFF936C") : new SolidColorBrush(Colors.OrangeRed);
                        return brush;
                }
            }

            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Binding back from a brush to JSON is not possible, so a TwoWay binding fails here.
            throw new NotSupportedException(GetType().Name + " can only be used for one way conversion.");
        }

        #endregion
    }
}
