namespace DrawToolsLib
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Xml.Linq;

    /// <summary>
    /// Base of the graphic objects that span a rectangle. It has the eight handles of the
    /// rectangle (1 top-left, 2 top, 3 top-right, 4 right, 5 bottom-right, 6 bottom, 7
    /// bottom-left, 8 left) and the helpers that draw and export dimensions, texts, the UCS
    /// symbol and the load symbols.
    /// </summary>
    public abstract class GraphicsRectangleBase : GraphicsBase
    {
        protected double rectangleLeft;
        protected double rectangleTop;
        protected double rectangleRight;
        protected double rectangleBottom;

        /// <summary>
        /// The font size of dimension texts. GraphicsAnchorGroup.GetDimTextRectangle gives the
        /// hit rectangles of the texts with the same size and place.
        /// </summary>
        const double dimFontSize = 12;

        /// <summary>
        /// The stroke of exported texts, as GraphicsAnchorGroup exports its anchor numbers.
        /// </summary>
        const double textStrokeThickness = 0.1;

        /// <summary>
        /// Numbers in markup take "." as decimal separator, whatever the current culture.
        /// </summary>
        static readonly NumberFormatInfo exportNumbers = new NumberFormatInfo { NumberDecimalSeparator = "." };

        public double Left
        {
            get { return rectangleLeft; }
        }

        public double Top
        {
            get { return rectangleTop; }
        }

        public double Right
        {
            get { return rectangleRight; }
        }

        public double Bottom
        {
            get { return rectangleBottom; }
        }

        /// <summary>
        /// The rectangle between the four edges, whichever edge lies left or on top.
        /// </summary>
        public Rect Rectangle
        {
            get { return new Rect(new Point(rectangleLeft, rectangleTop), new Point(rectangleRight, rectangleBottom)); }
        }

        public override int HandleCount
        {
            get { return 8; }
        }

        public override Point GetHandle(int handleNumber)
        {
            double midX = (rectangleLeft + rectangleRight) / 2;
            double midY = (rectangleTop + rectangleBottom) / 2;
            switch (handleNumber)
            {
                case 2:
                    return new Point(midX, rectangleTop);
                case 3:
                    return new Point(rectangleRight, rectangleTop);
                case 4:
                    return new Point(rectangleRight, midY);
                case 5:
                    return new Point(rectangleRight, rectangleBottom);
                case 6:
                    return new Point(midX, rectangleBottom);
                case 7:
                    return new Point(rectangleLeft, rectangleBottom);
                case 8:
                    return new Point(rectangleLeft, midY);
                default:
                    return new Point(rectangleLeft, rectangleTop);
            }
        }

        public override Cursor GetHandleCursor(int handleNumber)
        {
            switch (handleNumber)
            {
                case 1:
                case 5:
                    return Cursors.SizeNWSE;
                case 3:
                case 7:
                    return Cursors.SizeNESW;
                case 2:
                case 6:
                    return Cursors.SizeNS;
                case 4:
                case 8:
                    return Cursors.SizeWE;
                default:
                    return HelperFunctions.DefaultCursor;
            }
        }

        public override int MakeHitTest(Point point)
        {
            if (IsSelected)
            {
                for (int i = 1; i <= HandleCount; i++)
                    if (GetHandleRectangle(i).Contains(point))
                        return i;
            }
            if (Contains(point))
                return 0;
            return -1;
        }

        public override void Move(double deltaX, double deltaY)
        {
            rectangleLeft += deltaX;
            rectangleRight += deltaX;
            rectangleTop += deltaY;
            rectangleBottom += deltaY;
            RefreshDrawing();
        }

        #region Dimensions
        /// <summary>
        /// Draws a horizontal dimension from x = from to x = to on the line y = offset. Short
        /// extension lines point from it toward pt, the measured side. The text is the length to
        /// one decimal unless text is given; it stands above the line for dir 1 and below it for
        /// dir -1.
        /// </summary>
        protected void DrawXDimension(DrawingContext drawingContext, Point pt, double from, double to, double offset, int dir, string text = "", Brush textBrush = null)
        {
            DrawParts(drawingContext, DimensionParts(pt.Y, from, to, offset, dir, text, textBrush, dimFontSize, false));
        }

        /// <summary>
        /// Draws a vertical dimension from y = from to y = to on the line x = offset, with extension
        /// lines toward pt. The text runs down along the line, right of it for dir 1 and left of it
        /// for dir -1.
        /// </summary>
        protected void DrawYDimension(DrawingContext drawingContext, Point pt, double from, double to, double offset, int dir, string text = "", Brush textBrush = null)
        {
            DrawParts(drawingContext, DimensionParts(pt.X, from, to, offset, dir, text, textBrush, dimFontSize, true));
        }

        /// <summary>
        /// Writes the dimension that DrawXDimension draws as markup; the text is scaled by the
        /// dimension text scale of the export.
        /// </summary>
        protected void ExportXDimension(XElement xParent, Point pt, double from, double to, double offset, int dir, string text = "", Brush textBrush = null)
        {
            ExportParts(xParent, DimensionParts(pt.Y, from, to, offset, dir, text, textBrush, dimFontSize * dimtextscale, false));
        }

        /// <summary>
        /// Writes the dimension that DrawYDimension draws as markup.
        /// </summary>
        protected void ExportYDimension(XElement xParent, Point pt, double from, double to, double offset, int dir, string text = "", Brush textBrush = null)
        {
            ExportParts(xParent, DimensionParts(pt.X, from, to, offset, dir, text, textBrush, dimFontSize * dimtextscale, true));
        }

        /// <summary>
        /// The dimension line, one extension line and one tick at each end, and the text. It is
        /// laid out along X; a vertical dimension swaps X and Y of every point and turns the text
        /// by 90°.
        /// </summary>
        private SymbolParts DimensionParts(double measured, double from, double to, double offset, int dir, string text, Brush textBrush, double fontSize, bool vertical)
        {
            SymbolParts parts = new SymbolParts(ObjectColor);
            double side = measured < offset ? -1 : 1;
            parts.AddLine(new Point(from, offset), new Point(to, offset));
            foreach (double x in new[] { from, to })
            {
                parts.AddLine(new Point(x, offset + side * 10), new Point(x, offset - side * 3));
                parts.AddLine(new Point(x - 3, offset + 3), new Point(x + 3, offset - 3));
            }
            if (vertical)
            {
                for (int i = 0; i < parts.Lines.Count; i++)
                    parts.Lines[i] = new[] { new Point(parts.Lines[i][0].Y, parts.Lines[i][0].X), new Point(parts.Lines[i][1].Y, parts.Lines[i][1].X) };
            }

            if (text == "")
                text = Math.Abs(to - from).ToString("F1");
            Brush brush = textBrush ?? new SolidColorBrush(ObjectColor);
            FormattedText formattedText = CreateText(text, fontSize, FontStyles.Normal, FontWeights.Normal, brush);
            double textWidth = formattedText.Width + 2;
            double mid = (from + to) / 2;
            if (!vertical)
            {
                parts.AddText(formattedText, new Point(mid - textWidth / 2, dir >= 0 ? offset - (fontSize + 2) : offset), brush);
            }
            else
            {
                // Centred on the line, turned about its centre, then moved half a line to the
                // side of dir.
                parts.AddText(formattedText, new Point(offset - textWidth / 2, mid - (fontSize / 2 + 1)), brush);
                TransformGroup turn = new TransformGroup();
                turn.Children.Add(new RotateTransform(90, offset, mid));
                turn.Children.Add(new TranslateTransform((fontSize / 2 + 1) * dir, 0));
                parts.TextTransform = turn;
            }
            return parts;
        }
        #endregion

        #region Texts and brushes
        /// <summary>
        /// Writes a brush of an element: a solid colour as the attribute, an image brush as a
        /// property element holding the image's URI.
        /// </summary>
        protected void ExportBrush(XElement element, string attributeName, Brush brush)
        {
            SolidColorBrush solid = brush as SolidColorBrush;
            if (solid != null)
            {
                element.SetAttributeValue(attributeName, solid.Color.ToString());
                return;
            }
            ImageBrush image = brush as ImageBrush;
            BitmapImage bitmap = image == null ? null : image.ImageSource as BitmapImage;
            if (bitmap != null && bitmap.UriSource != null)
                element.Add(new XElement(element.Name.LocalName + "." + attributeName,
                    new XElement("ImageBrush", new XAttribute("ImageSource", bitmap.UriSource.ToString()))));
        }

        /// <summary>
        /// Writes a text as a path of its outline. pt is the middle of the text's lower edge, one
        /// line (fontSize + 2) below the top where Draw places the same text.
        /// </summary>
        protected void ExportText(XElement xParent, Point pt, string text, double fontSize, Brush brush, double strokeThickness)
        {
            FormattedText formattedText = CreateText(text, fontSize, FontStyles.Normal, FontWeights.Normal, brush);
            Point origin = new Point(pt.X - (formattedText.Width + 2) / 2, pt.Y - (fontSize + 2));
            xParent.Add(TextElement(formattedText, origin, Transform.Identity, brush, strokeThickness));
        }

        private FormattedText CreateText(string text, double fontSize, FontStyle style, FontWeight weight, Brush brush)
        {
            Typeface typeface = new Typeface(new FontFamily(DrawToolsLib.Properties.Settings.Default.DefaultFontFamily), style, weight, FontStretches.Normal);
            return new FormattedText(text, CultureInfo.InvariantCulture, FlowDirection.LeftToRight, typeface, fontSize, brush);
        }

        private XElement TextElement(FormattedText formattedText, Point origin, Transform transform, Brush brush, double strokeThickness)
        {
            PathGeometry outline = PathGeometry.CreateFromGeometry(formattedText.BuildGeometry(origin));
            XElement path = new XElement("Path",
                new XAttribute("Data", outline.ToString(exportNumbers)),
                new XAttribute("StrokeThickness", strokeThickness.ToString(exportNumbers)));
            ExportBrush(path, "Fill", brush);
            ExportBrush(path, "Stroke", brush);
            if (!transform.Value.IsIdentity)
                path.Add(new XElement("Path.RenderTransform",
                    new XElement("MatrixTransform", new XAttribute("Matrix", transform.Value.ToString(exportNumbers)))));
            return path;
        }
        #endregion

        #region UCS and load symbols
        /// <summary>
        /// Draws the axes x (right) and y (up) of the coordinate system at pt.
        /// </summary>
        protected void DrawUcsSymbol(DrawingContext drawingContext, Point pt)
        {
            DrawParts(drawingContext, UcsParts(pt));
        }

        protected void ExportUcsSymbol(XElement xParent, Point pt)
        {
            ExportParts(xParent, UcsParts(pt));
        }

        /// <summary>
        /// Draws the first nLoadToDraw loads of the list (Nd, Vx, Vy, Mx, My, Mz) at pt, each with
        /// its value where GraphicsAnchorGroup.MakeHitDimTextTest looks for it. A zero load is
        /// left out.
        /// </summary>
        protected void DrawLoadsSymbol(DrawingContext drawingContext, Point pt, int nLoadToDraw, List<double> loads)
        {
            DrawParts(drawingContext, LoadParts(pt, nLoadToDraw, loads));
        }

        protected void ExportLoadsSymbol(XElement xParent, Point pt, int nLoadToDraw, List<double> loads)
        {
            ExportParts(xParent, LoadParts(pt, nLoadToDraw, loads));
        }

        private SymbolParts UcsParts(Point pt)
        {
            SymbolParts parts = new SymbolParts(ObjectColor);
            Brush brush = new SolidColorBrush(ObjectColor);
            parts.AddArrow(pt, new Point(pt.X + 20, pt.Y), false);
            parts.AddArrow(pt, new Point(pt.X, pt.Y - 20), false);
            parts.AddText(CreateText("x", 8, FontStyles.Normal, FontWeights.Normal, brush), new Point(pt.X + 20, pt.Y - 12), brush);
            parts.AddText(CreateText("y", 8, FontStyles.Normal, FontWeights.Normal, brush), new Point(pt.X - 8, pt.Y - 28), brush);
            return parts;
        }

        /// <summary>
        /// Nd is a circle, with a dot for tension and a cross for compression. Vx and Vy are
        /// arrows along +x and +y, Mx and My double arrows on the -x and -y side pointing along
        /// their axes, Mz an arc turning counter-clockwise when positive. A negative load turns
        /// its arrow round.
        /// </summary>
        private SymbolParts LoadParts(Point mid, int nLoadToDraw, List<double> loads)
        {
            SymbolParts parts = new SymbolParts(Colors.Blue);
            Brush brush = new SolidColorBrush(Colors.Blue);
            double plateWidth = 40;
            double plateHeight = 10;
            double fontSize = 12;
            Vector[] sides = { new Vector(0, 0), new Vector(1, 0), new Vector(0, -1), new Vector(-1, 0), new Vector(0, 1) };
            for (int i = 0; i < Math.Min(nLoadToDraw, loads.Count) && i < 6; i++)
            {
                double load = loads[i];
                if (load == 0)
                    continue;
                FormattedText formattedText = CreateText(load.ToString("#.#"), fontSize, FontStyles.Oblique, FontWeights.Thin, brush);
                double textWidth = formattedText.Width + 2;
                Point textPos;
                if (i == 0)
                {
                    parts.AddCircle(mid, plateHeight / 2);
                    if (load > 0)
                        parts.AddCircle(mid, 1);
                    else
                    {
                        parts.AddLine(new Point(mid.X - 3.5, mid.Y - 3.5), new Point(mid.X + 3.5, mid.Y + 3.5));
                        parts.AddLine(new Point(mid.X - 3.5, mid.Y + 3.5), new Point(mid.X + 3.5, mid.Y - 3.5));
                    }
                    textPos = new Point(mid.X + plateHeight / 4, mid.Y - plateHeight / 4 - fontSize);
                }
                else if (i < 5)
                {
                    // Moments point along their axis, which is opposite to the side they are drawn on.
                    Vector side = sides[i];
                    Point start = mid + side * 8;
                    Point end = mid + side * plateWidth;
                    bool towardEnd = (load > 0) == (i < 3);
                    parts.AddArrow(towardEnd ? start : end, towardEnd ? end : start, i >= 3);
                    if (i == 1)
                        textPos = new Point(mid.X + plateWidth - textWidth, mid.Y + 2);
                    else if (i == 2)
                        textPos = new Point(mid.X + 2, mid.Y - plateWidth);
                    else if (i == 3)
                        textPos = new Point(mid.X - plateWidth, mid.Y + 2);
                    else
                        textPos = new Point(mid.X - textWidth, mid.Y + plateWidth - fontSize);
                }
                else
                {
                    // A 270° arc of radius plateWidth / 2, from 30° to 300° counter-clockwise.
                    double radius = plateWidth / 2;
                    Point previous = mid + ArcOffset(30, radius);
                    for (int step = 1; step <= 12; step++)
                    {
                        Point next = mid + ArcOffset(30 + step * 22.5, radius);
                        parts.AddLine(previous, next);
                        previous = next;
                    }
                    double headAngle = load > 0 ? 300 : 30;
                    double tangent = load > 0 ? 1 : -1;
                    Vector direction = new Vector(-Math.Sin(headAngle * Math.PI / 180), -Math.Cos(headAngle * Math.PI / 180)) * tangent;
                    parts.AddHead(mid + ArcOffset(headAngle, radius), direction);
                    textPos = new Point(mid.X - plateHeight - textWidth - 2, mid.Y - plateWidth / 2 - fontSize);
                }
                parts.AddText(formattedText, textPos, brush);
            }
            return parts;
        }

        /// <summary>
        /// The point at the given angle (degrees, counter-clockwise from +x) on a circle, on the
        /// screen where y runs down.
        /// </summary>
        private static Vector ArcOffset(double angle, double radius)
        {
            double radian = angle * Math.PI / 180;
            return new Vector(Math.Cos(radian) * radius, -Math.Sin(radian) * radius);
        }
        #endregion

        #region Drawing and writing the parts
        private void DrawParts(DrawingContext drawingContext, SymbolParts parts)
        {
            Pen pen = new Pen(new SolidColorBrush(parts.Color), ActualLineWidth * 0.5);
            foreach (Point[] line in parts.Lines)
                drawingContext.DrawLine(pen, line[0], line[1]);
            drawingContext.PushTransform(parts.TextTransform);
            for (int i = 0; i < parts.Texts.Count; i++)
                drawingContext.DrawText(parts.Texts[i], parts.TextOrigins[i]);
            drawingContext.Pop();
        }

        private void ExportParts(XElement xParent, SymbolParts parts)
        {
            foreach (Point[] line in parts.Lines)
                xParent.Add(new XElement("Line",
                    new XAttribute("X1", line[0].X.ToString(exportNumbers)),
                    new XAttribute("Y1", line[0].Y.ToString(exportNumbers)),
                    new XAttribute("X2", line[1].X.ToString(exportNumbers)),
                    new XAttribute("Y2", line[1].Y.ToString(exportNumbers)),
                    new XAttribute("Stroke", parts.Color.ToString()),
                    new XAttribute("StrokeThickness", (ActualLineWidth * 0.5).ToString(exportNumbers))));
            for (int i = 0; i < parts.Texts.Count; i++)
                xParent.Add(TextElement(parts.Texts[i], parts.TextOrigins[i], parts.TextTransform, parts.TextBrushes[i], textStrokeThickness));
        }

        /// <summary>
        /// The lines and texts of a dimension or symbol, in one colour; the texts share one
        /// transform.
        /// </summary>
        private sealed class SymbolParts
        {
            public readonly Color Color;
            public readonly List<Point[]> Lines = new List<Point[]>();
            public readonly List<FormattedText> Texts = new List<FormattedText>();
            public readonly List<Point> TextOrigins = new List<Point>();
            public readonly List<Brush> TextBrushes = new List<Brush>();
            public Transform TextTransform = Transform.Identity;

            public SymbolParts(Color color)
            {
                Color = color;
            }

            public void AddLine(Point from, Point to)
            {
                Lines.Add(new[] { from, to });
            }

            public void AddText(FormattedText text, Point origin, Brush brush)
            {
                Texts.Add(text);
                TextOrigins.Add(origin);
                TextBrushes.Add(brush);
            }

            /// <summary>
            /// A shaft with a head at its end; a double head for a moment.
            /// </summary>
            public void AddArrow(Point from, Point to, bool doubleHead)
            {
                AddLine(from, to);
                Vector direction = to - from;
                direction.Normalize();
                AddHead(to, direction);
                if (doubleHead)
                    AddHead(to - direction * 4, direction);
            }

            /// <summary>
            /// Two strokes of length 6 back from the tip, 25° either side of the direction.
            /// </summary>
            public void AddHead(Point tip, Vector direction)
            {
                foreach (double angle in new[] { 25.0, -25.0 })
                {
                    Vector back = direction * -6 * new RotateTransform(angle).Value;
                    AddLine(tip, tip + back);
                }
            }

            public void AddCircle(Point centre, double radius)
            {
                for (int i = 0; i < 16; i++)
                    AddLine(centre + ArcOffset(i * 22.5, radius), centre + ArcOffset((i + 1) * 22.5, radius));
            }
        }
        #endregion
    }
}
