// Stand-in for the maker's SellaVia.PdfViewer library (not available): a window that shows a PDF
// file through the browser control, which hands it to the system's PDF viewer.
using System;
using System.Windows;
using System.Windows.Controls;

namespace SellaVia.PdfViewer
{
    public class PdfPreview : Window
    {
        public PdfPreview(string fileName)
        {
            Width = 900;
            Height = 1000;
            var browser = new WebBrowser();
            Content = browser;
            browser.Navigate(new Uri(fileName));
        }
    }
}
