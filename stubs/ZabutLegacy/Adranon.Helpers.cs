// Stand-in for ZabutLegacy.Adranon (outside library, not served by any registry): the small text,
// enum, number and time helpers the drivers call.
using System;

namespace ZabutLegacy.Adranon
{
    /// <summary>A TimeSpan built from seconds, or from a date (its ticks since year 1).</summary>
    public class TimeSpanEx
    {
        public TimeSpanEx(double seconds) { TimeSpan = TimeSpan.FromSeconds(seconds); }
        public TimeSpanEx(DateTime date) { TimeSpan = new TimeSpan(date.Ticks); }
        public TimeSpan TimeSpan { get; private set; }
    }

    public static class SafeTo
    {
        /// <summary>The enum member named (or numbered) by value, or the default when none is.</summary>
        public static T ToEnumItem<T>(object value, object defaultValue) where T : struct
        {
            T r;
            if (value != null && Enum.TryParse(Convert.ToString(value), true, out r) && Enum.IsDefined(typeof(T), r)) return r;
            return (T)Enum.ToObject(typeof(T), defaultValue);
        }
        public static T ToEnumItem<T>(object value, T defaultValue) where T : struct { return ToEnumItem<T>(value, (object)defaultValue); }
        public static T ToEnumItem<T>(object value) where T : struct { return ToEnumItem<T>(value, 0); }

        /// <summary>The integer in the text, or 0 when there is none.</summary>
        public static int ToInt32(object value)
        {
            double d;
            if (value == null || !double.TryParse(Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out d)) return 0;
            return (int)Math.Round(d);
        }
    }

    public static class Info
    {
        public static bool IsEmptyOrNull(string s) { return string.IsNullOrEmpty(s); }
    }

    public static class StringEx
    {
        public static string[] Split(string s, string separator, StringSplitOptions options)
        {
            return (s ?? "").Split(new[] { separator }, options);
        }
    }
}
