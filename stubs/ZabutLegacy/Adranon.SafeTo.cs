// Stand-in for ZabutLegacy.Adranon's conversion helpers (outside library, not served by any
// registry): forgiving conversions, a time span built from seconds, and a string test.
using System;
using System.Globalization;

namespace ZabutLegacy.Adranon
{
    public static class SafeTo
    {
        /// <summary>The enum member named or numbered by value, or the default when it is neither.</summary>
        public static TEnum ToEnumItem<TEnum>(object value, TEnum defaultValue) where TEnum : struct
        {
            if (value == null) return defaultValue;
            TEnum result;
            string s = Convert.ToString(value, CultureInfo.InvariantCulture).Trim();
            if (Enum.TryParse(s, true, out result) && Enum.IsDefined(typeof(TEnum), result)) return result;
            return defaultValue;
        }

        /// <summary>The integer in the text, or 0 when there is none.</summary>
        public static int ToInt32(object value)
        {
            double d;
            if (value == null || !double.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, out d)) return 0;
            return (int)Math.Round(d);
        }
    }

    /// <summary>A span of time given in seconds.</summary>
    public class TimeSpanEx
    {
        public TimeSpanEx(double seconds) { TimeSpan = TimeSpan.FromSeconds(seconds); }
        public TimeSpan TimeSpan { get; private set; }
    }

    public static class Info
    {
        public static bool IsEmptyOrNull(string value) { return string.IsNullOrEmpty(value); }
    }
}
