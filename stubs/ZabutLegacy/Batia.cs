// Stand-in for ZabutLegacy.Batia (outside library, not served by any registry): settings kept as
// section/key/value in an XML file, and the trace-tag attributes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;

namespace ZabutLegacy.Batia
{
    public abstract class SettingsBase
    {
        protected readonly Dictionary<string, Dictionary<string, string>> _sections =
            new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The stored value converted to the default's type, or the default when missing.</summary>
        public virtual object GetVal(string section, string key, object defaultValue)
        {
            lock (_sections)
            {
                Dictionary<string, string> s;
                string v;
                if (!_sections.TryGetValue(section, out s) || !s.TryGetValue(key, out v)) return defaultValue;
                if (defaultValue == null) return v;
                if (defaultValue is DateTime) return DateTime.Parse(v, System.Globalization.CultureInfo.InvariantCulture);
                return Convert.ChangeType(v, defaultValue.GetType(), System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        public virtual void SetVal(string section, string key, object value)
        {
            lock (_sections)
            {
                Dictionary<string, string> s;
                if (!_sections.TryGetValue(section, out s)) _sections[section] = s = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                s[key] = value is DateTime ? ((DateTime)value).ToString("o") : Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
            }
            Save();
        }

        public abstract void Save();
    }

    /// <summary>Settings persisted in the named XML file (relative names lie beside the program).</summary>
    public class XMLSettings : SettingsBase
    {
        private readonly string _file;

        public XMLSettings(string fileName)
        {
            _file = Path.IsPathRooted(fileName) ? fileName : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName);
            if (!File.Exists(_file)) return;
            try
            {
                foreach (var sec in XDocument.Load(_file).Root.Elements("section"))
                {
                    var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    foreach (var v in sec.Elements("value")) d[(string)v.Attribute("key")] = v.Value;
                    _sections[(string)sec.Attribute("name")] = d;
                }
            }
            catch (Exception) { }
        }

        public string FileName { get { return _file; } }

        public override void Save()
        {
            lock (_sections)
            {
                var root = new XElement("settings");
                foreach (var s in _sections)
                {
                    var sec = new XElement("section", new XAttribute("name", s.Key));
                    foreach (var v in s.Value) sec.Add(new XElement("value", new XAttribute("key", v.Key), v.Value));
                    root.Add(sec);
                }
                new XDocument(root).Save(_file);
            }
        }
    }

    [AttributeUsage(AttributeTargets.Enum)]
    public class TraceTagsAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.All)]
    public class EnumDescAttribute : Attribute
    {
        public EnumDescAttribute(string description) { Description = description; }
        public string Description { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Field)]
    public class TagDescAttribute : Attribute
    {
        public TagDescAttribute(string description) { Description = description; }
        public string Description { get; private set; }
    }
}
