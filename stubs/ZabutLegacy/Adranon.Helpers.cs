// Stand-in for ZabutLegacy.Adranon (outside library, not served by any registry): the small text,
// enum and time helpers the Smart1 Wired driver calls.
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
        public static T ToEnumItem<T>(object value) where T : struct { return ToEnumItem<T>(value, 0); }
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
