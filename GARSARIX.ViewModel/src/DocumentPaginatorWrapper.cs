/*
 * Puts each page of an inner paginator inside margins and draws page marks over it. The
 * constructor gives the inner paginator the area within the margins. GetPage shifts the inner page
 * by the margin, lays the number and the optional mark above it and returns the whole at the outer
 * page size. Page count, validity and source are the inner paginator's.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using GARSARIX.Contracts;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// Lays a document out on pages of the given size within the margin, numbers the pages from
    /// pageStartNr in the bottom margin as prefix, number and suffix, and with showWatermark marks
    /// every page of a position whose design failed.
    /// </summary>
    public class DocumentPaginatorWrapper : DocumentPaginator
    {
        private readonly DocumentPaginator paginator;
        private readonly Size margin;
        private readonly IPosition position;
        private readonly int pageStartNr;
        private readonly string prefix;
        private readonly string suffix;
        private readonly bool showWatermark;
        private Size pageSize;

        public DocumentPaginatorWrapper(DocumentPaginator paginator, Size pageSize, Size margin, IPosition position, int pageStartNr, string prefix, string suffix, bool showWatermark)
        {
            this.paginator = paginator;
            this.pageSize = pageSize;
            this.margin = margin;
            this.position = position;
            this.pageStartNr = pageStartNr;
            this.prefix = prefix;
            this.suffix = suffix;
            this.showWatermark = showWatermark;
            // Both margins come off each side: a 816 by 1056 page with a 48 by 48 margin leaves
            // the inner paginator 720 by 960 to lay out in.
            paginator.PageSize = new Size(pageSize.Width - margin.Width * 2, pageSize.Height - margin.Height * 2);
        }

        public override bool IsPageCountValid
        {
            get { return paginator.IsPageCountValid; }
        }

        public override int PageCount
        {
            get { return paginator.PageCount; }
        }

        public override Size PageSize
        {
            get { return pageSize; }
            // A size set here changes only the page that GetPage draws on and numbers; the inner
            // paginator keeps the size the constructor gave it.
            set { pageSize = value; }
        }

        public override IDocumentPaginatorSource Source
        {
            get { return paginator.Source; }
        }

        public override DocumentPage GetPage(int pageNumber)
        {
            DocumentPage page = paginator.GetPage(pageNumber);
            // Shifting by the margin puts the inner page's origin at the top left of the area
            // within the margins.
            var content = new ContainerVisual { Transform = new TranslateTransform(margin.Width, margin.Height) };
            content.Children.Add(page.Visual);
            var marks = new DrawingVisual();
            using (DrawingContext context = marks.RenderOpen())
            {
                // pageNumber counts from 0, so with pageStartNr 5 the third page reads prefix, 7,
                // suffix; the number ends at the right margin and stands 4 below the content area.
                var number = new FormattedText(prefix + (pageStartNr + pageNumber) + suffix, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface("Arial"), 10, Brushes.Black);
                context.DrawText(number, new Point(pageSize.Width - margin.Width - number.Width, pageSize.Height - margin.Height + 4));
                if (showWatermark && position != null && position.Results.IsFailed)
                {
                    var mark = new FormattedText(GeneralResource.RSInsufficient, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface("Arial"), 96, new SolidColorBrush(Color.FromArgb(48, 255, 0, 0)));
                    // The rotation turns about the page's centre, so the centred text stays
                    // centred; Pop ends it before the drawing closes.
                    context.PushTransform(new RotateTransform(-45, pageSize.Width / 2, pageSize.Height / 2));
                    context.DrawText(mark, new Point((pageSize.Width - mark.Width) / 2, (pageSize.Height - mark.Height) / 2));
                    context.Pop();
                }
            }
            var visual = new ContainerVisual();
            // The marks are added after the content so they draw over it.
            visual.Children.Add(content);
            visual.Children.Add(marks);
            // The bleed box is the whole page and the content box the area within the margins.
            return new DocumentPage(visual, pageSize, new Rect(pageSize), new Rect(margin.Width, margin.Height, pageSize.Width - margin.Width * 2, pageSize.Height - margin.Height * 2));
        }
    }
}
