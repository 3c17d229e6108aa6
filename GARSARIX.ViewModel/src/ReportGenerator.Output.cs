/*
 * Turns the detail report's XAML into a paginated XPS document in a temporary file, then shows,
 * prints, converts or opens that document according to the "Report/ExportFormat" setting. The two
 * create methods produce the document and store it in xpsReport, along with its file path in
 * ReportFileName and its page count. showReport reads that state, so one of the create methods
 * must run before it. showReport and Clear close or delete the temporary file and reset the state,
 * and Clear also resets the page-numbering settings.
 */
using System;
using System.IO;
using System.Windows.Documents;
using System.Xml;
using System.Windows.Markup;
using System.Windows.Xps.Packaging;
using System.Windows.Xps;
using System.Windows;
using GARSARIX.Contracts;
using System.Diagnostics;
using SellaVia;
using System.Windows.Controls;
using SellaVia.WPF.Controlls;
using SellaVia.WPF.Controlls.XPSPrintPreview;
using SellaVia.PdfViewer;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.ViewModel
{
    public partial class ReportGenerator : ResultViewModelBase
    {
        /// <summary>
        /// Returns null without creating anything when pos2report is null; otherwise builds the
        /// document on the calling thread, so the caller must be on the thread that may create WPF
        /// objects.
        /// </summary>
        public XpsDocument CreateXpsReport()
        {
            try
            {
                if (pos2report == null)
                    return null;
                // GetRandomFileName already returns a name with a dot and extension, so the path
                // ends like "...\Temp\k3x9qv2a.pfz.xps".
                string tempfile = System.IO.Path.GetTempPath();
                tempfile += System.IO.Path.GetRandomFileName();
                tempfile += ".xps";
                XpsDocument doc = new XpsDocument(tempfile, System.IO.FileAccess.ReadWrite);
                XpsDocumentWriter writer = XpsDocument.CreateXpsDocumentWriter(doc);
                // DetailReport must return XAML whose root is a FlowDocument; any other root makes
                // the cast throw.
                StringReader stringReader = new StringReader(DetailReport());
                XmlReader xmlReader = XmlReader.Create(stringReader);
                FlowDocument flowDocument = (FlowDocument)XamlReader.Load(xmlReader);
                DocumentPaginator dp = ((IDocumentPaginatorSource)flowDocument).DocumentPaginator;
                // The flow document's own paginator is wrapped so that pages come out at a fixed
                // 794 by 1123 size. The wrapper also receives the report object, the first page
                // number, the page-number prefix and suffix, and the watermark flag.
                dp = new DocumentPaginatorWrapper(dp, new Size { Width = 794, Height = 1123 },
                                            new Size { Width = 24, Height = 24 }, Pos2Report, PageStartNr, PageNrPrefix, PageNrSuffix, Showwatermaker);
                writer.Write(dp);
                // PageCount is read after Write, when pagination has run, and the path and
                // document are kept for showReport and Clear.
                PageCount = dp.PageCount;
                ReportFileName = tempfile;
                xpsReport = doc;
                return doc;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Same steps as CreateXpsReport, but the temp file and the XAML reader are prepared on the
        /// calling thread, and parsing, pagination and writing are sent to Dispatcher.
        /// </summary>
        public XpsDocument CreateXpsReportBackground()
        {
            try
            {
                if (pos2report == null)
                    return null;
                string tempfile = System.IO.Path.GetTempPath();
                tempfile += System.IO.Path.GetRandomFileName();
                tempfile += ".xps";
                XpsDocument doc = new XpsDocument(tempfile, System.IO.FileAccess.ReadWrite);
                XpsDocumentWriter writer = XpsDocument.CreateXpsDocumentWriter(doc);
                StringReader stringReader = new StringReader(DetailReport());
                XmlReader xmlReader = XmlReader.Create(stringReader);
                // Invoke is synchronous, so the document is fully written and PageCount set before
                // ReportFileName and xpsReport are assigned below.
                Dispatcher.Invoke(() =>
                {
                    FlowDocument flowDocument = XamlReader.Load(xmlReader) as FlowDocument;
                    DocumentPaginator dp = ((IDocumentPaginatorSource)flowDocument)?.DocumentPaginator;
                    dp = new DocumentPaginatorWrapper(dp, new Size { Width = 794, Height = 1123 },
                                                new Size { Width = 24, Height = 24 }, Pos2Report, PageStartNr, PageNrPrefix, PageNrSuffix, Showwatermaker);
                    writer.Write(dp);
                    PageCount = dp.PageCount;
                });
                ReportFileName = tempfile;
                xpsReport = doc;
                return doc;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Does nothing when no report has been created. In the "Pdf", "XPS" and any unrecognised
        /// format, including the empty default, it ends at the shared cleanup below, which closes
        /// the document and deletes its XPS file. "Preview" and "Printer" return early and leave
        /// that file for Clear to remove.
        /// </summary>
        public void showReport()
        {
            try
            {
                if (xpsReport == null)
                    return;
                string exportFormat = SellaVia.Setting.GetValue<string>("Report", "ExportFormat", "");
                string pdfdestfilename = reportFileName;
                // Cuts the trailing "xps" and adds "pdf", so "a1b2.c3d.xps" becomes "a1b2.c3d.pdf"
                // in the same folder.
                pdfdestfilename = pdfdestfilename.Substring(0, pdfdestfilename.Length - 3);
                pdfdestfilename += "pdf";
                try
                {
                    // The dialog is modal, so the document is closed only after the preview window
                    // is dismissed.
                    if (exportFormat == "Preview")
                    {
                        FixedDocumentSequence fds = xpsReport.GetFixedDocumentSequence();
                        XPSPrintPreviewDialog xPSPrintPreviewDialog = new XPSPrintPreviewDialog()
                        {
                            Document = fds,
                        };
                        xPSPrintPreviewDialog.ShowDialog();
                        xpsReport.Close();
                        xpsReport = null;
                        return;
                    }
                    if (exportFormat == "Pdf")
                    {
                        xpsReport.Close();
                        // An existing PDF with the derived name is reused instead of being
                        // converted again.
                        if (File.Exists(reportFileName) && !File.Exists(pdfdestfilename))
                            PdfSharp.Xps.XpsConverter.Convert(reportFileName, pdfdestfilename, 0);
                        if (File.Exists(pdfdestfilename))
                        {
                            if (exportFormat == "Preview")
                            {
                                PdfPreview pdfPreview = new PdfPreview(pdfdestfilename);
                                pdfPreview.Title = MenuResource.BtNamePreview;
                                pdfPreview.ShowDialog();
                                File.Delete(pdfdestfilename);
                            }
                            else
                            {
                                // Process.Start with a file path opens it with the program
                                // associated with its extension and does not wait.
                                System.Diagnostics.Process.Start(pdfdestfilename);
                            }
                        }
                        else
                            throw new Exception("file(" + pdfdestfilename + ") not found.");
                    }
                    else
                    {
                        // The print dialog runs before the document is closed, because printing
                        // reads its fixed document sequence.
                        if (exportFormat == "Printer")
                        {
                            InvokePrint(xpsReport);
                            xpsReport.Close();
                            xpsReport = null;
                            return;
                        }
                        else if (exportFormat == "XPS")
                        {
                            xpsReport.Close();
                            ProcessStartInfo ps = new ProcessStartInfo();
                            ps.FileName = "xpsrchvw.exe";
                            ps.Arguments = "\"" + reportFileName + "\"";
                            ps.Verb = "open";
                            // Waiting for the viewer to exit keeps the shared cleanup below from
                            // deleting the file while it is still being shown.
                            if (File.Exists(reportFileName))
                                using (Process proc = System.Diagnostics.Process.Start(ps))
                                {
                                    proc?.WaitForExit();
                                }
                            else
                                throw new Exception(string.Format("file({0}) not found.", reportFileName));
                        }
                    }
                }
                catch (System.OutOfMemoryException)
                {
                    MessageBox.Show("pdf convertion failed. show document in xps viewer");
                    throw;
                }
                catch
                {
                    // Any other failure closes and drops the document before rethrowing, so a
                    // later call returns at once.
                    xpsReport.Close();
                    xpsReport = null;
                    throw;
                }
                // Reached from the "Pdf", "XPS" and unrecognised formats; the XPS temp file is
                // removed here, while a generated PDF is left in place.
                xpsReport.Close();
                File.Delete(reportFileName);
                xpsReport = null;
            }
            catch (Exception ex)
            {
                // The rethrown exception carries only the original message, not its type or stack
                // trace.
                throw new Exception("unexpected Exception in ReportGenerator::showReport(): " + ex.Message);
            }
        }
        /// <summary>
        /// Prints only when the user confirms the dialog, since ShowDialog returns a nullable bool.
        /// When the user picks a custom page range, the paginator is wrapped by
        /// PageRangeDocumentPaginator with that range; otherwise all pages go to the printer under
        /// the job name "print report".
        /// </summary>
        private void InvokePrint(XpsDocument xpsDocument)
        {
            PrintDialog printDialog = new PrintDialog();
            printDialog.PageRangeSelection = PageRangeSelection.AllPages;
            printDialog.UserPageRangeEnabled = true;
            if (printDialog.ShowDialog() == true)
            {
                FixedDocumentSequence fds = xpsDocument.GetFixedDocumentSequence();
                if (fds != null)
                {
                    if (printDialog.PageRangeSelection == PageRangeSelection.UserPages)
                    {
                        DocumentPaginator pageRangeDocumentPaginator =
                            new PageRangeDocumentPaginator(fds.DocumentPaginator, printDialog.PageRange);
                        printDialog.PrintDocument(pageRangeDocumentPaginator, "print report");
                    }
                    else
                        printDialog.PrintDocument(fds.DocumentPaginator, "print report");
                }
            }
        }


        /// <summary>
        /// Runs gxps.exe hidden with the pdfwrite device, writing pdfPath from xpsPath, and waits
        /// for it to exit. It then starts AcroRd32.exe on the result without waiting, and start
        /// failures propagate to the caller.
        /// </summary>
        private void StartPdfConvertion(string pdfPath, string xpsPath)
        {
            ProcessStartInfo ps = new ProcessStartInfo();
            ps.UseShellExecute = true;
            ps.FileName = "gxps.exe";
            ps.WindowStyle = ProcessWindowStyle.Hidden;
            ps.Arguments = "-sDEVICE=pdfwrite -dNOPAUSE -sOutputFile=";
            ps.Arguments += "\"" + pdfPath + "\"";
            ps.Arguments += " ";
            ps.Arguments += "\"" + xpsPath + "\"";
            try
            {
                using (Process proc = System.Diagnostics.Process.Start(ps))
                {
                    proc?.WaitForExit();
                }
            }
            catch
            {
                throw;
            }
            //open pdf file
            ps = new ProcessStartInfo();
            ps.FileName = "AcroRd32.exe";
            ps.Arguments = "\"" + pdfPath + "\"";
            ps.Verb = "open";
            try
            {
                System.Diagnostics.Process.Start(ps);
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Deletes the temp XPS file if one is recorded and resets page numbering to start at 1
        /// with no prefix or suffix. xpsReport is dropped without being closed.
        /// </summary>
        public void Clear()
        {
            pos2report = null;
            xpsReport = null;
            if (File.Exists(reportFileName))
                File.Delete(reportFileName);
            reportFileName = "";
            pagestartnr = 1;
            pagecount = 0;
            pagenrprefix = "";
            pagenrsuffix = "";
        }
    }
}
