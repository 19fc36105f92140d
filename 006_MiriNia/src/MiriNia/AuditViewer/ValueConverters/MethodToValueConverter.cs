/*
 * Calls a method on the bound object and returns its result. The method is named by the binding's
 * ConverterParameter and must be public and take no arguments. A null value, a parameter that is
 * not a string, or no such method all yield null.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Windows.Data;

namespace MiriNia.AuditViewer.ValueConverters
{
    public sealed class MethodToValueConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var methodName = parameter as string;
            
            if (value == null || methodName == null)
                return null;

            // Type.EmptyTypes limits the lookup to the overload without parameters; overloads with
            // arguments are never chosen.
            var methodInfo = value.GetType().GetMethod(methodName, Type.EmptyTypes);
            
            if (methodInfo == null)
                return null;

            // A void method gives null through Invoke.
            return methodInfo.Invoke(value, new object[] {});
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException(GetType().Name + " can only be used for one way conversion.");
        }

        #endregion
    }
}
