using System;
using System.Globalization;
using System.Reflection;
using System.Runtime.Serialization;

namespace DRARODOR.Common.Mappings
{
    /// <summary>
    /// Short is the code of the member ([EnumMember] value, else its number), Long its name,
    /// Numeric its number.
    /// </summary>
    public enum EnumValueFormat
    {
        Short = 0,
        Long,
        Numeric,
    }

    /// <summary>
    /// Maps enum members to and from their short wire codes, e.g. PersonType.Customer to "K".
    /// </summary>
    public static class CharEnumHelper
    {
        public static string GetEnumCodeString(this Enum value) => FormatValue(value, EnumValueFormat.Short);

        public static string Format<T>(T value, EnumValueFormat fmt) where T : struct, Enum => FormatValue(value, fmt);

        private static string FormatValue(Enum value, EnumValueFormat fmt)
        {
            var number = Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
            var name = Enum.GetName(value.GetType(), value);
            if (fmt == EnumValueFormat.Numeric || name is null)
            {
                return number;
            }
            if (fmt == EnumValueFormat.Long)
            {
                return name;
            }
            return value.GetType().GetField(name).GetCustomAttribute<EnumMemberAttribute>()?.Value ?? number;
        }

        /// <summary>
        /// Unknown codes give default(T), so callers that parse can go on.
        /// </summary>
        public static T FromValue<T>(string code) where T : struct, Enum
            => TryFromValue(typeof(T), code, out var res) ? (T)res : default;

        /// <summary>
        /// Accepts the code (case-sensitive first, then ignoring case), the member name or the number.
        /// </summary>
        public static bool TryFromValue(Type enumType, string? code, out object result)
        {
            result = Enum.ToObject(enumType, 0);
            if (string.IsNullOrEmpty(code))
            {
                return false;
            }
            foreach (var comparison in new[] { StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase })
            {
                foreach (var field in enumType.GetFields(BindingFlags.Public | BindingFlags.Static))
                {
                    if (string.Equals(field.GetCustomAttribute<EnumMemberAttribute>()?.Value, code, comparison))
                    {
                        result = field.GetValue(null);
                        return true;
                    }
                }
            }
            if (long.TryParse(code, NumberStyles.Integer, CultureInfo.InvariantCulture, out var number))
            {
                result = Enum.ToObject(enumType, number);
                return true;
            }
            try
            {
                result = Enum.Parse(enumType, code, true);
                return true;
            }
            catch (ArgumentException)
            {
                return false;
            }
        }
    }
}
