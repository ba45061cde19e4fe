using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>
    /// Places the labels and fields of the pages that have no designer file, in the font and
    /// size of their sibling pages.
    /// </summary>
    internal static class Build
    {
        internal static readonly Font Font = new Font("Verdana", 7.8F, FontStyle.Regular, GraphicsUnit.Point, 0);

        internal static T Add<T>(Control parent, T control, string name, string text, int x, int y, int width) where T : Control
        {
            control.Name = name;
            control.Text = text;
            control.Font = Font;
            control.Location = new Point(x, y);
            control.Size = new Size(width, control is Label ? 17 : 24);
            parent.Controls.Add(control);
            return control;
        }

        /// <summary>A caption and its value label on one row.</summary>
        internal static Label Row(Control parent, string name, string caption, int y)
        {
            Add(parent, new Label(), name.Replace("_Value", "").Replace("Value", ""), caption, 40, y, 220);
            return Add(parent, new Label(), name, "---------------------------", 274, y, 250);
        }

        internal static void Page(UserControl page, string name, string title)
        {
            page.Name = name;
            page.BackColor = Color.White;
            page.Size = new Size(571, 380);
            Add(page, new Label(), "lbTitle", title, 40, 20, 400).Font = new Font("Verdana", 10F, FontStyle.Bold);
        }

        /// <summary>A "-" shown over a field's edit area while the field does not apply.</summary>
        internal static Label Dash(Control field)
        {
            var dash = new Label { Text = "-", AutoSize = false, TextAlign = ContentAlignment.MiddleCenter, BackColor = SystemColors.Window, Visible = false };
            dash.Size = new Size(field.Width - 20, field.Height - 3);
            dash.Location = new Point(2, 2);
            field.Controls.Add(dash);
            return dash;
        }
    }
}
