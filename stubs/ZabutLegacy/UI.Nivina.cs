// Stand-in for ZabutLegacy.UI.Nivina (outside library, not served by any registry): Winbase, a form that
// keeps its settings (and, when asked, its bounds) in an .ini file, and ZabutCtlTextBoxEx, a text box that
// can refuse all but digits. Only the members that the NetScan windows (003) call.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace ZabutLegacy.UI.Nivina
{
    /// <summary>Settings kept as [section] and key=value lines of an .ini file; Save writes them back.</summary>
    public class WBIniSettings : Batia.SettingsBase
    {
        public WBIniSettings(string fileName)
        {
            FileName = fileName;
            if (fileName == null || !File.Exists(fileName)) return;
            Dictionary<string, string> section = null;
            foreach (string raw in File.ReadAllLines(fileName))
            {
                string line = raw.Trim();
                int eq = line.IndexOf('=');
                if (line.StartsWith("[") && line.EndsWith("]"))
                    _sections[line.Substring(1, line.Length - 2)] = section = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                else if (section != null && eq > 0)
                    section[line.Substring(0, eq).Trim()] = line.Substring(eq + 1);
            }
        }

        public string FileName { get; private set; }

        public override void Save()
        {
            if (FileName == null) return;
            var text = new StringBuilder();
            lock (_sections)
            {
                foreach (var s in _sections)
                {
                    text.Append('[').Append(s.Key).Append("]\r\n");
                    foreach (var v in s.Value) text.Append(v.Key).Append('=').Append(v.Value).Append("\r\n");
                }
            }
            File.WriteAllText(FileName, text.ToString());
        }
    }

    public class Winbase : Form
    {
        private string _settingsFile;
        private bool _useBounds;
        private WBIniSettings _settings = new WBIniSettings(null);

        /// <summary>The .ini file of the window's settings; setting it loads what the file holds.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string WBSettingsFile
        {
            get { return _settingsFile; }
            set { _settingsFile = value; _settings = new WBIniSettings(value); }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public WBIniSettings WBSettings { get { return _settings; } }

        /// <summary>When set, the window takes back its stored bounds, and stores them again when it closes.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool WBSettingsUseBounds
        {
            get { return _useBounds; }
            set
            {
                _useBounds = value;
                string bounds = (string)_settings.GetVal(Name, "bounds", "");
                if (value && bounds != "") Bounds = (Rectangle)new RectangleConverter().ConvertFromInvariantString(bounds);
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (_useBounds) _settings.SetVal(Name, "bounds", new RectangleConverter().ConvertToInvariantString(Bounds));
            base.OnFormClosing(e);
        }
    }

    public class ZabutCtlTextBoxEx : TextBox
    {
        /// <summary>When set, typed characters other than digits and control keys are refused.</summary>
        public bool OnlyNumbers { get; set; }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (OnlyNumbers && !char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar)) e.Handled = true;
            base.OnKeyPress(e);
        }
    }
}
