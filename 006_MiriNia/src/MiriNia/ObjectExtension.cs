using System;
using Newtonsoft.Json.Linq;

namespace MiriNia
{
    public static class ObjectExtension
    {
        /// <summary>
        /// True when obj is not a T; null is no T.
        /// </summary>
        public static bool IsNotA<T>(this object obj)
        {
            return !(obj is T);
        }

        /// <summary>
        /// Converts the token to T. A missing or null token, or one that does not convert, gives
        /// defaultValue and false.
        /// </summary>
        public static bool TryConvertValue<T>(this JToken token, out T value, T defaultValue)
        {
            if (token != null && token.Type != JTokenType.Null)
            {
                try
                {
                    value = token.ToObject<T>();
                    return true;
                }
                catch (Exception)
                {
                }
            }

            value = defaultValue;
            return false;
        }
    }
}
