/*
 * Draws an image-filled rectangle whose four sides each become either a thick solid edge or a
 * thinner dash pattern that overshoots the corners, chosen by bit flags, and writes the same
 * picture as XML Path and Line elements. The rectangle's width is kept equal to c1 + aW + c3 and
 * its height to c2 + aH + c4. The constructor sets this up, and MoveHandleTo restores it after a
 * flagged side is dragged by recomputing one margin. Draw and Export follow the same order: the
 * filled rectangle, then the four side lines, then up to four dimensions anchored at inner points
 * derived from the margins.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows;
using System.Windows.Media;
using System.Xml.Linq;
using System.Xml;

namespace DrawToolsLib
{
    /// <summary>
    /// The base rectangle fields are written directly here and in MoveHandleTo, and Draw, Contains
    /// and Export read the shape back through Rectangle, Left, Top, Right and Bottom.
    /// </summary>
    public class GraphicsConcretBasement : GraphicsRectangleBase
    {

        #region Private Variables

		/// <summary>
		/// The c1 member.
		/// </summary>
		private double c1;

		/// <summary>
		/// The c2 member.
		/// </summary>
		private double c2;

		/// <summary>
		/// The c3 member.
		/// </summary>
		private double c3;

		/// <summary>
		/// The c4 member.
		/// </summary>
		private double c4;

		/// <summary>
		/// The aW member.
		/// </summary>
		private double aW;

		/// <summary>
		/// The aH member.
		/// </summary>
		private double aH;

		/// <summary>
		/// The fill brush.
		/// </summary>
		private System.Windows.Media.Brush fillBrush = null;

		/// <summary>
		/// The edges flags.
		/// </summary>
		private int edges = 0;


		#endregion

	    /// <summary>
	    /// This is how far, in drawing units, the dashed line of an unflagged side overshoots each
	    /// corner, in both Draw and Export. For example, with Left 0 and Right 410 an unflagged top
	    /// line runs from -30 to 440.
	    /// </summary>
	    private double ext = 30.0;

		/// <summary>  /// Creates a concrete basement with the given dimensions.  /// </summary>
		public GraphicsConcretBasement(double left, double top, double dC1, double dC2, 
			double dC3, double dC4, double dW, double dH, int nEd, double lineWidth, Color objectColor, double actualScale)
		{
			this.rectangleLeft = left;
			this.rectangleTop = top;
			// The width is the sum of two horizontal margins and the inner width; with the
			// defaults, 0 + 100 + 210 + 100 gives Right = 410.
			this.rectangleRight = left + dC1 + dW + dC3;
			// The height is built the same way from c2, the inner height and c4, so the defaults
			// also give Bottom = 410.
			this.rectangleBottom = top + dC2 + dH + dC4;
			this.c1 = dC1;
			this.c2 = dC2;
			this.c3 = dC3;
			this.c4 = dC4;
			this.aW = dW;
			this.aH = dH;
			// These flags are tested against eEdges values. A set bit makes that side draggable,
			// draws it thick and enables its dimension; zero leaves all four sides dashed with no
			// dimensions.
			edges = nEd;
			this.graphicsLineWidth = lineWidth;
			this.graphicsObjectColor = objectColor;
			this.graphicsActualScale = actualScale;

			// The fill is an image brush loaded from a pack URI, so building an instance depends
			// on that application resource being available.
			ImageBrush ib = new ImageBrush();
			ib.ImageSource = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txBeton.jpg"));
			this.fillBrush = ib;
		}

		/// <summary>
		/// The default instance sits at the origin with every margin 100 and an inner size of 210,
		/// giving a 410 by 410 rectangle with no flagged sides.
		/// </summary>
		public GraphicsConcretBasement()
			: this(0.0, 0.0, 100.0, 100.0, 100.0, 100.0, 210.0, 210.0, 0, 1.0, Colors.Black,  1.0)
		{
		}

		/// <summary>
		/// Setting a margin through these properties does not move any rectangle edge, so the
		/// caller must adjust the bounds to keep the width and height sums.
		/// </summary>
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

		/// <summary>
		/// New flags take effect on the next draw, export or handle drag; nothing is refreshed
		/// here.
		/// </summary>
		public int Edges
		{
			get { return edges; }
			set { edges = value; }
		}

		/// <summary>
		/// Draw and Export both use this brush; in Draw a null brush leaves the rectangle unfilled.
		/// </summary>
		public System.Windows.Media.Brush FillBrush
		{
			get { return fillBrush; }
			set { fillBrush = value; }
		}

		/// <summary>  /// Moves the handle to the specified point.  /// </summary>
		public override void MoveHandleTo(Point point, int handleNumber)
		{
            // The cases show the handle layout: 1 top-left, 2 top, 3 top-right, 4 right, 5
            // bottom-right, 6 bottom, 7 bottom-left and 8 left. A side moves only when its flag is
            // set, and each moved side recomputes one margin from the new size so the sums still
            // hold.
            switch (handleNumber)
            {
                case 1:
					if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
					{
						rectangleLeft = point.X;
						// Left drags are absorbed by c3. For example, dragging Left from 0 to -50
						// on the default shape makes the width 460, so c3 becomes 460 - 210 - 100
						// = 150 while c1 keeps its value.
						c3 = this.Rectangle.Width - aW - c1;
					}
					if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
					{
						rectangleTop = point.Y;
						// Top drags recompute c4 from the new height with c2 fixed. If the flag is
						// clear, the bounds and margins stay unchanged.
						c4 = this.Rectangle.Height - aH - c2;
					}
                    break;
                case 2:
					if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
					{
						rectangleTop = point.Y;
						c4 = this.Rectangle.Height - aH - c2;
					}
                    break;
                case 3:
					if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
					{
						rectangleTop = point.Y;
						c4 = this.Rectangle.Height - aH - c2;
					}
					if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
					{
						rectangleRight = point.X;
						// Right drags recompute c1 from the new width, keeping c3 as it is.
						c1 = this.Rectangle.Width - aW - c3;
					}
                    break;
                case 4:
					if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
					{
						rectangleRight = point.X;
						c1 = this.Rectangle.Width - aW - c3;
					}
                    break;
                case 5:
					if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
					{
						rectangleRight = point.X;
						c1 = this.Rectangle.Width - aW - c3;
					}
					if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
					{
						// Bottom drags recompute c2 from the new height, keeping c4 as it is.
						rectangleBottom = point.Y;
						c2 = this.Rectangle.Height - aH - c4;
					}
                    break;
                case 6:
					if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
					{
						rectangleBottom = point.Y;
						c2 = this.Rectangle.Height - aH - c4;
					}
                    break;
                case 7:
					if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
					{
						rectangleLeft = point.X;
						c3 = this.Rectangle.Width - aW - c1;
					}
					if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
					{
						rectangleBottom = point.Y;
						c2 = this.Rectangle.Height - aH - c4;
					}
                    break;
                case 8:
					if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
					{
						rectangleLeft = point.X;
						c3 = this.Rectangle.Width - aW - c1;
					}
                    break;
            }
            // The shape is refreshed even when no flag matched or the handle number is outside 1
            // to 8, in which case nothing has changed.
            RefreshDrawing();
		}    

		/// <summary>  /// Draws the rectangle using the specified drawing context.  /// </summary>
		/// <param name="drawingContext">The drawing context to use.</param>
		public override void Draw(DrawingContext drawingContext)
		{
			if (drawingContext == null)
			{
				throw new ArgumentNullException("drawingContext");
			}
			else
			{
				// The fill uses a transparent pen so that only the brush shows; the visible sides
				// are the separate lines drawn below.
				drawingContext.DrawRectangle(fillBrush, new Pen(new SolidColorBrush(Colors.Transparent), ActualLineWidth), this.Rectangle);
				// Flagged sides use a solid pen four times the line width.
				Pen penE = new Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth * 4);
				Pen pen = new Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth);
				// The dash pattern is given in multiples of the pen thickness: a 20 dash, a 10
				// gap, a zero-length dash and another 10 gap.
				DashStyle dash = new DashStyle();
				dash.Dashes.Add(20.0);
				dash.Dashes.Add(10.0);
				dash.Dashes.Add(0.0);
				dash.Dashes.Add(10.0);
				pen.DashStyle = dash;
				Point p1 = new Point(Left, Top);
				Point p2 = new Point(Right, Top);
				Point p3 = new Point(Left, Bottom);
				Point p4 = new Point(Right, Bottom);
				Vector hor = new Vector(ext, 0.0);
				Vector vert = new Vector(0.0, ext);

				// Each side is tested on its own flag. A set flag draws the thick line exactly
				// between the two corners; a clear flag draws the dashed line extended by ext past
				// both ends.
				if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
					drawingContext.DrawLine(penE, p1, p2);
				else
					drawingContext.DrawLine(pen, p1 - hor, p2 + hor);
				if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
					drawingContext.DrawLine(penE, p3, p4);
				else
					drawingContext.DrawLine(pen, p3 - hor, p4 + hor);
				if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
					drawingContext.DrawLine(penE, p1, p3);
				else
					drawingContext.DrawLine(pen, p1 - vert, p3 + vert);
				if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
					drawingContext.DrawLine(penE, p2, p4);
				else
					drawingContext.DrawLine(pen, p2 - vert, p4 + vert);

				double hTextOfs = 15;
				double vTextOfs = 15;

				Rect r = this.Rectangle;
				// pr is offset from the top-left corner by (c3, c4), and pr3 is offset back from
				// the bottom-right corner by (c1, c2). With the defaults these are (100,100) and
				// (310,310).
				Point pr = new Point(rectangleLeft + c3, rectangleTop + c4);
				Point pr1 = new Point(rectangleRight - c1, rectangleTop + c4);
				Point pr2 = new Point(rectangleLeft + c3, rectangleBottom - c2);
				Point pr3 = new Point(rectangleRight - c1, rectangleBottom - c2);

				// Each dimension is tied to a side flag. Left measures from the left edge to pr.X,
				// 15 above the top; Top measures from the top edge to pr.Y, 15 left of the shape;
				// Right measures from the right edge to pr3.X, 15 below; Bottom measures from
				// pr3.Y to the bottom, 15 to the right.
				double dimFrom = r.Left;
				double dimTo = pr.X;
				double dimOffset = rectangleTop - hTextOfs;
				if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
					DrawXDimension(drawingContext, pr, dimFrom, dimTo, dimOffset, 1);
				dimFrom = r.Top;
				dimTo = pr.Y;
				dimOffset = rectangleLeft - vTextOfs;
				if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
					DrawYDimension(drawingContext, pr, dimFrom, dimTo, dimOffset, -1);
				dimFrom = r.Right;
				dimTo = pr3.X;
				dimOffset = rectangleBottom + hTextOfs;
				if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
					DrawXDimension(drawingContext, pr3, dimFrom, dimTo, dimOffset, -1);
				dimFrom = pr3.Y;
				dimTo = r.Bottom;
				dimOffset = rectangleRight + vTextOfs;
				if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
					DrawYDimension(drawingContext, pr3, dimFrom, dimTo, dimOffset, 1);

				// Let the base class draw any tracking handles if we are selected.
				base.Draw(drawingContext);
			}
		}

		/// <summary>  /// Gets a value indicating whether the object contains the specified point.  /// </summary>
		/// <param name="point">The point to evaluate.</param>
		/// <returns>True if the point is contained in the object, otherwise false.</returns>
		public override bool Contains(Point point)
		{
			// When selected, the object is hit anywhere inside the rectangle. When not selected,
			// it tests the fill or a stroke of ActualLineWidth, which also accepts points within
			// half that width outside the edge.
			if (IsSelected)
			{
				// When selected, test against the actual rectangle.
				return Rectangle.Contains(point);
			}
			else
			{
				RectangleGeometry rg = new RectangleGeometry(this.Rectangle); 
				return (rg.FillContains(point) || rg.StrokeContains(new System.Windows.Media.Pen(Brushes.Black, this.ActualLineWidth), point));
			}
		}

		/// <summary>  /// Rectangle intersection  /// </summary>
		/// <param name="rectangle">The rectangle to test.</param>
		public override bool IntersectsWith(Rect rectangle)
		{
			// Returns true when the geometric intersection of the given rectangle and this shape's
			// rectangle is not empty.
			RectangleGeometry r1 = new RectangleGeometry(rectangle);
			RectangleGeometry r2 = new RectangleGeometry(this.Rectangle);
			PathGeometry p = System.Windows.Media.Geometry.Combine(r1, r2, GeometryCombineMode.Intersect, null);
			if (!p.IsEmpty())
				return true;
			return false;
		}

		/// <summary>  /// Creates a serialized representation of the object.  /// </summary>
		/// <returns>The PropertiesGraphicsBase containing the serialized data.</returns>
		public override PropertiesGraphicsBase CreateSerializedObject()
		{
			// Returns null, so this shape supplies no serialized properties object.
			return (null);
		}

		/// <summary>  /// Exports to XML format.  /// </summary>
		public override void Export(System.Xml.Linq.XElement xParent, double dDimTextScale = 1.0)
		{
			// A fixed dot decimal separator makes the numbers formatted with nfi independent of
			// the current culture.
			NumberFormatInfo nfi = new NumberFormatInfo();
			nfi.NumberDecimalSeparator = ".";

			// The scale is stored on the instance before the dimension export calls at the end
			// run.
			dimtextscale = dDimTextScale;
			string sDash = "";
			XElement xPath = new XElement("Path",
				new XAttribute("StrokeThickness", graphicsLineWidth.ToString(nfi)),
				new XAttribute("StrokeDashArray", sDash),
				new XAttribute("StrokeDashCap", "Flat"),
				new XAttribute("StrokeDashOffset", "0"),
				new XAttribute("StrokeStartLineCap", "Flat"),
				new XAttribute("StrokeEndLineCap", "Flat"),
				new XAttribute("StrokeLineJoin", "Miter"),
				new XAttribute("StrokeMiterLimit", "10")
				);
			// The Path element mirrors Draw's first step: a transparent stroke, the fill brush,
			// and the rectangle with zero corner radii.
			ExportBrush(xPath, "Stroke", new SolidColorBrush(Colors.Transparent));
			ExportBrush(xPath, "Fill", this.FillBrush);
			XElement xData = new XElement("Path.Data");
			xPath.Add(xData);
			xData.Add(new XElement("RectangleGeometry",
				new XAttribute("Rect", this.Rectangle.ToString(nfi)),
				new XAttribute("RadiusX", "0"),
				new XAttribute("RadiusY", "0")
				));
			xParent.Add(xPath);

			Point p1 = new Point(Left, Top);
			Point p2 = new Point(Right, Top);
			Point p3 = new Point(Left, Bottom);
			Point p4 = new Point(Right, Bottom);
			Vector hor = new Vector(ext, 0.0);
			Vector vert = new Vector(0.0, ext);

			// The Line elements repeat Draw's side rules. Flagged sides get thickness
			// ActualLineWidth * 4 and no dash array; unflagged sides extend ext past each corner
			// and use this dash array with the plain line width.
			sDash = "20,10,1,10";
			if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
				xParent.Add(new XElement("Line",
					new XAttribute("X1", p1.X.ToString(nfi)),
					new XAttribute("Y1", p1.Y.ToString(nfi)),
					new XAttribute("X2", p2.X.ToString(nfi)),
					new XAttribute("Y2", p2.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeThickness", ActualLineWidth * 4)
					));
			else
				xParent.Add(new XElement("Line",
					new XAttribute("X1", (p1.X - ext).ToString(nfi)),
					new XAttribute("Y1", p1.Y.ToString(nfi)),
					new XAttribute("X2", (p2.X + ext).ToString(nfi)),
					new XAttribute("Y2", p2.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeDashArray", sDash),
					new XAttribute("StrokeThickness", ActualLineWidth)
					));
			if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
				xParent.Add(new XElement("Line",
					new XAttribute("X1", p3.X.ToString(nfi)),
					new XAttribute("Y1", p3.Y.ToString(nfi)),
					new XAttribute("X2", p4.X.ToString(nfi)),
					new XAttribute("Y2", p4.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeThickness", ActualLineWidth * 4)
					));
			else
				xParent.Add(new XElement("Line",
					new XAttribute("X1", (p3.X - ext).ToString(nfi)),
					new XAttribute("Y1", p3.Y.ToString(nfi)),
					new XAttribute("X2", (p4.X + ext).ToString(nfi)),
					new XAttribute("Y2", p4.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeDashArray", sDash),
					new XAttribute("StrokeThickness", ActualLineWidth)
					));
			if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
				xParent.Add(new XElement("Line",
					new XAttribute("X1", p1.X.ToString(nfi)),
					new XAttribute("Y1", p1.Y.ToString(nfi)),
					new XAttribute("X2", p3.X.ToString(nfi)),
					new XAttribute("Y2", p3.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeThickness", ActualLineWidth * 4)
					));
			else
				xParent.Add(new XElement("Line",
					new XAttribute("X1", (p1.X).ToString(nfi)),
					new XAttribute("Y1", (p1.Y - ext).ToString(nfi)),
					new XAttribute("X2", (p3.X).ToString(nfi)),
					new XAttribute("Y2", (p3.Y + ext).ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeDashArray", sDash),
					new XAttribute("StrokeThickness", ActualLineWidth)
					));
			if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
				xParent.Add(new XElement("Line",
					new XAttribute("X1", p2.X.ToString(nfi)),
					new XAttribute("Y1", p2.Y.ToString(nfi)),
					new XAttribute("X2", p4.X.ToString(nfi)),
					new XAttribute("Y2", p4.Y.ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeThickness", ActualLineWidth * 4)
					));
			else
				xParent.Add(new XElement("Line",
					new XAttribute("X1", (p2.X).ToString(nfi)),
					new XAttribute("Y1", (p2.Y - ext).ToString(nfi)),
					new XAttribute("X2", (p4.X).ToString(nfi)),
					new XAttribute("Y2", (p4.Y + ext).ToString(nfi)),
					new XAttribute("Stroke", ObjectColor.ToString()),
					new XAttribute("StrokeDashArray", sDash),
					new XAttribute("StrokeThickness", ActualLineWidth)
					));

			double hTextOfs = 15;
			double vTextOfs = 15;

			Rect r = this.Rectangle;
			// Export reuses the same inner points and flag-to-dimension pairing as Draw, but
			// writes through the export helpers into xParent instead of a drawing context.
			Point pr = new Point(rectangleLeft + c3, rectangleTop + c4);
			Point pr1 = new Point(rectangleRight - c1, rectangleTop + c4);
			Point pr2 = new Point(rectangleLeft + c3, rectangleBottom - c2);
			Point pr3 = new Point(rectangleRight - c1, rectangleBottom - c2);

			double dimFrom = r.Left;
			double dimTo = pr.X;
			double dimOffset = rectangleTop - hTextOfs;
			if ((edges & (int)eEdges.Left) == (int)eEdges.Left)
				ExportXDimension(xParent, pr, dimFrom, dimTo, dimOffset, 1);
			dimFrom = r.Top;
			dimTo = pr.Y;
			dimOffset = rectangleLeft - vTextOfs;
			if ((edges & (int)eEdges.Top) == (int)eEdges.Top)
			ExportYDimension(xParent, pr, dimFrom, dimTo, dimOffset, -1);
			dimFrom = r.Right;
			dimTo = pr3.X;
			dimOffset = rectangleBottom + hTextOfs;
			if ((edges & (int)eEdges.Right) == (int)eEdges.Right)
				ExportXDimension(xParent, pr3, dimFrom, dimTo, dimOffset, -1);
			dimFrom = pr3.Y;
			dimTo = r.Bottom;
			dimOffset = rectangleRight + vTextOfs;
			if ((edges & (int)eEdges.Bottom) == (int)eEdges.Bottom)
				ExportYDimension(xParent, pr3, dimFrom, dimTo, dimOffset, 1);
		}    
    }
}
