/*
 * Lets a binding call a parameterless method on the bound object, named by the converter
 * parameter, through reflection, and returns the children of the first token in that method's
 * result. A null value or parameter, or no such method, gives null, and an empty result makes
 * First throw. It converts one way only.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Data;
using Newtonsoft.Json.Linq;

namespace MiriNia.AuditViewer.ValueConverters
{
    class ComplexPropertyMethodToValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string parameterString = parameter as string;
            if (value == null || parameterString == null)
                return null;

            MethodInfo verb = value.GetType().GetMethod(parameterString, new Type[0]);
            if (verb == null)
                return null;

            return ((IEnumerable<JToken>)verb.Invoke(value, new object[0]))
                       .First()
                       .Children();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException(this.GetType().Name + " can only be used for one way conversion.");
        }
    }
}
