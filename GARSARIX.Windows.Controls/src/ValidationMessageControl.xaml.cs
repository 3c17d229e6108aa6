/*
 * A WPF user control whose code-behind only builds its XAML-defined content.
 */
namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// ValidationMessageControl
    /// </summary>
    public partial class ValidationMessageControl : System.Windows.Controls.UserControl
    {
        public ValidationMessageControl()
        {
            // Loads the paired XAML; skipping it leaves the control empty.
            InitializeComponent();
        }
    }
}
