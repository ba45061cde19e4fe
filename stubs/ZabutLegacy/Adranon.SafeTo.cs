// Stand-in for ZabutLegacy.Adranon's safe conversions (outside library, not served by any registry).
using System;

namespace ZabutLegacy.Adranon
{
    public static partial class SafeTo
    {
        /// <summary>The enum item named (or numbered) by the text, or the default when it can't be parsed.</summary>
        public static T ToEnumItem<T>(string value, T defaultValue) where T : struct
        {
            if (string.IsNullOrEmpty(value)) return defaultValue;
            try { return (T)Enum.Parse(typeof(T), value.Trim(), true); }
            catch (ArgumentException) { return defaultValue; }
            catch (OverflowException) { return defaultValue; }
        }
    }
}
