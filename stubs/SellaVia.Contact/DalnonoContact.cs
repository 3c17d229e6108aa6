// Stand-in for the maker's SellaVia.Contact library (not available): the maker's contact details,
// shown in a message box.
using System.Windows.Forms;

namespace SellaVia.Contact
{
    public static class DalnonoContact
    {
        /// <summary>Shows how to reach the maker: its home page and the e-mail address of the software registration.</summary>
        public static void Show()
        {
            MessageBox.Show("DALNONO\n\nwww.dalnono.example\nsoftware-registration@vendor.example", "Contacts", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
