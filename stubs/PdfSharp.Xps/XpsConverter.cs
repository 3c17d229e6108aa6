// Stand-in for the XPS converter of PDFsharp (PdfSharp.Xps, not served): WPF draws each page of
// the XPS document as an image, and PDFsharp writes the images as the pages of the PDF.
using System.IO;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Xps.Packaging;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

namespace PdfSharp.Xps
{
    public static class XpsConverter
    {
        /// <summary>Writes the document at docIndex of the XPS file to the PDF file, each page as an image of 192 dpi.</summary>
        public static void Convert(string xpsFilename, string pdfFilename, int docIndex)
        {
            using (var xps = new XpsDocument(xpsFilename, FileAccess.Read))
            using (var pdf = new PdfDocument())
            {
                DocumentPaginator paginator = xps.GetFixedDocumentSequence().References[docIndex].GetDocument(false).DocumentPaginator;
                for (int i = 0; i < paginator.PageCount; i++)
                {
                    DocumentPage page = paginator.GetPage(i);
                    var bitmap = new RenderTargetBitmap((int)(page.Size.Width * 2), (int)(page.Size.Height * 2), 192, 192, PixelFormats.Pbgra32);
                    bitmap.Render(page.Visual);
                    var encoder = new PngBitmapEncoder();
                    encoder.Frames.Add(BitmapFrame.Create(bitmap));
                    var stream = new MemoryStream();
                    encoder.Save(stream);
                    stream.Position = 0;
                    PdfPage pdfPage = pdf.AddPage();
                    pdfPage.Width = XUnit.FromPoint(page.Size.Width * 72 / 96);
                    pdfPage.Height = XUnit.FromPoint(page.Size.Height * 72 / 96);
                    using (XGraphics graphics = XGraphics.FromPdfPage(pdfPage))
                    using (XImage image = XImage.FromStream(stream))
                        graphics.DrawImage(image, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point);
                }
                pdf.Save(pdfFilename);
            }
        }
    }
}
