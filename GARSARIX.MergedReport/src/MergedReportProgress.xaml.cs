/*
 * A progress window bound to its own MergedReportViewModel. Callers push a value and position
 * number through updateValue, and the bar's ValueChanged handler refreshes the percentage label.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using SellaVia.Log;

namespace GARSARIX.MergedReport
{
    /// <summary>
    /// Carries a progress value and position number for progress notifications.
    /// </summary>
    public class MergedReportProgressEventArgs : EventArgs
    {
        public int ProgressValue { get; set; }
        public string PosNr { get; set; }
    }


    /// <summary>
    /// Interaction logic for MergedReportProgress.xaml
    /// </summary>
    public partial class MergedReportProgress : Window
    {

        private MergedReportViewModel mrViewModel;

        public MergedReportProgress()
        {
            InitializeComponent();

            mrViewModel = new MergedReportViewModel();
            this.DataContext = mrViewModel;
        }

        public void updateValue(int val, String pos)
        {
            mrViewModel.ProgressValue = val;
            mrViewModel.ProgressPosNr = "Pos " + pos;
        }

        private void RadProgressBar1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // The value is scaled against the bar's range: with Minimum 0, Maximum 50 and Value
            // 25, 25/50*100 gives "50 %".
            var val = Convert.ToInt32((ReportProgress.Value / (ReportProgress.Maximum - ReportProgress.Minimum) * 100));

            PercentageLabel.Text = val.ToString() + " %";
        }
    }
}
