using System.Windows.Xps.Packaging;
using GARSARIX.Contracts;
using GARSARIX.Services;
using GARSARIX.ViewModel.Resources;
using SellaVia.Measurement;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The report of one calculated position after its design code, EN 1992-4 or CEN/TS 1992-4:
    /// short, or full with the detailed proofs. CreateXpsReport writes it to a temporary XPS file
    /// and keeps it open for showReport, which puts it out as the Report/ExportFormat setting says.
    /// </summary>
    public partial class ReportGenerator
    {
        private IPosition pos2report;
        private XpsDocument xpsReport;
        private string reportFileName = "";
        private int pagestartnr = 1;
        private int pagecount;
        private string pagenrprefix = "";
        private string pagenrsuffix = "";

        public ReportGenerator(IPosition position, bool full)
        {
            pos2report = position;
            bFull = full;
        }

        public override string HeaderText
        {
            get { return GeneralResource.ResultTitle; }
        }

        public IPosition Pos2Report
        {
            get { return pos2report; }
            set { pos2report = value; }
        }

        /// <summary>The full report, with the detailed proofs; otherwise the short one.</summary>
        public bool bFull { get; set; }

        /// <summary>The number of the first page, so that reports of several positions number on.</summary>
        public int PageStartNr
        {
            get { return pagestartnr; }
            set { pagestartnr = value; }
        }

        public string PageNrPrefix
        {
            get { return pagenrprefix; }
            set { pagenrprefix = value; }
        }

        public string PageNrSuffix
        {
            get { return pagenrsuffix; }
            set { pagenrsuffix = value; }
        }

        /// <summary>The number of pages of the last report written.</summary>
        public int PageCount
        {
            get { return pagecount; }
            private set { pagecount = value; }
        }

        /// <summary>Marks the pages of a position whose design failed.</summary>
        public bool Showwatermaker { get; set; }

        /// <summary>
        /// Takes the report choices of the main window, which the "Report" settings keep under the
        /// names of these members: full or short report, first page number, prefix and suffix of
        /// the page numbers, and the mark of failed designs.
        /// </summary>
        public void TakeReportSettings()
        {
            bFull = SellaVia.Setting.GetValue("Report", nameof(bFull), true);
            PageStartNr = SellaVia.Setting.GetValue("Report", nameof(PageStartNr), 1);
            PageNrPrefix = SellaVia.Setting.GetValue("Report", nameof(PageNrPrefix), "");
            PageNrSuffix = SellaVia.Setting.GetValue("Report", nameof(PageNrSuffix), "");
            Showwatermaker = SellaVia.Setting.GetValue("Report", nameof(Showwatermaker), false);
        }

        /// <summary>The temporary XPS file of the last report written.</summary>
        public string ReportFileName
        {
            get { return reportFileName; }
            private set { reportFileName = value; }
        }

        /// <summary>
        /// Takes an XPS report written elsewhere, such as the report over several positions, for
        /// showReport to put out as if this generator had written it.
        /// </summary>
        public void OpenXpsReport(string fileName)
        {
            xpsReport = new XpsDocument(fileName, System.IO.FileAccess.ReadWrite);
            ReportFileName = fileName;
        }

        public bool IsPlusVersionEnabled
        {
            get
            {
                IPlusService plus = ApplicationServices.getService<IPlusService>();
                return plus != null && plus.Enabled;
            }
        }

        /// <summary>
        /// The position keeps the anchor's installation limits: edge distances of the active edges
        /// at least cmin, spacings at least smin, the plate's edge distances at least 1.2 df (beside
        /// a single anchor) and the member at least hnom + cnom thick.
        /// </summary>
        public bool IsBoundaryConditionOK
        {
            get
            {
                IGeometry geometry = pos2report.Geometry;
                IGarsarixAnchor anchor = pos2report.GarsarixAnchor;
                return !((geometry.Edges & (int)EDistance.X_Neg) == (int)EDistance.X_Neg && geometry.C1[Linear.mm] < anchor.Cmin
                    || (geometry.Edges & (int)EDistance.Y_Neg) == (int)EDistance.Y_Neg && geometry.C2[Linear.mm] < anchor.Cmin
                    || (geometry.Edges & (int)EDistance.X_Pos) == (int)EDistance.X_Pos && geometry.C3[Linear.mm] < anchor.Cmin
                    || (geometry.Edges & (int)EDistance.Y_Pos) == (int)EDistance.Y_Pos && geometry.C4[Linear.mm] < anchor.Cmin
                    || geometry.Xmin - anchor.Smin < -0.01 || geometry.Ymin - anchor.Smin < -0.01
                    || (geometry.R1[Linear.mm] - anchor.Df * 1.2 < -0.01 || geometry.R2[Linear.mm] - anchor.Df * 1.2 < -0.01) && geometry.AnchorGroupLayoutNr != AnchorGroupLayout.Anchor_0
                    || anchor.Hnom + pos2report.Basement.Cnom[Linear.mm] > pos2report.Basement.Thickness[Linear.mm]);
            }
        }
    }
}
