using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Xps.Packaging;
using GARSARIX.Contracts;
using GARSARIX.ViewModel;
using SellaVia;

namespace GARSARIX.MergedReport
{
    /// <summary>
    /// The report over several positions. Show lets the user choose the positions and the output;
    /// then each chosen position gets its image and its report, one after another in the
    /// background while the progress window shows how far it is, with the page numbers running on.
    /// The reports are joined into one XPS document and put out as the Report/ExportFormat setting
    /// says. Closing the progress window cancels.
    /// </summary>
    public class MergedReportService : IMergedReportService
    {
        private bool cancelled;

        public event EventHandler ProgressStart;

        public event EventHandler ProgressEnd;

        public string Name
        {
            get { return GetType().FullName; }
        }

        /// <summary>Without preview, a report chosen for the print preview goes to the printer.</summary>
        public void Show(bool withPreview)
        {
            MergedReportWindow window = new MergedReportWindow { Owner = Application.Current.MainWindow };
            if (window.ShowDialog() != true)
                return;
            List<IPosition> positions = window.PositionsToReport.Select(reportPos => reportPos.Position).ToList();
            if (positions.Count == 0)
                return;
            if (!withPreview && Setting.GetValue("Report", "ExportFormat", "") == "Preview")
                Setting.SetValue("Report", "ExportFormat", "Printer");

            cancelled = false;
            GraphicImagen imagen = new GraphicImagen();
            ReportGenerator generator = new ReportGenerator(null, true);
            generator.TakeReportSettings();
            // The merged report's own first page number (the window's spinner) stands over the setting's.
            generator.PageStartNr = window.PageStartNr;
            List<XpsDocument> reports = new List<XpsDocument>();
            List<string> reportFiles = new List<string>();
            MergedReportProgress progress = new MergedReportProgress { Owner = window.Owner };
            progress.Closed += (sender, e) => CancelProgress();

            BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true };
            worker.DoWork += (sender, e) =>
            {
                for (int i = 0; i < positions.Count && !cancelled; i++)
                {
                    worker.ReportProgress(100 * i / positions.Count, positions[i].Name);
                    imagen.Pos2draw = positions[i];
                    imagen.CreateGraphicImageInBackground();
                    generator.Pos2Report = positions[i];
                    reports.Add(generator.CreateXpsReportBackground());
                    reportFiles.Add(generator.ReportFileName);
                    generator.PageStartNr += generator.PageCount;
                }
            };
            worker.ProgressChanged += (sender, e) => progress.updateValue(e.ProgressPercentage, (string)e.UserState);
            worker.RunWorkerCompleted += (sender, e) =>
            {
                bool finished = e.Error == null && !cancelled;
                progress.Close();
                ProgressEnd?.Invoke(this, EventArgs.Empty);
                if (finished)
                    Output(reports);
                reports.ForEach(report => report.Close());
                reportFiles.ForEach(File.Delete);
                if (e.Error != null)
                    throw new InvalidOperationException("The merged report failed.", e.Error);
            };

            ProgressStart?.Invoke(this, EventArgs.Empty);
            progress.Show();
            worker.RunWorkerAsync();
        }

        public void CancelProgress()
        {
            cancelled = true;
        }

        /// <summary>Joins the reports into one XPS file and puts it out.</summary>
        private static void Output(List<XpsDocument> reports)
        {
            string fileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xps");
            using (XpsDocument merged = new XpsDocument(fileName, FileAccess.ReadWrite))
            {
                FixedDocumentSequence sequence = new FixedDocumentSequence();
                foreach (DocumentReference reference in reports.SelectMany(report => report.GetFixedDocumentSequence().References))
                {
                    DocumentReference copy = new DocumentReference();
                    copy.SetDocument(reference.GetDocument(false));
                    sequence.References.Add(copy);
                }
                XpsDocument.CreateXpsDocumentWriter(merged).Write(sequence);
            }
            ReportGenerator output = new ReportGenerator(null, true);
            output.OpenXpsReport(fileName);
            output.showReport();
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }
    }

    public class MergedReportServiceFactory : SellaVia.Common.IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service instance.
        /// </summary>
        public SellaVia.Common.IService CreateService()
        {
            return new MergedReportService();
        }
    }
}
