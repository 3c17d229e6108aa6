using System;
using GARSARIX.Contracts;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The result pane: the report of the current position as FlowDocument XAML, written when its
    /// calculation has finished and emptied when the results are cleared or another position is
    /// chosen. The shown report is put out by Preview, Print, PdfOutput and XpsOutput.
    /// </summary>
    public class ResultViewModel : ResultViewModelBase, ICalculationCalculatedListener, ICalculationClearedListener
    {
        private readonly ReportGenerator generator = new ReportGenerator(null, true);
        private string report = string.Empty;

        public ResultViewModel()
        {
            if (CalculationService != null)
                CalculationService.attach(this);
            PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == "IModel")
                    Report = string.Empty;
            };
        }

        public override string HeaderText
        {
            get { return GeneralResource.ResultTitle; }
        }

        public string Report
        {
            get { return report; }
            private set
            {
                report = value;
                firePropertyChangedEvent("Report");
            }
        }

        public void OnCalculated(object sender, IResults result)
        {
            generator.Pos2Report = Position;
            Report = generator.DetailReport();
        }

        public void OnCleared(object sender, EventArgs e)
        {
            Report = string.Empty;
        }

        /// <summary>Shows the report in the print preview.</summary>
        public void Preview()
        {
            Output("Preview");
        }

        /// <summary>Prints the report through the print dialog.</summary>
        public void Print()
        {
            Output("Printer");
        }

        /// <summary>Writes the report as PDF and opens it.</summary>
        public void PdfOutput()
        {
            Output("Pdf");
        }

        /// <summary>Writes the report as XPS and opens it in the XPS viewer.</summary>
        public void XpsOutput()
        {
            Output("XPS");
        }

        private void Output(string exportFormat)
        {
            if (Report == string.Empty || Position == null)
                return;
            SellaVia.Setting.SetValue("Report", "ExportFormat", exportFormat);
            generator.Pos2Report = Position;
            generator.CreateXpsReport();
            generator.showReport();
        }
    }
}
