/*
 * Shows a stretch of an inner paginator's pages as a document of its own, mapping each page number
 * on by a fixed offset.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace GARSARIX.ViewModel
{
    /// <summary>The pages of a document within a page range, numbered from 1 as in the print dialog.</summary>
    public class PageRangeDocumentPaginator : DocumentPaginator
    {
        private readonly DocumentPaginator paginator;
        private readonly int first;
        private readonly int count;

        public PageRangeDocumentPaginator(DocumentPaginator paginator, PageRange pageRange)
        {
            this.paginator = paginator;
            // A PageFrom of 0 or less counts as 1; first is zero-based.
            first = Math.Max(pageRange.PageFrom, 1) - 1;
            // The range is clipped to the inner document once, when built: range 3 to 10 over 6
            // pages gives first 2 and count 4, and a start beyond the end gives 0.
            count = Math.Max(Math.Min(pageRange.PageTo, paginator.PageCount) - first, 0);
        }

        public override bool IsPageCountValid
        {
            get { return true; }
        }

        public override int PageCount
        {
            get { return count; }
        }

        public override Size PageSize
        {
            get { return paginator.PageSize; }
            set { paginator.PageSize = value; }
        }

        public override IDocumentPaginatorSource Source
        {
            get { return paginator.Source; }
        }

        public override DocumentPage GetPage(int pageNumber)
        {
            return paginator.GetPage(first + pageNumber);
        }
    }
}
