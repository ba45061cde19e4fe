// Stand-in for ZabutLegacy.Adranon.SafeTo (outside library): conversions that fall back to a default instead of throwing.
using System;

namespace ZabutLegacy.Adranon
{
    public static class SafeTo
    {
        /// <summary>The enum member named by text (case ignored), or defaultValue when none is.</summary>
        public static T ToEnumItem<T>(string text, T defaultValue) where T : struct
        {
            T value;
            return Enum.TryParse(text, true, out value) && Enum.IsDefined(typeof(T), value) ? value : defaultValue;
        }
    }
}
