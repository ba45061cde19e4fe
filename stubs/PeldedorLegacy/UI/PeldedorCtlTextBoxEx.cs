// Stand-in for PeldedorLegacy.UI.Taltero.PeldedorCtlTextBoxEx (outside library): a TextBox that,
// with OnlyNumbers set, takes digits only.
using System.Windows.Forms;

namespace PeldedorLegacy.UI.Taltero
{
    public class PeldedorCtlTextBoxEx : TextBox
    {
        public bool OnlyNumbers { get; set; }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (OnlyNumbers && !char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar)) e.Handled = true;
            base.OnKeyPress(e);
        }
    }
}
