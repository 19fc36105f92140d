/*
 * Formats a JSON leaf value for display: strings are wrapped in double quotes and JSON null
 * becomes the text "Null". Every other token type, and any input that is not a JValue, is returned
 * as is.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using Newtonsoft.Json.Linq;

namespace MiriNia.AuditViewer.ValueConverters
{
    public sealed class JValueConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is JValue jvalue)
            {
                switch (jvalue.Type)
                {
                    case JTokenType.String:
                        // Example: a string token holding abc is shown as "abc", with the quotes,
                        // so it reads apart from numbers and booleans.
                        return "\"" + jvalue.Value + "\"";
                    case JTokenType.Null:
                        return "Null";
                }
            }

            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException(GetType().Name + " can only be used for one way conversion.");
        }

        #endregion
    }
}
