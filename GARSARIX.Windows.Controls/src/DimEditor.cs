/*
 * Dialog for editing a dimension value: it places itself at Location, shows Dimtext selected, and
 * returns the edit through Dimtext with DialogResult set to true.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Interaction logic for DimEditor.xaml
    /// </summary>
    public partial class DimEditor : Window
    {
        String dimtext;
        Point locationPt;
        public DimEditor()
        {
            InitializeComponent();
        }
        public String Dimtext
        {
            get { return dimtext; }
            set { dimtext= value; }
        }
        public Point Location
        {
            get { return locationPt; }
            set { locationPt = value; }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Location is taken as the window's top-left position and must be set before the
            // window loads.
            Top = locationPt.Y;
            Left = locationPt.X;
            dimtxt.Text = dimtext;

            dimtxt.Focus();
            dimtxt.SelectAll();
        }

        private void Button1Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void Button2Click(object sender, RoutedEventArgs e)
        {
            double temp;
            // Text that does not parse as a double (for example "abc") leaves Dimtext at its
            // previous value, yet DialogResult is still true; "12.5" is accepted.
            if (double.TryParse(dimtxt.Text, out temp))
                dimtext = dimtxt.Text;

            DialogResult = true;
            this.Close();
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            // Closing without setting DialogResult makes ShowDialog return false.
            if (e.Key == Key.Escape)
                this.Close();
            // Passing null is possible because Button2Click never reads its event arguments.
            if (e.Key == Key.Return)
                Button2Click(sender, null);
        }
    }


}
