using System;

namespace CynoDor.Extensions
{
    public static class DateTimeExtensions
    {
        /// <summary>
        /// An empty date is DateTime.MinValue (what an empty field reads as).
        /// </summary>
        public static bool IsDateNotEmpty(this DateTime value)
        {
            return value != DateTime.MinValue;
        }
    }
}
