using System;

namespace DRARODOR.Common.Mappings
{
    public static class DateTimeExtensions
    {
        /// <summary>
        /// Converts the time into the given kind and returns the new value. Unspecified times count
        /// as local, as DateTime.ToUniversalTime does.
        /// </summary>
        public static DateTime ConvertKind(this DateTime value, DateTimeKind kind) => kind switch
        {
            DateTimeKind.Utc => value.ToUniversalTime(),
            DateTimeKind.Local => value.ToLocalTime(),
            _ => DateTime.SpecifyKind(value, DateTimeKind.Unspecified),
        };
    }
}
