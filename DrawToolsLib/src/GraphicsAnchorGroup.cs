/*
 * Draws and edits a grid of anchor points on a textured base plate inside a textured concrete
 * area, with chained dimensions and load labels, and exports the same picture as XAML-style XML
 * elements. The anchor positions live in two lists holding the same points, one ordered by X and
 * one by Y; every edit changes one list and then rebuilds or updates the other. The inner
 * rectangle spans the outer anchor columns and rows, R1/R2 widen it to the plate, and C1–C4
 * (capped at 250 beyond the plate) place the concrete edges. GetHandle, MoveHandleTo,
 * GetDimTextRectangle and MakeHitDimTextTest use the same geometry as Draw, so handles and label
 * hit areas line up with what is drawn. The distinct column X and row Y values in dimS1Arr and
 * dimS2Arr are rebuilt by Draw and Export, so label hit tests and column/row edits see the
 * positions from the last draw or export.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace DrawToolsLib
{
    public class GraphicsAnchorGroup : GraphicsRectangleBase
    {
        #region Members
        /// <summary>
        /// Plate margins around the anchor rectangle: r1 is added on the left and right, r2 on the
        /// top and bottom, as Draw's plate rectangle shows.
        /// </summary>
        private double r1 = 0;
        private double r2 = 0;
        /// <summary>
        /// Column and row counts. They come from the constructor (distinct X/Y values or the given
        /// grid size); the setters change only these numbers and never move any anchor.
        /// </summary>
        private int ncol;
        private int nrow;
        /// <summary>
        /// Passed unchanged to DrawLoadsSymbol and ExportLoadsSymbol together with loadlist.
        /// </summary>
        private int nLoadToDraw = 0;
        /// <summary>
        /// Concrete edge distances measured from the anchor rectangle: c1 to the right, c2 to the
        /// bottom, c3 to the left, c4 to the top. Drawing caps each one at 250 beyond the plate
        /// margin on the same axis.
        /// </summary>
        private double c1 = 0;
        private double c2 = 0;
        private double c3 = 0;
        private double c4 = 0;
        /// <summary>
        /// The same anchor points in two orders. Draw numbers anchors by their position in
        /// sortedXAnchorPts, and the column/row loops assume equal X (or Y) values sit next to each
        /// other, so each edit must re-sort or rebuild the partner list.
        /// </summary>
        private System.Collections.Generic.List<Point> sortedXAnchorPts = null;
        private System.Collections.Generic.List<Point> sortedYAnchorPts = null;
        /// <summary>
        /// Minimum spacing, minimum edge distance and minimum plate margin. Draw and Export colour
        /// a dimension red when its value falls below the matching one.
        /// </summary>
        private double smin;
        private double cmin;
        private double csmin;
        /// <summary>
        /// Texture and colour brushes built in the constructors: red for anchors, image brushes for
        /// the concrete and the plate.
        /// </summary>
        private Brush fillBrushConcret = null;
        private Brush fillBrushAnchor = null;
        private Brush fillBrushPlate = null;
        /// <summary>
        /// Length by which a dashed (unflagged) concrete edge line runs past each corner.
        /// </summary>
        private double ext = 30;
        /// <summary>
        /// Bit flags tested against eEdges.Top/Right/Bottom/Left. A set bit means that concrete
        /// edge is a real edge: it is drawn solid and thick, its distance can be dragged with a
        /// handle, and it is labelled with a value. A clear bit gives a dashed line and an "∞"
        /// label.
        /// </summary>
        private int edges = 0;
        /// <summary>
        /// Distinct anchor X values (columns) and Y values (rows) in ascending order, used to find
        /// outer columns/rows when dragging corners and to place spacing labels.
        /// </summary>
        System.Collections.Generic.List<double> dimS1Arr = new System.Collections.Generic.List<double>();
        System.Collections.Generic.List<double> dimS2Arr = new System.Collections.Generic.List<double>();
        /// <summary>
        /// Load values indexed by position: index 0 to 5 map to the Nd, Vx, Vy, Mx, My and Mz
        /// labels in MakeHitDimTextTest, and zero entries get no label.
        /// </summary>
        System.Collections.Generic.List<double> loadlist = new System.Collections.Generic.List<double>();
        /// <summary>
        /// When true, each anchor gets a larger white disc behind it instead of a slot drawing.
        /// </summary>
        private bool fillHoles = false;
        /// <summary>
        /// Slot direction per anchor, matched by index to sortedXAnchorPts. Entries that are too
        /// short or missing draw no slot.
        /// </summary>
        private System.Collections.Generic.List<Vector> holevecs = new System.Collections.Generic.List<Vector>();
        /// <summary>
        /// Total span of the anchor columns (dw) and rows (dh), used to set the right and bottom of
        /// the anchor rectangle.
        /// </summary>
        private double dw = 0, dh = 0;
        PointCompareXY xycompare = new PointCompareXY();
        PointCompareYX yxcompare = new PointCompareYX();
        #endregion

        #region Constructors
        /// <summary>
        /// Builds the group from explicit anchor points. It derives the columns, rows and bounding
        /// rectangle from the distinct X and Y values, then stores the plate, concrete, edge and
        /// load settings. ankPts must hold at least one point, because index 0 is read without a
        /// check.
        /// </summary>
        public GraphicsAnchorGroup(System.Collections.Generic.List<Point> ankPts, double dR1, double dR2, double dC1, double dC2, double dC3, double dC4, int nEdg, int nLd2Draw, System.Collections.Generic.List<double> loads, bool fillHoles, double lineWidth, Color objectColor, double actualScale, System.Collections.Generic.List<Vector> holepts) : base()
        {
            sortedXAnchorPts = new System.Collections.Generic.List<Point>(ankPts);
            sortedXAnchorPts.Sort(xycompare);
            sortedYAnchorPts = new System.Collections.Generic.List<Point>(sortedXAnchorPts);
            sortedYAnchorPts.Sort(yxcompare);
            holevecs = new System.Collections.Generic.List<Vector>(holepts);
            // Collects the distinct X values and adds up the gaps between them. Example: X values
            // 0,0,150,150,300,300 give dimS1Arr [0,150,300] and dw = 150+150 = 300.
            dimS1Arr.Clear();
            dimS1Arr.Add(sortedXAnchorPts[0].X);
            // For each m, s scans forward past points whose X is within 0.01 of point m. The first
            // different X is recorded, and m jumps to just before it (the loop's m++ lands on it),
            // so each column is visited once.
            for (int m = 0; m < sortedXAnchorPts.Count; m++)
            {
                int s = m + 1;
                while (s < sortedXAnchorPts.Count)
                {
                    if (Math.Abs(sortedXAnchorPts[s].X - sortedXAnchorPts[m].X) < 0.01)
                    {
                        s++;
                        continue;
                    }
                    else
                    {
                        dw += (sortedXAnchorPts[s].X - sortedXAnchorPts[m].X);
                        dimS1Arr.Add(sortedXAnchorPts[s].X);
                        // Setting m to s-1 restarts the outer loop at the first point of the next
                        // column. Without it every point of a column would add the same gap again.
                        m = s - 1;
                        break;
                    }
                }
            }
            dimS2Arr.Clear();
            dimS2Arr.Add(sortedYAnchorPts[0].Y);
            for (int n = 0; n < sortedYAnchorPts.Count; n++)
            {
                int s = n + 1;
                while (s < sortedYAnchorPts.Count)
                {
                    if (Math.Abs(sortedYAnchorPts[s].Y - sortedYAnchorPts[n].Y) < 0.01)
                    {
                        s++;
                        continue;
                    }
                    else
                    {
                        dh += (sortedYAnchorPts[s].Y - sortedYAnchorPts[n].Y);
                        dimS2Arr.Add(sortedYAnchorPts[s].Y);
                        n = s - 1;
                        break;
                    }
                }
            }
            // The rectangle runs from the first column/row to that value plus the summed gaps,
            // i.e. to the last column/row.
            rectangleLeft = dimS1Arr[0];
            rectangleTop = dimS2Arr[0];
            rectangleRight = dimS1Arr[0] + dw;
            rectangleBottom = dimS2Arr[0] + dh;
            r1 = dR1;
            r2 = dR2;
            // Column and row counts are the numbers of distinct X and Y values, so an irregular
            // set of points is treated as the grid its distinct coordinates form.
            ncol = dimS1Arr.Count;
            nrow = dimS2Arr.Count;
            c1 = dC1;
            c2 = dC2;
            c3 = dC3;
            c4 = dC4;
            edges = nEdg;
            nLoadToDraw = nLd2Draw;
            loadlist = loads;
            this.fillHoles = fillHoles;
            this.graphicsLineWidth = lineWidth;
            this.graphicsObjectColor = objectColor;
            this.graphicsActualScale = actualScale;
            // The brushes are built here in both constructors. The image brushes load their
            // textures from packed application resources.
            this.fillBrushAnchor = new SolidColorBrush(Colors.Red);
            ImageBrush brushConc = new ImageBrush();
            brushConc.ImageSource = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txBeton.jpg"));
            this.fillBrushConcret = brushConc;
            ImageBrush brushPlate = new ImageBrush();
            brushPlate.ImageSource = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txAnkerplatte.jpg"));
            this.fillBrushPlate = brushPlate;
        }
        /// <summary>
        /// Builds a regular nC × nR grid with spacings dS1 and dS2 starting at (left, top). This
        /// constructor leaves dimS1Arr and dimS2Arr empty; Draw or Export fills them.
        /// </summary>
        public GraphicsAnchorGroup(double left, double top, double dS1, double dS2, double dR1, double dR2, double dC1, double dC2, double dC3, double dC4, int nC, int nR, int nEdg, int nLd2Draw, System.Collections.Generic.List<double> loads, bool fillHoles, double lineWidth, Color objectColor, double actualScale, System.Collections.Generic.List<Vector> holepts) : base()
        {
            rectangleLeft = left;
            rectangleTop = top;
            // Span is (count − 1) × spacing. Example: 3 columns at 150 give dw = 300 and
            // rectangleRight = left + 300.
            dw = (nC - 1) * dS1;
            dh = (nR - 1) * dS2;
            rectangleRight = left + (nC - 1) * dS1;
            rectangleBottom = top + (nR - 1) * dS2;
            r1 = dR1;
            r2 = dR2;
            ncol = nC;
            nrow = nR;
            c1 = dC1;
            c2 = dC2;
            c3 = dC3;
            c4 = dC4;
            edges = nEdg;
            nLoadToDraw = nLd2Draw;
            loadlist = loads;
            this.fillHoles = fillHoles;
            // Points are added column by column, X outer and Y inner, so this list is already
            // ordered by X without sorting.
            sortedXAnchorPts = new System.Collections.Generic.List<Point>(NRow * NCol);
            for (int i = 0; i < NCol; i++)
            {
                for (int j = 0; j < NRow; j++)
                {
                    // In a 3×3 grid the centre position gets no anchor, leaving 8 points. If nine
                    // hole vectors were given, entry 4 (the centre, since column 1 row 1 is 1×3+1)
                    // is removed from the passed list before it is copied into holevecs, so the
                    // vectors stay aligned with the anchors.
                    if (NRow == 3 && NCol == 3 && i == 1 && j == 1)
                    {
                        if (holepts.Count == 9) holepts.RemoveAt(4);
                    }
                    else
                        sortedXAnchorPts.Add(new Point(rectangleLeft + i * dS1, rectangleTop + j * dS2));
                }
            }
            // Only the Y-ordered copy needs sorting, because the X-ordered list was built in
            // column order above.
            sortedYAnchorPts = new System.Collections.Generic.List<Point>(sortedXAnchorPts);
            sortedYAnchorPts.Sort(yxcompare);
            holevecs = new System.Collections.Generic.List<Vector>(holepts);
            this.graphicsLineWidth = lineWidth;
            this.graphicsObjectColor = objectColor;
            this.graphicsActualScale = actualScale;
            this.fillBrushAnchor = new SolidColorBrush(Colors.Red);
            ImageBrush brushConc = new ImageBrush();
            brushConc.ImageSource = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txBeton.jpg"));
            this.fillBrushConcret = brushConc;
            ImageBrush brushPlate = new ImageBrush();
            brushPlate.ImageSource = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txAnkerplatte.jpg"));
            this.fillBrushPlate = brushPlate;
        }

        /// <summary>
        /// Default group: 3 columns × 2 rows at 150 spacing (6 anchors, rectangle 300 × 150), plate
        /// margins 30, concrete distances 100, no edge flags and no loads.
        /// </summary>
        public GraphicsAnchorGroup() : this(0, 0, 150.0, 150.0, 30.0, 30.0, 100.0, 100.0, 100.0, 100.0, 3, 2, 0, 0, new System.Collections.Generic.List<double>(6), false, 1.0, Colors.Black, 1.0, new System.Collections.Generic.List<Vector>()) { }
        #endregion

        #region Properties
        public bool FillHoles
        {
            get { return fillHoles; }
            set { fillHoles = value; }
        }
        public System.Collections.Generic.List<Point> SortedXAnchorPts
        {
            get { return sortedXAnchorPts; }
        }
        public int Edges
        {
            get { return edges; }
            set { edges = value; }
        }
        public int NLoadToDraw
        {
            get { return nLoadToDraw; }
            set { nLoadToDraw = value; }
        }
        public int NCol
        {
            get { return ncol; }
            set { ncol = value; }
        }
        public int NRow
        {
            get { return nrow; }
            set { nrow = value; }
        }
        public double R1
        {
            get { return r1; }
            set { r1 = value; }
        }
        public double R2
        {
            get { return r2; }
            set { r2 = value; }
        }
        public double C1
        {
            get { return c1; }
            set { c1 = value; }
        }
        public double C2
        {
            get { return c2; }
            set { c2 = value; }
        }
        public double C3
        {
            get { return c3; }
            set { c3 = value; }
        }
        public double C4
        {
            get { return c4; }
            set { c4 = value; }
        }
        public double Smin
        {
            get { return smin; }
            set { smin = value; }
        }
        public double Cmin
        {
            get { return cmin; }
            set { cmin = value; }
        }
        public double CSmin
        {
            get { return csmin; }
            set { csmin = value; }
        }
        /// <summary>
        /// The list is stored and returned by reference, so changes made through it by callers show
        /// up in the next draw.
        /// </summary>
        public System.Collections.Generic.List<double> Loadlist
        {
            get { return loadlist; }
            set { loadlist = value; }
        }
        #endregion

        #region Methods used to manipulate the object
        /// <summary>
        /// Move the rectangle by the amounts specified.
        /// </summary>
        /// <param name="deltaX">The amount to move along the X-axis.</param>
        /// <param name="deltaY">The amount to move along the Y-axis.</param>
        public override void Move(double deltaX, double deltaY)
        {
            // A move shifts the rectangle and every anchor by the same amount. Order is kept, so
            // both lists are updated in place without re-sorting.
            rectangleLeft += deltaX;
            rectangleRight += deltaX;
            rectangleTop += deltaY;
            rectangleBottom += deltaY;
            TranslateTransform translate = new TranslateTransform(deltaX, deltaY);
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                sortedXAnchorPts[i] = translate.Transform(sortedXAnchorPts[i]);
                sortedYAnchorPts[i] = translate.Transform(sortedYAnchorPts[i]);
            }
            RefreshDrawing();
        }

        /// <summary>
        /// Get the number of handles (points where you can grab the rectangle and resize it). It is 12 in this case.
        /// </summary>
        public override int HandleCount
        {
            get { return 12; }
        }

        /// <summary>
        /// Perform hit testing on this object. This method checks to see if the rectangle was selected, and which of its handles was hit.
        /// It returns -1 if the point has missed the object entirely. 0 is returned if the point is inside the rectangle, but no handle was hit.
        /// 1 to 12 is returned if a handle was hit.
        /// </summary>
        /// <param name="point">Point to hit test against.</param>
        /// <returns></returns>
        public override int MakeHitTest(Point point)
        {
            if (IsSelected)
            {
                // Handles are tested only while selected and before the body, so a handle that
                // overlaps the concrete area wins over a plain body hit.
                for (int i = 1; i <= HandleCount; i++)
                    if (GetHandleRectangle(i).Contains(point))
                        return i;
            }
            if (Contains(point))
                return 0;

            return -1;
        }
        /// <summary>
        /// Finds the dimension or load label under point. It returns the column or row index for
        /// S1/S2 spacing labels. For every other label, and on a miss, it returns -1. Callers tell
        /// a hit from a miss by whether dimtxt is non-empty, and tell the label kind from acttype.
        /// </summary>
        public int MakeHitDimTextTest(Point point, out string dimtxt, out DimDistType acttype)
        {
            try
            {
                // Every DimDistType value is tried in enum order. S1 and S2 are checked per gap,
                // and all others once through GetDimTextRectangle, which returns an empty
                // rectangle and empty text for types it does not place.
                Array arrdim = Enum.GetValues(typeof(DimDistType));
                dimtxt = "";
                int index = -1;
                Rect txtrect = new Rect();
                acttype = DimDistType.Max;
                foreach (DimDistType actVal in arrdim)
                {
                    dimtxt = "";
                    acttype = actVal;
                    if (actVal == DimDistType.S1)
                    {
                        // There are NCol − 1 gaps, and each reads dimS1Arr[i] and dimS1Arr[i+1],
                        // so this relies on dimS1Arr filled by the constructor or the last Draw.
                        for (int i = 0; i < NCol - 1; i++)
                        {
                            txtrect = GetDimTextRectangle(actVal, out dimtxt, i, 0);
                            if (txtrect.Contains(point))
                            {
                                index = i;
                                break;
                            }
                            else
                                dimtxt = "";
                        }
                    }
                    else if (actVal == DimDistType.S2)
                    {
                        for (int i = 0; i < NRow - 1; i++)
                        {
                            txtrect = GetDimTextRectangle(actVal, out dimtxt, 0, i);
                            if (txtrect.Contains(point))
                            {
                                index = i;
                                break;
                            }
                            else
                                dimtxt = "";
                        }
                    }
                    else
                    {
                        txtrect = GetDimTextRectangle(actVal, out dimtxt, 0, 0);
                        if (txtrect.Contains(point))
                        {
                            break;
                        }
                        else
                            dimtxt = "";
                    }
                    // The first label found stops the enum scan, so types earlier in the enum win
                    // when label rectangles overlap.
                    if (dimtxt != "")
                    {
                        break;
                    }
                }
                if (dimtxt != "")
                    return index;

                // These sizes must match the layout used by DrawLoadsSymbol so that the hit areas
                // line up with the drawn load labels. The load rectangles are placed around the
                // midpoint of the anchor rectangle.
                double plateWidth = 40;
                double plateHeight = 10;
                double fontSize = 12;
                string dimtext = "Vx";
                double padding = plateHeight / 4;
                var typeface = new Typeface(new FontFamily(DrawToolsLib.Properties.Settings.Default.DefaultFontFamily), FontStyles.Oblique, FontWeights.Thin, FontStretches.Normal);
                Point mid = new Point((Rectangle.Left + Rectangle.Right) / 2.0, (Rectangle.Top + Rectangle.Bottom) / 2.0);

                for (int i = 0; i < loadlist.Count; i++)
                {
                    // Zero loads are skipped. With the "#.#" format a zero would produce an empty
                    // label, which the dimtxt checks below would read as a miss.
                    if (loadlist[i] == 0)
                        continue;
                    // "#.#" keeps at most one decimal and drops trailing zeros: 12.34 becomes
                    // "12.3" and 5.0 becomes "5".
                    dimtext = loadlist[i].ToString("#.#");
                    var formattedDimText = new FormattedText(dimtext, System.Globalization.CultureInfo.InvariantCulture, FlowDirection.LeftToRight, typeface, fontSize, null);
                    double dimTextWidth = formattedDimText.Width + 2;
                    // The list position picks the label kind and its place relative to mid.
                    // Entries past index 5 keep the previous rectangle and acttype.
                    if (i == 0)
                    {
                        acttype = DimDistType.Nd;
                        txtrect = new Rect(mid.X + padding, mid.Y - padding - fontSize, (dimTextWidth + 2), fontSize + 2);
                    }
                    else if (i == 1)
                    {
                        acttype = DimDistType.Vx;
                        txtrect = new Rect(mid.X + plateWidth - dimTextWidth, mid.Y + 2, (dimTextWidth + 2), fontSize + 2);
                    }
                    else if (i == 2)
                    {
                        acttype = DimDistType.Vy;
                        txtrect = new Rect(mid.X + 2, mid.Y - plateWidth, (dimTextWidth + 2), fontSize + 2);
                    }
                    else if (i == 3)
                    {
                        acttype = DimDistType.Mx;
                        txtrect = new Rect(mid.X - plateWidth, mid.Y + 2, (dimTextWidth + 2), fontSize + 2);
                    }
                    else if (i == 4)
                    {
                        acttype = DimDistType.My;
                        txtrect = new Rect(mid.X - dimTextWidth, mid.Y + plateWidth - fontSize, (dimTextWidth + 2), fontSize + 2);
                    }
                    else if (i == 5)
                    {
                        acttype = DimDistType.Mz;
                        txtrect = new Rect(mid.X - plateHeight - dimTextWidth - 2, mid.Y - plateWidth / 2 - fontSize, (dimTextWidth + 2), fontSize + 2);
                    }
                    dimtxt = dimtext;
                    if (txtrect.Contains(point))
                    {
                        break;
                    }
                    else
                        dimtxt = "";
                }
                // A load label hit returns index, which is still -1 here because any spacing hit
                // already returned. The caller reads acttype and dimtxt to know which load was
                // hit.
                if (dimtxt != "")
                    return index;
            }
            catch (Exception)
            {
                throw;
            }

            return -1;
        }
        /// <summary>
        /// Get the point which corresponds to the given handle.
        /// </summary>
        /// <param name="handleNumber"></param>
        /// <returns></returns>
        public override Point GetHandle(int handleNumber)
        {
            double x, y;
            double midX = (rectangleRight + rectangleLeft) / 2.0;
            double midY = (rectangleBottom + rectangleTop) / 2.0;
            x = rectangleLeft;
            y = rectangleTop;
            // Concrete distances are capped for display. If C exceeds the plate margin by more
            // than 250, the edge is placed at 250 + margin. Example: C1 = 600 and R1 = 30 give 570
            // > 250, so plusc1 = 280.
            double plusc1 = C1 - R1 > 250 ? 250 + R1 : C1;
            double plusc2 = C2 - R2 > 250 ? 250 + R2 : C2;
            double plusc3 = C3 - R1 > 250 ? 250 + R1 : C3;
            double plusc4 = C4 - R2 > 250 ? 250 + R2 : C4;

            switch (handleNumber)
            {
                // Handles 1–4 are the corners of the anchor rectangle (outer anchor columns and
                // rows).
                case 1:
                    x = rectangleLeft;
                    y = rectangleTop;
                    break;
                case 2:
                    x = rectangleRight;
                    y = rectangleTop;
                    break;
                case 3:
                    x = rectangleRight;
                    y = rectangleBottom;
                    break;
                case 4:
                    x = rectangleLeft;
                    y = rectangleBottom;
                    break;
                // Handles 5–8 sit at the middle of each plate edge, offset by the plate margin.
                case 5:
                    x = midX;
                    y = rectangleTop - r2;
                    break;
                case 6:
                    x = rectangleRight + r1;
                    y = midY;
                    break;
                case 7:
                    x = midX;
                    y = rectangleBottom + r2;
                    break;
                case 8:
                    x = rectangleLeft - r1;
                    y = midY;
                    break;
                // Handles 9–12 sit at the middle of each displayed concrete edge, using the capped
                // distances, so they match the drawn concrete rectangle.
                case 9:
                    x = midX;
                    y = rectangleTop - plusc4;
                    break;
                case 10:
                    x = rectangleRight + plusc1;
                    y = midY;
                    break;
                case 11:
                    x = midX;
                    y = rectangleBottom + plusc2;
                    break;
                case 12:
                    x = rectangleLeft - plusc3;
                    y = midY;
                    break;
            }

            return new Point(x, y);
        }

        /// <summary>
        /// Return the appropriate cursor for the given handle.
        /// </summary>
        /// <param name="handleNumber"></param>
        /// <returns></returns>
        public override Cursor GetHandleCursor(int handleNumber)
        {
            switch (handleNumber)
            {
                case 1: // top left
                    return Cursors.SizeNWSE;
                case 2: // top right
                    return Cursors.SizeNESW;
                case 3: // bottom right
                    return Cursors.SizeNWSE;
                case 4: // bottom left
                    return Cursors.SizeNESW;

                case 5: // top
                case 7: // bottom
                case 9: // top dummy
                case 11: // bottom dummy
                    return Cursors.SizeNS;
                case 6: // right
                case 8: // left
                case 10: // right dummy
                case 12: // left dummy
                    return Cursors.SizeWE;

                default:
                    return HelperFunctions.DefaultCursor;
            }
        }

        /// <summary>
        /// Move the handle to the specified point.
        /// </summary>
        /// <param name="point">The point to move the handle to.</param>
        /// <param name="handleNumber">The handle to move to the point.</param>
        public override void MoveHandleTo(Point point, int handleNumber)
        {
            double deltaX, deltaY;
            // Counts of distinct columns and rows from the last rebuild. Corner drags need at
            // least two, so that the outer column or row can be kept 10 units away from its
            // neighbour.
            int len_c = dimS1Arr.Count;
            int len_r = dimS2Arr.Count;
            switch (handleNumber)
            {
                case 1: // top left
                    // The left column moves only if the new X stays more than 10 left of the
                    // second column. Otherwise deltaX is 0 and the loop below changes nothing.
                    // Example: columns [0,150,300] and point.X = −50 give deltaX = 50, and the
                    // points at X = 0 move to −50.
                    if (len_c > 1 && point.X < dimS1Arr[1] - 10)
                    {
                        deltaX = rectangleLeft - point.X;
                        rectangleLeft = point.X;
                    }
                    else
                        deltaX = 0;
                    // Only points on the old outermost column (matched against dimS1Arr[0] within
                    // 0.001) move. dimS1Arr itself keeps the old values until the next Draw or
                    // Export rebuilds it.
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.X - dimS1Arr[0]) < 0.001)
                        {
                            updPt.X -= deltaX;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    // The same rule applies vertically: the top row moves only while it stays more
                    // than 10 above the second row.
                    if (len_r > 1 && point.Y < dimS2Arr[1] - 10)
                    {
                        deltaY = rectangleTop - point.Y;
                        rectangleTop = point.Y;
                    }
                    else
                        deltaY = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.Y - dimS2Arr[0]) < 0.001)
                        {
                            updPt.Y -= deltaY;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    break;
                case 2: // top right
                    // Right and bottom drags compare against the second-to-last column or row and
                    // push the last one outward. deltaX is the new right edge minus the old one.
                    if (len_c - 2 >= 0 && point.X > dimS1Arr[len_c - 2] + 10)
                    {
                        deltaX = point.X - rectangleRight;
                        rectangleRight = point.X;
                    }
                    else
                        deltaX = 0;
                    for (int i = 1; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.X - dimS1Arr[dimS1Arr.Count - 1]) < 0.001)
                        {
                            updPt.X += deltaX;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    if (len_r > 1 && point.Y < dimS2Arr[1] - 10)
                    {
                        deltaY = rectangleTop - point.Y;
                        rectangleTop = point.Y;
                    }
                    else
                        deltaY = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.Y - dimS2Arr[0]) < 0.001)
                        {
                            updPt.Y -= deltaY;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    break;
                case 3: // bottom right
                    if (len_c - 2 >= 0 && point.X > dimS1Arr[len_c - 2] + 10)
                    {
                        deltaX = point.X - rectangleRight;
                        rectangleRight = point.X;
                    }
                    else
                        deltaX = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.X - dimS1Arr[dimS1Arr.Count - 1]) < 0.001)
                        {
                            updPt.X += deltaX;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    if (len_r - 2 >= 0 && point.Y > dimS2Arr[len_r - 2] + 10)
                    {
                        deltaY = point.Y - rectangleBottom;
                        rectangleBottom = point.Y;
                    }
                    else
                        deltaY = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.Y - dimS2Arr[dimS2Arr.Count - 1]) < 0.001)
                        {
                            updPt.Y += deltaY;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    break;
                case 4: // bottom left
                    if (len_c > 1 && point.X < dimS1Arr[1] - 10)
                    {
                        deltaX = rectangleLeft - point.X;
                        rectangleLeft = point.X;
                    }
                    else
                        deltaX = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.X - dimS1Arr[0]) < 0.001)
                        {
                            updPt.X -= deltaX;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    if (len_r - 2 >= 0 && point.Y > dimS2Arr[len_r - 2] + 10)
                    {
                        deltaY = point.Y - rectangleBottom;
                        rectangleBottom = point.Y;
                    }
                    else
                        deltaY = 0;
                    for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    {
                        Point updPt = sortedXAnchorPts[i];
                        if (Math.Abs(updPt.Y - dimS2Arr[dimS2Arr.Count - 1]) < 0.001)
                        {
                            updPt.Y += deltaY;
                        }
                        sortedXAnchorPts[i] = updPt;
                    }
                    break;
                // Dragging a plate handle outward changes only the plate margin on that axis. A
                // point inside the anchor rectangle is ignored.
                case 5: // top
                    if (point.Y < rectangleTop)
                    {
                        // The new margin is the distance from the anchor edge to the pointer.
                        // Example: top = 0, R2 = 30 and point.Y = −80 give deltaY = 50, so R2
                        // becomes 80.
                        deltaY = rectangleTop - R2 - point.Y;
                        R2 += deltaY;
                        // While this concrete edge is unflagged, both concrete distances on that
                        // axis follow the plate: R + 50 when the margin exceeds 50, otherwise 100.
                        // With R2 = 80 both C4 and C2 become 130.
                        if (!((Edges & (int)eEdges.Top) == (int)eEdges.Top))
                        {
                            C4 = R2 > 50 ? R2 + 50 : 100;
                            C2 = R2 > 50 ? R2 + 50 : 100;
                        }
                    }
                    break;
                case 6: // right
                    if (point.X > rectangleRight)
                    {
                        deltaX = point.X - (rectangleRight + R1);
                        R1 += deltaX;
                        if (!((Edges & (int)eEdges.Right) == (int)eEdges.Right))
                        {
                            C1 = R1 > 50 ? R1 + 50 : 100;
                            C3 = R1 > 50 ? R1 + 50 : 100;
                        }
                    }
                    break;
                case 7: // bottom
                    if (point.Y > rectangleBottom)
                    {
                        deltaY = point.Y - (rectangleBottom + R2);
                        R2 += deltaY;
                        if (!((Edges & (int)eEdges.Bottom) == (int)eEdges.Bottom))
                        {
                            C2 = R2 > 50 ? R2 + 50 : 100;
                            C4 = R2 > 50 ? R2 + 50 : 100;
                        }
                    }
                    break;
                case 8: // left
                    if (point.X < rectangleLeft)
                    {
                        deltaX = rectangleLeft - R1 - point.X;
                        R1 += deltaX;
                        if (!((Edges & (int)eEdges.Left) == (int)eEdges.Left))
                        {
                            C3 = R1 > 50 ? R1 + 50 : 100;
                            C1 = R1 > 50 ? R1 + 50 : 100;
                        }
                    }
                    break;
                // Concrete handles act only on flagged edges and only when dragged beyond the
                // plate. The new distance is measured from the anchor rectangle to the pointer.
                case 9: // top dummy
                    if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
                    {
                        if (point.Y < rectangleTop - R2)
                        {
                            // Example: rectangleTop = 0, C4 = 100 and point.Y = −180 give deltaY =
                            // 80, so C4 becomes 180.
                            deltaY = rectangleTop - C4 - point.Y;
                            C4 += deltaY;
                        }
                    }
                    break;
                case 10: // right dummy
                    if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
                    {
                        if (point.X > rectangleRight + R1)
                        {
                            deltaX = point.X - (rectangleRight + C1);
                            C1 += deltaX;
                        }
                    }
                    break;
                case 11: // bottom dummy
                    if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
                    {
                        if (point.Y > rectangleBottom + R2)
                        {
                            deltaY = point.Y - (rectangleBottom + C2);
                            C2 += deltaY;
                        }
                    }
                    break;
                case 12: // left dummy
                    if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
                    {
                        if (point.X < rectangleLeft - R1)
                        {
                            deltaX = rectangleLeft - C3 - point.X;
                            C3 += deltaX;
                        }
                    }
                    break;
            }
            // Corner drags edit only sortedXAnchorPts, so the Y-ordered list is rebuilt from it
            // after every handle move.
            sortedYAnchorPts = new System.Collections.Generic.List<Point>(sortedXAnchorPts);
            sortedYAnchorPts.Sort(yxcompare);
            RefreshDrawing();
        }

        #endregion

        #region Draw
        public override void Draw(DrawingContext drawingContext)
        {
            if (drawingContext == null)
                throw new ArgumentNullException("drawingContext");
            // Same 250 cap as GetHandle, so the drawn concrete area matches the handle and
            // hit-test positions.
            double deltaC1 = C1 - R1 > 250 ? 250 + R1 : C1;
            double deltaC2 = C2 - R2 > 250 ? 250 + R2 : C2;
            double deltaC3 = C3 - R1 > 250 ? 250 + R1 : C3;
            double deltaC4 = C4 - R2 > 250 ? 250 + R2 : C4;
            Point ucsTopLeft = new Point(Left - deltaC3, Top - deltaC4);
            Point ucsTopRight = new Point(Right + deltaC1, Top - deltaC4);
            Point ucsBottomLeft = new Point(Left - deltaC3, Bottom + deltaC2);
            Point ucsBottomRight = new Point(Right + deltaC1, Bottom + deltaC2);
            // Offsets used to extend dashed edge lines past the concrete corners by ext units.
            Vector ucsx = new Vector(ext, 0);
            Vector ucsy = new Vector(0, ext);

            // The concrete fill is drawn first, so the plate, anchors and dimensions paint over
            // it.
            Rect rectConcrete = new Rect(ucsTopLeft, ucsBottomRight);
            drawingContext.DrawRectangle(fillBrushConcret,
                new Pen(new SolidColorBrush(Colors.Transparent), ActualLineWidth),
                rectConcrete);
            Pen pen = new Pen(new SolidColorBrush(ObjectColor), ActualLineWidth * 4);
            Pen penD = new Pen(new SolidColorBrush(ObjectColor), ActualLineWidth);
            // Dash and gap lengths for unflagged edges. WPF measures dash array entries in
            // multiples of the pen thickness, so the pattern scales with ActualLineWidth.
            DashStyle myDashStyle = new DashStyle();
            myDashStyle.Dashes.Add(20);
            myDashStyle.Dashes.Add(10);
            myDashStyle.Dashes.Add(0);
            myDashStyle.Dashes.Add(10);
            penD.DashStyle = myDashStyle;
            // A flagged edge gets a solid line four times the line width along the concrete side.
            // An unflagged one gets a thin dashed line extended by ext past both corners.
            if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
                drawingContext.DrawLine(pen, ucsTopLeft, ucsTopRight);
            else
                drawingContext.DrawLine(penD, ucsTopLeft - ucsx, ucsTopRight + ucsx);
            if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
                drawingContext.DrawLine(pen, ucsBottomLeft, ucsBottomRight);
            else
                drawingContext.DrawLine(penD, ucsBottomLeft - ucsx, ucsBottomRight + ucsx);
            if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
                drawingContext.DrawLine(pen, ucsTopLeft, ucsBottomLeft);
            else
                drawingContext.DrawLine(penD, ucsTopLeft - ucsy, ucsBottomLeft + ucsy);
            if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
                drawingContext.DrawLine(pen, ucsTopRight, ucsBottomRight);
            else
                drawingContext.DrawLine(penD, ucsTopRight - ucsy, ucsBottomRight + ucsy);
            // The plate is skipped only for a single anchor with both margins zero or negative.
            // Its rectangle is the anchor rectangle grown by R1 on each side and R2 on top and
            // bottom.
            if (!((NCol == 1 && NRow == 1 && R1 <= 0) && R2 <= 0))
            {
                Rect rect = new Rect(rectangleLeft - R1, rectangleTop - R2, Rectangle.Width + 2 * R1, Rectangle.Height + 2 * R2);
                drawingContext.DrawRectangle(fillBrushPlate,
                    new Pen(new SolidColorBrush(ObjectColor), ActualLineWidth),
                    rect);
            }
            pen = new Pen(new SolidColorBrush(ObjectColor), ActualLineWidth * 0.5);
            SolidColorBrush whiteFillBrush = new SolidColorBrush(Colors.White);
            SolidColorBrush darkGrayFillBrush = new SolidColorBrush(Colors.DarkGray);
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                // With FillHoles, a white disc of radius 12 sits behind each anchor. Otherwise a
                // slot may be drawn from holevecs.
                if (FillHoles)
                    drawingContext.DrawEllipse(whiteFillBrush,
                    new Pen(new SolidColorBrush(Colors.White), ActualLineWidth),
                    sortedXAnchorPts[i], 12, 12);
                else
                {
                    // A slot is drawn when a vector exists for this index and is at least 0.5
                    // long. Its main component picks the direction: a 20×20 square plus two
                    // radius-10 circles offset ±10 along that axis, giving a rounded slot 40 long
                    // and 20 wide.
                    if (holevecs.Count > i && holevecs[i].Length >= 0.5)
                    {
                        Rect holeRect = new Rect(sortedXAnchorPts[i].X - 10, sortedXAnchorPts[i].Y - 10, 20, 20);
                        Point lholept = sortedXAnchorPts[i];
                        Point rholept = sortedXAnchorPts[i];
                        if (Math.Abs(holevecs[i].X) > 0.5)
                        {
                            lholept.X += 10;
                            rholept.X -= 10;
                            drawingContext.DrawRectangle(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            holeRect);
                            drawingContext.DrawEllipse(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            lholept, 10, 10);
                            drawingContext.DrawEllipse(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            rholept, 10, 10);
                        }
                        else if (Math.Abs(holevecs[i].Y) > 0.5)
                        {
                            lholept.Y += 10;
                            rholept.Y -= 10;
                            drawingContext.DrawRectangle(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            holeRect);
                            drawingContext.DrawEllipse(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            lholept, 10, 10);
                            drawingContext.DrawEllipse(darkGrayFillBrush,
                            new Pen(new SolidColorBrush(Colors.DarkGray), ActualLineWidth),
                            rholept, 10, 10);
                        }
                    }
                }
                // The anchor itself: a red disc of radius 10 with a 30-unit cross at half line
                // width.
                drawingContext.DrawEllipse(fillBrushAnchor,
                    new Pen(new SolidColorBrush(Colors.Red), ActualLineWidth),
                    sortedXAnchorPts[i], 10, 10);
                Point beg = new Point(sortedXAnchorPts[i].X - 15.0, sortedXAnchorPts[i].Y);
                Point end = new Point(sortedXAnchorPts[i].X + 15.0, sortedXAnchorPts[i].Y);
                drawingContext.DrawLine(pen, beg, end);
                beg = new Point(sortedXAnchorPts[i].X, sortedXAnchorPts[i].Y - 15.0);
                end = new Point(sortedXAnchorPts[i].X, sortedXAnchorPts[i].Y + 15.0);
                drawingContext.DrawLine(pen, beg, end);
                // Anchors are numbered from 1 in sortedXAnchorPts order. The white 8-point label
                // is centred horizontally 10 right of the anchor and starts 10 below it.
                Point ptAnchornr = sortedXAnchorPts[i];
                Point dimposAnchor = ptAnchornr;
                dimposAnchor.X += 10;
                dimposAnchor.Y += 10;
                string dimtextAnchor = (i + 1).ToString();
                double fontSizeAnchor = 8;
                var typefaceAnchor = new Typeface(new FontFamily(DrawToolsLib.Properties.Settings.Default.DefaultFontFamily), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal);
                var formattedDimTextAnchor = new FormattedText(dimtextAnchor, System.Globalization.CultureInfo.InvariantCulture, FlowDirection.LeftToRight, typefaceAnchor, fontSizeAnchor, whiteFillBrush);
                double dimTextWidthAnchor = formattedDimTextAnchor.Width + 2;
                double dimTextHeigthAnchor = fontSizeAnchor + 2;
                Rect rectText = new Rect(dimposAnchor.X - dimTextWidthAnchor / 2, dimposAnchor.Y, dimTextWidthAnchor, dimTextHeigthAnchor);
                drawingContext.DrawText(formattedDimTextAnchor, new Point(rectText.Left, rectText.Top));
            }
            // The coordinate symbol and the load arrows are drawn at the centre of the anchor
            // rectangle.
            Point mid = new Point((Rectangle.Left + Rectangle.Right) / 2, (Rectangle.Top + Rectangle.Bottom) / 2);
            DrawUcsSymbol(drawingContext, mid);
            DrawLoadsSymbol(drawingContext, mid, nLoadToDraw, loadlist);
            // Horizontal dimensions run in one chain 15 above the concrete top edge: left edge
            // distance, column spacings, then right edge distance. Vertical ones run 15 right of
            // the concrete right edge.
            double diminset = 15;
            double distdim = 15;
            Rect dimRect = Rectangle;
            Point ptdimlt = new Point(rectangleLeft - deltaC3, rectangleTop - deltaC4);
            Point ptdimrt = new Point(rectangleRight + deltaC1, rectangleTop - deltaC4);
            Point ptdimlb = new Point(rectangleLeft - deltaC3, rectangleBottom + deltaC2);
            Point ptdimrb = new Point(rectangleRight + deltaC1, rectangleBottom + deltaC2);
            double l = ptdimlt.X;
            double r = dimRect.Left;
            double t = ptdimlt.Y - diminset;
            // Opaque red marks values below their minimum.
            Brush redTextBrush = new SolidColorBrush(Color.FromArgb(255, 255, 0, 0));
            if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
            {
                string textdim = "";
                // When the real distance is larger than the capped drawn one, the real value is
                // shown in parentheses, because the drawn length no longer matches it. Example: C3
                // = 600 and R1 = 30 draw 280 but label "(600.00)".
                if (C3 > deltaC3)
                    textdim = "(" + C3.ToString("0.00") + ")";
                // Distances below Cmin are drawn in red.
                if (C3 < Cmin)
                    DrawXDimension(drawingContext, ptdimlt, l, r, t, 1, textdim, redTextBrush);
                else
                    DrawXDimension(drawingContext, ptdimlt, l, r, t, 1, textdim);
            }
            else
                DrawXDimension(drawingContext, ptdimlt, l, r, t, 1, "∞");
            // dimS1Arr is rebuilt here with the same column scan as the constructor, now also
            // drawing one dimension per gap. This keeps the label hit tests and corner drags in
            // step with the current points.
            dimS1Arr.Clear();
            dimS1Arr.Add(sortedXAnchorPts[0].X);
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                int s = i + 1;
                while (s < sortedXAnchorPts.Count)
                {
                    if (Math.Abs(sortedXAnchorPts[s].X - sortedXAnchorPts[i].X) < 0.01)
                    {
                        s++;
                        continue;
                    }
                    else
                    {
                        // A gap shorter than Smin by more than 0.01 is drawn in red.
                        if (sortedXAnchorPts[s].X - sortedXAnchorPts[i].X - Smin < -0.01)
                            DrawXDimension(drawingContext, sortedXAnchorPts[i], sortedXAnchorPts[i].X, sortedXAnchorPts[s].X, t, 1, "", redTextBrush);
                        else
                            DrawXDimension(drawingContext, sortedXAnchorPts[i], sortedXAnchorPts[i].X, sortedXAnchorPts[s].X, t, 1);
                        dimS1Arr.Add(sortedXAnchorPts[s].X);
                        i = s - 1;
                        break;
                    }
                }
            }
            r = dimRect.Right;
            l = ptdimrt.X;
            if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
            {
                string textdim = "";
                if (C1 > deltaC1)
                    textdim = "(" + C1.ToString("0.00") + ")";
                if (C1 < Cmin)
                    DrawXDimension(drawingContext, ptdimrt, r, l, t, 1, textdim, redTextBrush);
                else
                    DrawXDimension(drawingContext, ptdimrt, r, l, t, 1, textdim);
            }
            else
                DrawXDimension(drawingContext, ptdimrt, r, l, t, 1, "∞");
            // The plate width dimension is drawn only when the plate itself is drawn. Its line
            // sits 15 above the plate top, and if that lands within 15 of the chain line or the
            // concrete edge it moves to 15 above the chain line instead.
            if (!((NCol == 1 && NRow == 1 && R1 <= 0) && R2 <= 0))
            {
                r = dimRect.Left - R1;
                l = dimRect.Right + R1;
                // Example: top = 0, r2 = 30 and C4 = 100 give rd2Pl = −45 and a chain line t =
                // −115. Neither is within 15, so −45 stays.
                double rd2Pl = rectangleTop - diminset - r2;
                if (Math.Abs(rd2Pl - t) < diminset)
                    rd2Pl = t - diminset;
                else if (Math.Abs(rectangleTop - deltaC4 - rd2Pl) < diminset)
                    rd2Pl = t - diminset;
                if (R1 < CSmin)
                    DrawXDimension(drawingContext, ptdimrt, r, l, rd2Pl, 1, "", redTextBrush);
                else
                    DrawXDimension(drawingContext, ptdimrt, r, l, rd2Pl, 1, "");
            }
            // From here r/l hold Y values and t holds the X of the vertical chain, 15 right of the
            // concrete right edge.
            r = ptdimrt.Y;
            l = dimRect.Top;
            t = ptdimrt.X + distdim;
            if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
            {
                string textdim = "";
                if (C4 > deltaC4)
                    textdim = "(" + C4.ToString("0.00") + ")";
                if (C4 < Cmin)
                    DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, textdim, redTextBrush);
                else
                    DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, textdim);
            }
            else
                DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, "∞");
            // Row scan for dimS2Arr. A gap counts only when the next Y is strictly greater, so
            // equal Y values are skipped exactly rather than within 0.01 as in the column scan.
            dimS2Arr.Clear();
            dimS2Arr.Add(sortedYAnchorPts[0].Y);
            for (int i = 0; i < sortedYAnchorPts.Count; i++)
            {
                int s = i + 1;
                while (s < sortedYAnchorPts.Count)
                {
                    if (sortedYAnchorPts[s].Y - sortedYAnchorPts[i].Y > 0)
                    {
                        if (sortedYAnchorPts[s].Y - sortedYAnchorPts[i].Y - Smin < -0.01)
                            DrawYDimension(drawingContext, sortedYAnchorPts[i], sortedYAnchorPts[i].Y, sortedYAnchorPts[s].Y, t, 1, "", redTextBrush);
                        else
                            DrawYDimension(drawingContext, sortedYAnchorPts[i], sortedYAnchorPts[i].Y, sortedYAnchorPts[s].Y, t, 1);
                        dimS2Arr.Add(sortedYAnchorPts[s].Y);
                        i = s - 1;
                        break;
                    }
                    s++;
                }
            }
            r = dimRect.Bottom;
            l = ptdimrb.Y;
            if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
            {
                string textdim = "";
                if (C2 > deltaC2)
                    textdim = "(" + C2.ToString("0.00") + ")";
                if (C2 < Cmin)
                    DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, textdim, redTextBrush);
                else
                    DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, textdim);
            }
            else
                DrawYDimension(drawingContext, ptdimrb, r, l, t, 1, "∞");
            if (!((NCol == 1 && NRow == 1 && R1 <= 0) && R2 <= 0))
            {
                r = dimRect.Top - R2;
                l = dimRect.Bottom + R2;
                // Plate height dimension: 15 right of the plate, or 15 beyond the vertical chain
                // if it would land within 15 of that chain or of the concrete edge.
                double rd1Pl = rectangleRight + distdim + r1;
                if (Math.Abs(rd1Pl - t) < distdim)
                    rd1Pl = t + distdim;
                else if (Math.Abs(rd1Pl - rectangleRight - deltaC1) < distdim)
                    rd1Pl = t + distdim;
                if (R2 < CSmin)
                    DrawYDimension(drawingContext, dimRect.TopLeft, r, l, rd1Pl, 1, "", redTextBrush);
                else
                    DrawYDimension(drawingContext, dimRect.TopLeft, r, l, rd1Pl, 1, "");
            }
            // The base class draws last, on top of everything above.
            base.Draw(drawingContext);
        }
        #endregion
        #region Export
        public override void Export(System.Xml.Linq.XElement xParent, double dDimTextScale = 1)
        {
            // A fixed "." decimal separator keeps the exported numbers independent of the current
            // culture.
            System.Globalization.NumberFormatInfo numberInfo = new System.Globalization.NumberFormatInfo();
            numberInfo.NumberDecimalSeparator = ".";
            dimtextscale = dDimTextScale;
            // Export repeats Draw's geometry with the same 250 cap, so the exported picture
            // matches the screen.
            double deltaC1 = C1 - R1 > 250 ? 250 + R1 : C1;
            double deltaC2 = C2 - R2 > 250 ? 250 + R2 : C2;
            double deltaC3 = C3 - R1 > 250 ? 250 + R1 : C3;
            double deltaC4 = C4 - R2 > 250 ? 250 + R2 : C4;
            Point ucsTopLeft = new Point(Left - deltaC3, Top - deltaC4);
            Point ucsTopRight = new Point(Right + deltaC1, Top - deltaC4);
            Point ucsBottomLeft = new Point(Left - deltaC3, Bottom + deltaC2);
            Point ucsBottomRight = new Point(Right + deltaC1, Bottom + deltaC2);
            Vector ucsx = new Vector(ext, 0);
            Vector ucsy = new Vector(0, ext);


            Rect rectConcrete = new Rect(ucsTopLeft, ucsBottomRight);
            // The concrete path is exported without dashes and with a transparent stroke,
            // mirroring Draw's fill-only concrete rectangle.
            string dashbeton = "";
            System.Xml.Linq.XElement pathconct = new System.Xml.Linq.XElement("Path",
                new System.Xml.Linq.XAttribute("StrokeThickness", graphicsLineWidth.ToString(numberInfo)),
                new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                new System.Xml.Linq.XAttribute("StrokeDashCap", "Flat"),
                new System.Xml.Linq.XAttribute("StrokeDashOffset", "0"),
                new System.Xml.Linq.XAttribute("StrokeStartLineCap", "Flat"),
                new System.Xml.Linq.XAttribute("StrokeEndLineCap", "Flat"),
                new System.Xml.Linq.XAttribute("StrokeLineJoin", "Miter"),
                new System.Xml.Linq.XAttribute("StrokeMiterLimit", "10")
                );
            ExportBrush(pathconct, "Stroke", new SolidColorBrush(Colors.Transparent));
            ExportBrush(pathconct, "Fill", fillBrushConcret);
            System.Xml.Linq.XElement pathdatconct = new System.Xml.Linq.XElement("Path.Data");
            pathconct.Add(pathdatconct);
            pathdatconct.Add(new System.Xml.Linq.XElement("RectangleGeometry",
                new System.Xml.Linq.XAttribute("Rect", rectConcrete.ToString(numberInfo)),
                new System.Xml.Linq.XAttribute("RadiusX", "0"),
                new System.Xml.Linq.XAttribute("RadiusY", "0")
                ));

            xParent.Add(pathconct);

            // From here dashbeton holds the dash pattern for unflagged edge lines. It is reset to
            // empty before the plate path.
            dashbeton = "20,10,1,10";

            // Each edge becomes a Line element: flagged edges are solid at four times the width,
            // unflagged ones dashed and extended by ext.
            if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsTopLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsTopLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsTopRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsTopRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth*4)));
            else
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", (ucsTopLeft.X - ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsTopLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", (ucsTopRight.X + ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsTopRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth)));
            if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsBottomLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsBottomLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsBottomRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsBottomRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth*4)));
            else
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", (ucsBottomLeft.X - ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsBottomLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", (ucsBottomRight.X + ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsBottomRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth)));
            if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsTopLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsTopLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsBottomLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsBottomLeft.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth*4)));
            else
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsTopLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", (ucsTopLeft.Y-ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsBottomLeft.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", (ucsBottomLeft.Y+ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth)));
            if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsTopRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", ucsTopRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsBottomRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", ucsBottomRight.Y.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth * 4)));
            else
                xParent.Add(new System.Xml.Linq.XElement("Line",
                                    new System.Xml.Linq.XAttribute("X1", ucsTopRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y1", (ucsTopRight.Y-ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("X2", ucsBottomRight.X.ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Y2", (ucsBottomRight.Y+ext).ToString(numberInfo)),
                                    new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                                    new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                                    new System.Xml.Linq.XAttribute("StrokeThickness", ActualLineWidth)));
            // The exported plate appears unless there is a single anchor without both margins
            // positive.
            if (!(NCol == 1 && NRow == 1) || R1 > 0 && R2 > 0)
            {
                Rect rect = new Rect(rectangleLeft - R1, rectangleTop - R2, Rectangle.Width + 2 * R1, Rectangle.Height + 2 * R2);
                dashbeton = "";
                System.Xml.Linq.XElement pathskarte = new System.Xml.Linq.XElement("Path",
                    new System.Xml.Linq.XAttribute("StrokeThickness", graphicsLineWidth.ToString(numberInfo)),
                    new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                    new System.Xml.Linq.XAttribute("StrokeDashCap", "Flat"),
                    new System.Xml.Linq.XAttribute("StrokeDashOffset", "0"),
                    new System.Xml.Linq.XAttribute("StrokeStartLineCap", "Flat"),
                    new System.Xml.Linq.XAttribute("StrokeEndLineCap", "Flat"),
                    new System.Xml.Linq.XAttribute("StrokeLineJoin", "Miter"),
                    new System.Xml.Linq.XAttribute("StrokeMiterLimit", "10")
                    );
                ExportBrush(pathskarte, "Stroke", new SolidColorBrush(ObjectColor));
                ExportBrush(pathskarte, "Fill", fillBrushPlate);
                System.Xml.Linq.XElement pathdatskarte = new System.Xml.Linq.XElement("Path.Data");
                pathskarte.Add(pathdatskarte);
                pathdatskarte.Add(new System.Xml.Linq.XElement("RectangleGeometry",
                new System.Xml.Linq.XAttribute("Rect", rect.ToString(numberInfo)),
                new System.Xml.Linq.XAttribute("RadiusX", "0"),
                new System.Xml.Linq.XAttribute("RadiusY", "0")
                ));

                xParent.Add(pathskarte);
            }
            // Ellipses are placed by a TranslateTransform of their top-left corner, so each offset
            // is the centre minus half the diameter.
            double diameter = 20;
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                // With FillHoles, a white 22-unit disc is written first and then the red 20-unit
                // anchor disc, so the red one lies on top.
                if (FillHoles)
                {
                    System.Xml.Linq.XElement eclipse = new System.Xml.Linq.XElement("Ellipse",
                                        new System.Xml.Linq.XAttribute("Height", (diameter + 2).ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Width", (diameter + 2).ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("RenderTransformOrigin", "0.5,0.5"),
                                        new System.Xml.Linq.XAttribute("Fill", "White"),
                                        new System.Xml.Linq.XAttribute("Stroke", "White"),
                                        new System.Xml.Linq.XAttribute("StrokeThickness", "0.5"));
                    System.Xml.Linq.XElement eclipsetranslatecontainercolumn = new System.Xml.Linq.XElement("Ellipse.RenderTransform");
                    System.Xml.Linq.XElement eclipsetranslatecolumn = new System.Xml.Linq.XElement("TranslateTransform",
                                        new System.Xml.Linq.XAttribute("X", (sortedXAnchorPts[i].X - (diameter + 2) / 2).ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Y", (sortedXAnchorPts[i].Y - (diameter + 2) / 2).ToString(numberInfo)));
                    eclipsetranslatecontainercolumn.Add(eclipsetranslatecolumn);
                    eclipse.Add(eclipsetranslatecontainercolumn);
                    xParent.Add(eclipse);

                    eclipse = new System.Xml.Linq.XElement("Ellipse",
                                       new System.Xml.Linq.XAttribute("Height", diameter.ToString(numberInfo)),
                                       new System.Xml.Linq.XAttribute("Width", diameter.ToString(numberInfo)),
                                       new System.Xml.Linq.XAttribute("RenderTransformOrigin", "0.5,0.5"),
                                       new System.Xml.Linq.XAttribute("Fill", (fillBrushAnchor as SolidColorBrush).Color.ToString()),
                                       new System.Xml.Linq.XAttribute("Stroke", (fillBrushAnchor as SolidColorBrush).Color.ToString()),
                                       new System.Xml.Linq.XAttribute("StrokeThickness", "0.5"));
                    eclipsetranslatecontainercolumn = new System.Xml.Linq.XElement("Ellipse.RenderTransform");
                    eclipsetranslatecolumn = new System.Xml.Linq.XElement("TranslateTransform",
                                        new System.Xml.Linq.XAttribute("X", (sortedXAnchorPts[i].X - diameter / 2).ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Y", (sortedXAnchorPts[i].Y - diameter / 2).ToString(numberInfo)));
                    eclipsetranslatecontainercolumn.Add(eclipsetranslatecolumn);
                    eclipse.Add(eclipsetranslatecontainercolumn);
                    xParent.Add(eclipse);
                }
                else
                {
                    // Slots are exported only for vectors at least 1 long. A square plus two
                    // circles offset ±10 form the slot, then the red anchor disc follows.
                    if (holevecs.Count > i && holevecs[i].Length >=1)
                    {
                        SolidColorBrush darkgraybrush = new SolidColorBrush(Colors.DarkGray);
                        Rect holeRect = new Rect(sortedXAnchorPts[i].X - 10, sortedXAnchorPts[i].Y - 10, 20, 20);
                        Point lholept = sortedXAnchorPts[i];
                        Point rholept = sortedXAnchorPts[i];
                        if (Math.Abs(holevecs[i].X) > 0.5)
                        {
                            lholept.X += 10;
                            rholept.X -= 10;
                        }
                        else if (Math.Abs(holevecs[i].Y) > 0.5)
                        {
                            lholept.Y += 10;
                            rholept.Y -= 10;
                        }
                        System.Xml.Linq.XElement pathdarkgray = new System.Xml.Linq.XElement("Path",
                        new System.Xml.Linq.XAttribute("StrokeThickness", graphicsLineWidth.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("StrokeDashArray", dashbeton),
                        new System.Xml.Linq.XAttribute("StrokeDashCap", "Flat"),
                        new System.Xml.Linq.XAttribute("StrokeDashOffset", "0"),
                        new System.Xml.Linq.XAttribute("StrokeStartLineCap", "Flat"),
                        new System.Xml.Linq.XAttribute("StrokeEndLineCap", "Flat"),
                        new System.Xml.Linq.XAttribute("StrokeLineJoin", "Miter"),
                        new System.Xml.Linq.XAttribute("StrokeMiterLimit", "10")
                        );
                        ExportBrush(pathdarkgray, "Stroke", new System.Windows.Media.SolidColorBrush(Colors.DarkGray));
                        ExportBrush(pathdarkgray, "Fill", darkgraybrush);
                        System.Xml.Linq.XElement pathdatdarkgray = new System.Xml.Linq.XElement("Path.Data");
                        pathdarkgray.Add(pathdatdarkgray);
                        pathdatdarkgray.Add(new System.Xml.Linq.XElement("RectangleGeometry",
                            new System.Xml.Linq.XAttribute("Rect", holeRect.ToString(numberInfo)),
                            new System.Xml.Linq.XAttribute("RadiusX", "0"),
                            new System.Xml.Linq.XAttribute("RadiusY", "0")
                            ));

                        xParent.Add(pathdarkgray);

                        System.Xml.Linq.XElement eclipse = new System.Xml.Linq.XElement("Ellipse",
                                        new System.Xml.Linq.XAttribute("Height", diameter.ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Width", diameter.ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("RenderTransformOrigin", "0.5,0.5"),
                                        new System.Xml.Linq.XAttribute("Fill", Colors.DarkGray.ToString()),
                                        new System.Xml.Linq.XAttribute("Stroke", Colors.DarkGray.ToString()),
                                        new System.Xml.Linq.XAttribute("StrokeThickness", "0.5"));
                        System.Xml.Linq.XElement eclipsetranslatecontainercolumn = new System.Xml.Linq.XElement("Ellipse.RenderTransform");
                        System.Xml.Linq.XElement eclipsetranslatecolumn = new System.Xml.Linq.XElement("TranslateTransform",
                                            new System.Xml.Linq.XAttribute("X", (lholept.X - diameter / 2).ToString(numberInfo)),
                                            new System.Xml.Linq.XAttribute("Y", (lholept.Y - diameter / 2).ToString(numberInfo)));
                        eclipsetranslatecontainercolumn.Add(eclipsetranslatecolumn);
                        eclipse.Add(eclipsetranslatecontainercolumn);
                        xParent.Add(eclipse);
                        eclipse = new System.Xml.Linq.XElement("Ellipse",
                                           new System.Xml.Linq.XAttribute("Height", diameter.ToString(numberInfo)),
                                           new System.Xml.Linq.XAttribute("Width", diameter.ToString(numberInfo)),
                                           new System.Xml.Linq.XAttribute("RenderTransformOrigin", "0.5,0.5"),
                                           new System.Xml.Linq.XAttribute("Fill", Colors.DarkGray.ToString()),
                                           new System.Xml.Linq.XAttribute("Stroke", Colors.DarkGray.ToString()),
                                           new System.Xml.Linq.XAttribute("StrokeThickness", "0.5"));
                        eclipsetranslatecontainercolumn = new System.Xml.Linq.XElement("Ellipse.RenderTransform");
                        eclipsetranslatecolumn = new System.Xml.Linq.XElement("TranslateTransform",
                                            new System.Xml.Linq.XAttribute("X", (rholept.X - diameter / 2).ToString(numberInfo)),
                                            new System.Xml.Linq.XAttribute("Y", (rholept.Y - diameter / 2).ToString(numberInfo)));
                        eclipsetranslatecontainercolumn.Add(eclipsetranslatecolumn);
                        eclipse.Add(eclipsetranslatecontainercolumn);
                        xParent.Add(eclipse);
                    }
                    System.Xml.Linq.XElement eclipsenormal = new System.Xml.Linq.XElement("Ellipse",
                                        new System.Xml.Linq.XAttribute("Height", diameter.ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Width", diameter.ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("RenderTransformOrigin", "0.5,0.5"),
                                        new System.Xml.Linq.XAttribute("Fill", (fillBrushAnchor as SolidColorBrush).Color.ToString()),
                                        new System.Xml.Linq.XAttribute("Stroke", (fillBrushAnchor as SolidColorBrush).Color.ToString()),
                                        new System.Xml.Linq.XAttribute("StrokeThickness", "0.5"));
                    System.Xml.Linq.XElement eclipsetranslatecontainercolumnnormal = new System.Xml.Linq.XElement("Ellipse.RenderTransform");
                    System.Xml.Linq.XElement eclipsetranslatecolumnnormal = new System.Xml.Linq.XElement("TranslateTransform",
                                        new System.Xml.Linq.XAttribute("X", (sortedXAnchorPts[i].X - diameter / 2).ToString(numberInfo)),
                                        new System.Xml.Linq.XAttribute("Y", (sortedXAnchorPts[i].Y - diameter / 2).ToString(numberInfo)));
                    eclipsetranslatecontainercolumnnormal.Add(eclipsetranslatecolumnnormal);
                    eclipsenormal.Add(eclipsetranslatecontainercolumnnormal);
                    xParent.Add(eclipsenormal);
                }
                // Cross lines through each anchor, 30 long, at half line width, as in Draw.
                Point beg = new Point(sortedXAnchorPts[i].X - 15.0, sortedXAnchorPts[i].Y);
                Point end = new Point(sortedXAnchorPts[i].X + 15.0, sortedXAnchorPts[i].Y);
                xParent.Add(new System.Xml.Linq.XElement("Line",
                        new System.Xml.Linq.XAttribute("X1", beg.X.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Y1", beg.Y.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("X2", end.X.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Y2", end.Y.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                        new System.Xml.Linq.XAttribute("StrokeThickness", (ActualLineWidth * 0.5).ToString(numberInfo))));
                beg = new Point(sortedXAnchorPts[i].X, sortedXAnchorPts[i].Y - 15.0);
                end = new Point(sortedXAnchorPts[i].X, sortedXAnchorPts[i].Y + 15.0);
                xParent.Add(new System.Xml.Linq.XElement("Line",
                        new System.Xml.Linq.XAttribute("X1", beg.X.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Y1", beg.Y.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("X2", end.X.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Y2", end.Y.ToString(numberInfo)),
                        new System.Xml.Linq.XAttribute("Stroke", ObjectColor.ToString()),
                        new System.Xml.Linq.XAttribute("StrokeThickness", (ActualLineWidth * 0.5).ToString(numberInfo))));
                Point ptAnchornr = sortedXAnchorPts[i];
                Point dimposAnchor = ptAnchornr;
                string dimtextAnchor = (i + 1).ToString();
                double fontSizeAnchor = 8;
                dimposAnchor.X += 10;
                // The label is moved down by a further font height plus 2 compared with Draw.
                dimposAnchor.Y += 10 + fontSizeAnchor + 2;
                SolidColorBrush whiteFillBrush = new SolidColorBrush(Colors.White);
                ExportText(xParent, dimposAnchor, dimtextAnchor, fontSizeAnchor, whiteFillBrush, 0.1);
            }
            // The coordinate and load symbols are exported at the centre of the anchor rectangle,
            // as in Draw.
            Point mid = new Point((Rectangle.Left + Rectangle.Right) / 2, (Rectangle.Top + Rectangle.Bottom) / 2);
            ExportUcsSymbol(xParent, mid);
            ExportLoadsSymbol(xParent, mid, nLoadToDraw, loadlist);
            double diminsetCmd = 15;
            double distdimCmd = 15;
            Rect dimRect = Rectangle;
            Point ptdimlt = new Point(rectangleLeft - deltaC3, rectangleTop - deltaC4);
            Point ptdimrt = new Point(rectangleRight + deltaC1, rectangleTop - deltaC4);
            Point ptdimlb = new Point(rectangleLeft - deltaC3, rectangleBottom + deltaC2);
            Point ptdimrb = new Point(rectangleRight + deltaC1, rectangleBottom + deltaC2);
            double l = ptdimlt.X;
            double r = dimRect.Left;
            double t = ptdimlt.Y - diminsetCmd;
            string textdim = "";
            Brush redTextBrush = new SolidColorBrush(Color.FromArgb(255, 255, 0, 0));

            if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
            {
                if (C3 > deltaC3)
                    textdim = "(" + C3.ToString("0.00") + ")";
                if (C3 < Cmin)
                    ExportXDimension(xParent, ptdimlt, l, r, t, 1, textdim, redTextBrush);
                else
                    ExportXDimension(xParent, ptdimlt, l, r, t, 1, textdim);
            }
            else
                ExportXDimension(xParent, ptdimlt, l, r, t, 1, "∞");
            // Same column scan as in Draw. It also refreshes dimS1Arr, so an export alone keeps
            // hit tests and corner drags current.
            dimS1Arr.Clear();
            dimS1Arr.Add(sortedXAnchorPts[0].X);
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                int s = i + 1;
                while (s < sortedXAnchorPts.Count)
                {
                    if (Math.Abs(sortedXAnchorPts[s].X - sortedXAnchorPts[i].X) < 0.01)
                    {
                        s++;
                        continue;
                    }
                    else
                    {
                        if (sortedXAnchorPts[s].X - sortedXAnchorPts[i].X - Smin < -0.01)
                            ExportXDimension(xParent, sortedXAnchorPts[i], sortedXAnchorPts[i].X, sortedXAnchorPts[s].X, t, 1, "", redTextBrush);
                        else
                            ExportXDimension(xParent, sortedXAnchorPts[i], sortedXAnchorPts[i].X, sortedXAnchorPts[s].X, t, 1);
                        dimS1Arr.Add(sortedXAnchorPts[s].X);
                        i = s - 1;
                        break;
                    }
                }
            }
            r = dimRect.Right;
            l = ptdimrt.X;
            if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
            {
                textdim = "";
                if (C1 > deltaC1)
                    textdim = "(" + C1.ToString("0.00") + ")";
                if (C1 < Cmin)
                    ExportXDimension(xParent, ptdimrt, r, l, t, 1, textdim, redTextBrush);
                else
                    ExportXDimension(xParent, ptdimrt, r, l, t, 1, textdim);
            }
            else
                ExportXDimension(xParent, ptdimrt, r, l, t, 1, "∞");
            // Vertical chain: top edge distance, row spacings, bottom edge distance, all at the X
            // held in t.
            r = ptdimrt.Y;
            l = dimRect.Top;
            t = ptdimrt.X + distdimCmd;
            textdim = "";
            if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
            {
                if (C4 > deltaC4)
                    textdim = "(" + C4.ToString("0.00") + ")";
                if (C4 < Cmin)
                    ExportYDimension(xParent, ptdimrb, r, l, t, 1, textdim, redTextBrush);
                else
                    ExportYDimension(xParent, ptdimrb, r, l, t, 1, textdim);
            }
            else
                ExportYDimension(xParent, ptdimrb, r, l, t, 1, "∞");
            dimS2Arr.Clear();
            dimS2Arr.Add(sortedYAnchorPts[0].Y);
            for (int i = 0; i < sortedYAnchorPts.Count; i++)
            {
                int s = i + 1;
                while (s < sortedYAnchorPts.Count)
                {
                    if (sortedYAnchorPts[s].Y - sortedYAnchorPts[i].Y > 0)
                    {
                        if (sortedYAnchorPts[s].Y - sortedYAnchorPts[i].Y - Smin < -0.01)
                            ExportYDimension(xParent, sortedYAnchorPts[i], sortedYAnchorPts[i].Y, sortedYAnchorPts[s].Y, t, 1, "", redTextBrush);
                        else
                            ExportYDimension(xParent, sortedYAnchorPts[i], sortedYAnchorPts[i].Y, sortedYAnchorPts[s].Y, t, 1);
                        dimS2Arr.Add(sortedYAnchorPts[s].Y);
                        i = s - 1;
                        break;
                    }
                    s++;
                }
            }
            r = dimRect.Bottom;
            l = ptdimrb.Y;
            if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
            {
                textdim = "";
                if (C2 > deltaC2)
                    textdim = "(" + C2.ToString("0.00") + ")";
                if (C2 < Cmin)
                    ExportYDimension(xParent, ptdimrb, r, l, t, 1, textdim, redTextBrush);
                else
                    ExportYDimension(xParent, ptdimrb, r, l, t, 1, textdim);
            }
            else
                ExportYDimension(xParent, ptdimrb, r, l, t, 1, "∞");
            // Plate width and height dimensions are exported together under the same condition as
            // the plate path.
            if (!(NCol == 1 && NRow == 1) || R1 > 0 && R2 > 0)
            {
                r = dimRect.Left - R1;
                l = dimRect.Right + R1;
                double rd2Pl = rectangleTop - diminsetCmd - r2;
                // t is recomputed because it currently holds the vertical chain's X. The plate
                // width dimension needs the horizontal chain line.
                t = ptdimlt.Y - diminsetCmd;
                if (Math.Abs(rd2Pl - t) < diminsetCmd)
                    rd2Pl = t - diminsetCmd;
                else if (Math.Abs(rectangleTop - deltaC4 - rd2Pl) < diminsetCmd)
                    rd2Pl = t - diminsetCmd;
                if (R1 < CSmin)
                    ExportXDimension(xParent, ptdimrt, r, l, rd2Pl, 1, "", redTextBrush);
                else
                    ExportXDimension(xParent, ptdimrt, r, l, rd2Pl, 1, "");
                r = dimRect.Top - R2;
                l = dimRect.Bottom + R2;
                // rd2Pl is reused for the X of the plate height dimension, with the same 15-unit
                // avoidance rule as Draw.
                rd2Pl = rectangleRight + distdimCmd + r1;
                t = ptdimrt.X + distdimCmd;
                if (Math.Abs(rd2Pl - t) < distdimCmd)
                    rd2Pl = t + distdimCmd;
                else if (Math.Abs(rd2Pl - rectangleRight - deltaC1) < distdimCmd)
                    rd2Pl = t + distdimCmd;
                if (R2 < CSmin)
                    ExportYDimension(xParent, dimRect.TopLeft, r, l, rd2Pl, 1, "", redTextBrush);
                else
                    ExportYDimension(xParent, dimRect.TopLeft, r, l, rd2Pl, 1, "");
            }

        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Returns true if the point is contained within the rectangle.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public override bool Contains(Point point)
        {
            // Hit area is the displayed concrete rectangle, using the same 250 cap as Draw.
            double deltaC1 = C1 - R1 > 250 ? 250 + R1 : C1;
            double deltaC2 = C2 - R2 > 250 ? 250 + R2 : C2;
            double deltaC3 = C3 - R1 > 250 ? 250 + R1 : C3;
            double deltaC4 = C4 - R2 > 250 ? 250 + R2 : C4;
            Point ucsTopLeft = new Point(Left - deltaC3, Top - deltaC4);
            Point ucsBotRight = new Point(Right + deltaC1, Bottom + deltaC2);
            Rect ucsrect = new Rect(ucsTopLeft, ucsBotRight);
            // When selected, any point inside the concrete rectangle hits.
            if (IsSelected)
            {
                return ucsrect.Contains(point);
            }
            else
            {
                // When not selected, the fill test or a band of ActualLineWidth around the outline
                // counts as a hit.
                RectangleGeometry rectGeo = new RectangleGeometry(ucsrect);
                return rectGeo.FillContains(point) ||
                    rectGeo.StrokeContains(new Pen(Brushes.Black, ActualLineWidth), point);
            }

        }

        /// <summary>
        /// Returns true if the rectangle intersects with the specified rectangle.
        /// </summary>
        /// <param name="rectangle"></param>
        /// <returns></returns>
        public override bool IntersectsWith(Rect rectangle)
        {
            // Intersection uses the base Rectangle (the anchor rectangle) rather than the concrete
            // area that Contains uses.
            RectangleGeometry rect1 = new RectangleGeometry(rectangle);
            RectangleGeometry rect2 = new RectangleGeometry(Rectangle);

            PathGeometry pg = Geometry.Combine(rect1, rect2, GeometryCombineMode.Intersect, null);

            return !pg.IsEmpty();
        }
        public override PropertiesGraphicsBase CreateSerializedObject()
        {
            return null;
        }

        /// <summary>
        /// Computes the rectangle and text of one dimension label using Draw's layout, so
        /// MakeHitDimTextTest can compare a point against it. S1 and S2 read dimS1Arr and dimS2Arr
        /// at the given index and index + 1, so the index must be below Count − 1.
        /// </summary>
        public Rect GetDimTextRectangle(DimDistType dimtyp, out string dimtxt, int indexS1 = 0, int indexS2 = 0)
        {
            double deltaC1 = C1 - R1 > 250 ? 250 + R1 : C1;
            double deltaC2 = C2 - R2 > 250 ? 250 + R2 : C2;
            double deltaC3 = C3 - R1 > 250 ? 250 + R1 : C3;
            double deltaC4 = C4 - R2 > 250 ? 250 + R2 : C4;
            Point ucsTopLeft = new Point(rectangleLeft - deltaC3, rectangleTop - deltaC4);
            Point ucsTopRight = new Point(rectangleRight + deltaC1, rectangleTop - deltaC4);
            Point ucsBottomLeft = new Point(rectangleLeft - deltaC3, rectangleBottom + deltaC2);
            Point ucsBottomRight = new Point(rectangleRight + deltaC1, rectangleBottom + deltaC2);
            double diminset = 15.0;
            double dist = 15.0;
            double l, r, t;
            string textdim = "";
            int fact = 1;
            switch (dimtyp)
            {
                // Horizontal labels use l and r as X ends and t as the line's Y. Vertical ones
                // (S2, C2, C4, R2) use l and r as Y ends and t as the line's X.
                case DimDistType.S1:
                    l = dimS1Arr[indexS1];
                    r = dimS1Arr[indexS1 + 1];
                    t = ucsTopLeft.Y - diminset;
                    break;
                case DimDistType.S2:
                    l = dimS2Arr[indexS2];
                    r = dimS2Arr[indexS2 + 1];
                    t = ucsTopRight.X + dist;
                    break;
                // Edge labels show "∞" for an unflagged edge, and the real value only when it
                // exceeds the capped drawn distance. Otherwise the measured length is used.
                case DimDistType.C1:
                    l = Rectangle.Right;
                    r = ucsTopRight.X;
                    t = ucsTopLeft.Y - diminset;
                    if ((edges & (int)eEdges.Right) != (int)eEdges.Right)
                        textdim = "∞";
                    else
                        textdim = C1 > deltaC1 ? C1.ToString("0.00") : "";
                    break;
                case DimDistType.C2:
                    l = Rectangle.Bottom;
                    r = ucsBottomRight.Y;
                    t = ucsTopRight.X + dist;
                    if ((edges & (int)eEdges.Bottom) != (int)eEdges.Bottom)
                        textdim = "∞";
                    else
                        textdim = C2 > deltaC2 ? C2.ToString("0.00") : "";
                    break;
                case DimDistType.C3:
                    l = ucsTopLeft.X;
                    r = Rectangle.Left;
                    t = ucsTopLeft.Y - diminset;
                    if ((edges & (int)eEdges.Left) != (int)eEdges.Left)
                        textdim = "∞";
                    else
                        textdim = C3 > deltaC3 ? C3.ToString("0.00") : "";
                    break;
                case DimDistType.C4:
                    l = ucsTopRight.Y;
                    r = Rectangle.Top;
                    t = ucsTopRight.X + dist;
                    if ((edges & (int)eEdges.Top) != (int)eEdges.Top)
                        textdim = "∞";
                    else
                        textdim = C4 > deltaC4 ? C4.ToString("0.00") : "";
                    break;
                // Plate label lines follow Draw's placement: moved to 15 beyond the chain line
                // when within 15 of it or of the concrete edge.
                case DimDistType.R1:
                    l = Rectangle.Left - R1;
                    r = Rectangle.Right + R1;
                    t = rectangleTop - diminset - r2;
                    if (Math.Abs(t - (ucsTopLeft.Y - diminset)) < diminset || Math.Abs(rectangleTop - deltaC4 - t) < diminset)
                        t = ucsTopLeft.Y - diminset - diminset;
                    break;
                case DimDistType.R2:
                    l = Rectangle.Top - R2;
                    r = Rectangle.Bottom + R2;
                    t = rectangleRight + dist + r1;
                    if (Math.Abs(t - (ucsTopRight.X + dist)) < dist || Math.Abs(t - rectangleRight - deltaC1) < dist)
                        t = ucsTopRight.X + dist + dist;
                    break;
                default:
                    l = 0;
                    r = 0;
                    t = 0;
                    dimtxt = "";
                    return new Rect();
            }
            double fontSize = 12;
            var typeface = new Typeface(new FontFamily(DrawToolsLib.Properties.Settings.Default.DefaultFontFamily), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal);
            // The default text is the measured length with one decimal, e.g. a 150 gap gives
            // "150.0". A non-empty textdim replaces it.
            string dimtext = (Math.Abs(r - l)).ToString("F1");
            if (textdim != "")
                dimtext = textdim;
            var formattedDimText = new FormattedText(dimtext, System.Globalization.CultureInfo.InvariantCulture, FlowDirection.LeftToRight, typeface, fontSize, null);
            double dimTextWidth = formattedDimText.Width + 2;
            // Horizontal labels are centred on the midpoint of l..r and sit just above the line at
            // t.
            Rect dimRect = new Rect((l + r) / 2 - dimTextWidth / 2, t - (fontSize + 2), dimTextWidth + 2, fontSize + 2);
            // Vertical labels are built centred on (t, mid), rotated 90° about that point and
            // shifted right by fontSize/2 + 1 = 7. Rect.Transform returns the bounding box, so
            // width and height swap. Example: width 30 at t = 400, mid = 75 gives about X
            // 400..414, Y 60..92.
            if (dimtyp == DimDistType.C2 || dimtyp == DimDistType.C4 || dimtyp == DimDistType.R2 || dimtyp == DimDistType.S2)
            {
                dimRect = new Rect(t - dimTextWidth / 2, (l + r) / 2 - (fontSize / 2 + 1), dimTextWidth + 2, fontSize + 2);
                RotateTransform rt = new RotateTransform(90, t, (l + r) / 2);
                TranslateTransform translate = new TranslateTransform((fontSize / 2 + 1) * fact, 0);
                TransformGroup tr = new TransformGroup();
                tr.Children.Add(rt);
                tr.Children.Add(translate);
                dimRect.Transform(tr.Value);
            }
            dimtxt = dimtext;
            return dimRect;
        }

        /// <summary>
        /// Widens column gap colIndex by deltaVal. It finds the first point on the next column in
        /// the X-ordered list and shifts that point and every later one, so all columns to the
        /// right move together and the left edge stays put. Example: columns [0,150,300] with
        /// colIndex 0 and delta 20 become [0,170,320], and rectangleRight grows by 20.
        /// </summary>
        public void UpdateS1At(int colIndex, double deltaVal)
        {
            // Index must name an existing gap in the last rebuilt dimS1Arr. Anything else is
            // ignored.
            if (colIndex < 0 || colIndex >= dimS1Arr.Count - 1)
                return;
            double rightVal = dimS1Arr[colIndex + 1];
            // If no point matches the next column's X within 0.01, indexSorted stays 0 and every
            // point shifts.
            int indexSorted = 0;
            for (int i = 0; i < sortedXAnchorPts.Count; i++)
            {
                if (Math.Abs(sortedXAnchorPts[i].X - rightVal) < 0.01)
                {
                    indexSorted = i;
                    break;
                }
            }
            for (int i = indexSorted; i < sortedXAnchorPts.Count; i++)
            {
                Point updPt = sortedXAnchorPts[i];
                updPt.X += deltaVal;
                sortedXAnchorPts[i] = updPt;
            }
            // The Y-sorted list is rebuilt from the shifted points. dimS1Arr is rebuilt on the next
            // draw.
            sortedYAnchorPts = new System.Collections.Generic.List<Point>(sortedXAnchorPts);
            sortedYAnchorPts.Sort(yxcompare);
            rectangleRight += deltaVal;
        }
        /// <summary>
        /// Row counterpart of UpdateS1At. It shifts all points from the next row downward in the
        /// Y-ordered list, then rebuilds and re-sorts the X-ordered list and moves the bottom edge.
        /// </summary>
        public void UpdateS2At(int rowIndex, double deltaVal)
        {
            if (rowIndex < 0 || rowIndex >= dimS2Arr.Count - 1)
                return;
            double rightVal = dimS2Arr[rowIndex + 1];
            int indexSorted = 0;
            for (int i = 0; i < sortedYAnchorPts.Count; i++)
            {
                if (Math.Abs(sortedYAnchorPts[i].Y - rightVal) < 0.01)
                {
                    indexSorted = i;
                    break;
                }
            }
            // This relies on the Y-ordered list keeping later rows after earlier ones, so shifting
            // from indexSorted onward moves exactly the rows below the gap.
            for (int i = indexSorted; i < sortedYAnchorPts.Count; i++)
            {
                Point updPt = sortedYAnchorPts[i];
                updPt.Y += deltaVal;
                sortedYAnchorPts[i] = updPt;
            }
            sortedXAnchorPts = new System.Collections.Generic.List<Point>(sortedYAnchorPts);
            sortedXAnchorPts.Sort(xycompare);
            rectangleBottom += deltaVal;
        }
        #endregion
    }
}
