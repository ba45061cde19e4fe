// Stand-in for ZabutLegacy.Adranon.SafeTo (outside library, not served by any registry):
// conversions that fall back to a default instead of throwing.
using System;

namespace ZabutLegacy.Adranon
{
    public static class SafeTo
    {
        /// <summary>The enum member named s (any case), or dflt when s names none.</summary>
        public static T ToEnumItem<T>(string s, T dflt) where T : struct
        {
            T value;
            if (s != null && Enum.TryParse(s.Trim(), true, out value) && Enum.IsDefined(typeof(T), value)) return value;
            return dflt;
        }
    }
}
