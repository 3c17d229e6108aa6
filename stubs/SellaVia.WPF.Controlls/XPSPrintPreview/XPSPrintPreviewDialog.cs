// Stand-in for the maker's SellaVia.WPF.Controlls library (not available): the print preview of
// an XPS document, a window with the WPF document viewer, which pages, zooms and prints.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace SellaVia.WPF.Controlls.XPSPrintPreview
{
    public class XPSPrintPreviewDialog : Window
    {
        private readonly DocumentViewer viewer = new DocumentViewer();

        public XPSPrintPreviewDialog()
        {
            Width = 900;
            Height = 1000;
            Content = viewer;
        }

        public IDocumentPaginatorSource Document
        {
            get { return viewer.Document; }
            set { viewer.Document = value; }
        }
    }
}
