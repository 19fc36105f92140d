/*
 * Gives a brush for a JSON leaf value by its token type and the ViewController.IsDarkTheme flag.
 * It uses the same scheme as the property converter, keyed on the JValue itself rather than on a
 * property's value. Inputs that are not a JValue, and unlisted token types, are returned
 * unchanged.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using MiriNia.View;
using Newtonsoft.Json.Linq;

namespace MiriNia.AuditViewer.ValueConverters
{
    public sealed class JValueTypeToColorConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is JValue jvalue)
            {
                string color;
                switch (jvalue.Type)
                {
                    case JTokenType.String:
                        // The light colors here are six-digit hex with no alpha part, which
                        // BrushConverter parses as fully opaque. They match the eight-digit values
                        // in the property converter.
                        color = ViewController.IsDarkTheme ? "#FFACFF5E" : "#4E9A06";
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Integer:
                    case JTokenType.Float:
                        color = ViewController.IsDarkTheme ? "#FFFFACF6" : "#AD7FA8";
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Boolean:
                        color = ViewController.IsDarkTheme ? "#FFFFD000" : "#C4A000";
                        return new BrushConverter().ConvertFrom(color);
                    case JTokenType.Null:
                        // The null case mixes a parsed dark brush with a named light color, and
                        // the cast gives both arms one type.
                        var brush = ViewController.IsDarkTheme ? (SolidColorBrush)new BrushConverter().ConvertFrom("#FFFF936C") : new SolidColorBrush(Colors.OrangeRed);
                        return brush;
                }
            }

            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Conversion is one way only.
            throw new NotSupportedException(GetType().Name + " can only be used for one way conversion.");
        }

        #endregion
    }
}
