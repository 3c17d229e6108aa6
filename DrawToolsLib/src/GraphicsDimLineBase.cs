namespace DrawToolsLib
{
    using System;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Input;
    using System.Globalization;

    /// <summary>
    /// Defines a dimension line.
    /// </summary>
    public class GraphicsDimLineBase : GraphicsBase
    {
		/// <summary>
		/// The start point of the line.
		/// </summary>
		protected Point lineStart;

		/// <summary>
		/// The end point of the line.
		/// </summary>
		protected Point lineEnd;

		/// <summary>
		/// The location of the line.
		/// </summary>
		protected Point lineLocation;

		/// <summary>  /// The extend of the dimension line.  /// </summary>
		protected double dDimExt = 5;

		/// <summary>  /// The dot size of the dimension line.  /// </summary>
		protected double dDotSize = 1.5;

		/// <summary>  /// The text size of the dimension line.  /// </summary>
		protected double dTextSize = 12;

		/// <summary>
		/// The font family of the dimension line.
		/// </summary>
		protected Typeface typeface = new Typeface(new FontFamily(DrawToolsLib.Properties.Settings.Default.DefaultFontFamily),
			FontStyles.Normal, FontWeights.Normal, FontStretches.Normal);

		/// <summary>
		/// Creates a dimension line with the given points and appearance.
		/// </summary>
		public GraphicsDimLineBase(Point start, Point end, Point location, double lineWidth, Color objectColor, double actualScale)
        {
			lineStart = start;
			lineEnd = end;
			lineLocation = location;
			graphicsLineWidth = lineWidth;
			graphicsObjectColor = objectColor;
			graphicsActualScale = actualScale;
		}

		/// <summary>
		/// The default constructor for the dimension line.
		/// </summary>
		public GraphicsDimLineBase()
            : this(new Point(0.0, 0.0),
				new Point(100.0, 100.0),
				new Point(100.0, 100.0),
				1.0, Colors.Black,  1.0)
        {
        }

		/// <summary>
		/// Defines the start point of the line.
		/// </summary>
		public Point Start
		{
			get { return lineStart; }
			set 
			{ 
				lineStart = value; 
			}
		}

		/// <summary>
		/// Defines the end point of the line.
		/// </summary>
		public Point End
		{
			get { return lineEnd; }
			set 
			{ 
				lineEnd = value; 
			}
		}

		/// <summary>
		/// Defines the location of the line.
		/// </summary>
		public Point Location
		{
			get { return lineLocation; }
			set
			{
				lineLocation = value;
			}
		}

		/// <summary>
		/// Defines the text size of the dimension line.
		/// </summary>
		public double TextSize
		{
			get { return dTextSize; }
			set 
			{ 
				dTextSize = value; 
			}
		}

		/// <summary>
		/// Defines the dimextend of the dimension line.
		/// </summary>
		public double DimExt
		{
			get { return dDimExt; }
			set 
			{ 
				dDimExt = value; 
			}
		}

		/// <summary>
		/// Defines the dot size of the dimension line.
		/// </summary>
		public double DotSize
		{
			get { return dDotSize; }
			set 
			{ 
				dDotSize = value; 
			}
		}

		/// <summary>
		/// Defines the extended start point of the line.
		/// </summary>
		public Point StartEx
		{
			// Pushes the start back along the line by dDimExt, so the drawn line overshoots the
			// start point; with the default of 5 it starts 5 units before lineStart.
			get
			{
				Point p = new Point(lineStart.X, lineStart.Y);
				p = p - this.Vec * dDimExt;
				return p;
			}
		}

		/// <summary>
		/// Returns the extended end point of the line.
		/// </summary>
		public Point EndEx
		{
			// Mirrors StartEx: the end is pushed forward along the line by dDimExt.
			get
			{
				Point p = new Point(lineEnd.X, lineEnd.Y);
				p = p + this.Vec * dDimExt;
				return p;
			}
		}

		/// <summary>
		/// Returns the first point of the extension line at the start.
		/// </summary>
		public Point StartEx1
		{
			// The extension line runs across the line from -dDimExt to +2*dDimExt along LotVec, so
			// it is uneven; with the default of 5 it reaches 5 units to one side and 10 to the
			// other.
			get
			{
				Point p = new Point(lineStart.X, lineStart.Y);
				p = p - this.LotVec * dDimExt;
				return p;
			}
		}

		/// <summary>
		/// Returns the second point of the extension line at the start.
		/// </summary>
		public Point StartEx2
		{
			get
			{
				Point p = new Point(lineStart.X, lineStart.Y);
				p = p + this.LotVec * dDimExt * 2;
				return p;
			}
		}

		/// <summary>
		/// Returns the first point of the extension line at the end.
		/// </summary>
		public Point EndEx1
		{
			// Same offsets as StartEx1 and StartEx2, taken at the end point.
			get
			{
				Point p = new Point(lineEnd.X, lineEnd.Y);
				p = p - this.LotVec * dDimExt;
				return p;
			}
		}

		/// <summary>
		/// Returns the second point of the extension line at the end.
		/// </summary>
		public Point EndEx2
		{
			get
			{
				Point p = new Point(lineEnd.X, lineEnd.Y);
				p = p + this.LotVec * dDimExt * 2;
				return p;
			}
		}

		/// <summary>
		/// Returns the distance of the line.
		/// </summary>
		public double Dist
		{
			// Plain Euclidean length of start to end; the defaults (0,0) to (100,100) give about
			// 141.42.
			get
			{
				return (Math.Sqrt(Math.Pow(lineEnd.X - lineStart.X, 2) + Math.Pow(lineEnd.Y - lineStart.Y, 2)));
			}
		}

		/// <summary>
		/// Returns the distance string of the line.
		/// </summary>
		public string DistStr
		{
			// "F1" is formatted without a culture, so 141.42 shows as "141.4" and the decimal
			// separator follows the current culture.
			get
			{
				return (this.Dist.ToString("F1"));
			}
		}

		/// <summary>
		/// Returns the vector of the line.
		/// </summary>
		public Vector Vec
		{
			// Unit direction from start to end. When start and end coincide, Normalize on a zero
			// vector gives NaN components, and every point derived from Vec or LotVec becomes NaN.
			get
			{
				Vector v = new Vector(lineEnd.X - lineStart.X, lineEnd.Y - lineStart.Y);
				v.Normalize();
				return v;
			}
		}

		/// <summary>
		/// Returns the lot vector of the line.
		/// </summary>
		public Vector LotVec
		{
			// Rotates the unit direction by 90 degrees. Multiplying a Vector by a Matrix ignores
			// translation, so only the rotation applies; in WPF's y-down space (1,0) becomes
			// (0,1).
			get
			{
				Vector v = new Vector(lineEnd.X - lineStart.X, lineEnd.Y - lineStart.Y);
				v.Normalize();
				RotateTransform rt = new RotateTransform(90);
				v = v * rt.Value;
				v.Normalize();
				return v;
			}
		}

		/// <summary>
		/// Returns the midpoint of the line.
		/// </summary>
		public Point MidPt
		{
			get
			{
				// Start plus half of the start-to-end vector; (0,0) to (100,100) gives (50,50).
				Vector v = new Vector(lineEnd.X - lineStart.X, lineEnd.Y - lineStart.Y);
				v = Vector.Divide(v, 2);
				return Vector.Add(v, lineStart);
			}
		}

		/// <summary>
		/// Returns the angle of the line.
		/// </summary>
		public double Angle
		{
			// Signed angle in degrees from the x axis to the line, in the range -180 to 180. The
			// reference vector's length of 10 does not affect the result.
			get
			{
				Vector v = new Vector(lineEnd.X - lineStart.X, lineEnd.Y - lineStart.Y);
				Vector vx = new Vector(10,0);
				return Vector.AngleBetween(vx, v);
			}
		}

		/// <summary>
		/// Returns the tranformgroup of the line.
		/// </summary>
		public System.Windows.Media.TransformGroup TransGroup
		{
			// Rotates the text about the midpoint so it runs along the line. It then shifts the
			// text off the line against LotVec by half the text size plus 1, which is 7 units with
			// the default size of 12.
			get
			{
				// Rotation is added first, so the shift below is applied after the text is already
				// turned.
				RotateTransform rt = new RotateTransform(this.Angle, this.MidPt.X, this.MidPt.Y);
				double cross = Vector.CrossProduct(this.Vec, new Vector(1,0));
				Vector v = this.LotVec * ((dTextSize/2) + 1);
				v.Negate();
				TranslateTransform tt = new TranslateTransform(v.X, v.Y);
				System.Windows.Media.TransformGroup tg = new System.Windows.Media.TransformGroup();
				tg.Children.Add(rt);
				tg.Children.Add(tt);
				return tg;
			}
		}

		/// <summary>
		/// Draws the line using the specified drawing context.
		/// </summary>
		/// <param name="drawingContext">The drawing context to use.</param>
		public override void Draw(DrawingContext drawingContext)
        {
			// A null context is rejected before any drawing starts.
			if (drawingContext == null)
			{
				throw new ArgumentNullException("drawingContext");
			}
			else
			{
				drawingContext.DrawLine(new System.Windows.Media.Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth), this.StartEx, this.EndEx);
				drawingContext.DrawLine(new System.Windows.Media.Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth), this.StartEx1, this.StartEx2);
				drawingContext.DrawLine(new System.Windows.Media.Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth), this.EndEx1, this.EndEx2);
				drawingContext.DrawEllipse(new SolidColorBrush(this.ObjectColor), new Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth), this.lineStart, dDotSize, dDotSize);
				drawingContext.DrawEllipse(new SolidColorBrush(this.ObjectColor), new Pen(new SolidColorBrush(this.ObjectColor), ActualLineWidth), this.lineEnd, dDotSize, dDotSize);
				
				// The text rectangle is centred horizontally on the midpoint and sits one text
				// height plus 2 above it, before TransGroup rotates and shifts it.
				FormattedText ft = new FormattedText(this.DistStr, System.Globalization.CultureInfo.InvariantCulture,
					FlowDirection.LeftToRight, typeface, this.dTextSize, new SolidColorBrush(Colors.Blue));
				double extent = ft.Width + 2;
				Rect r = new Rect(this.MidPt.X - extent / 2, this.MidPt.Y - (dTextSize + 2), extent + 2, dTextSize + 2);

				// This push must stay paired with the Pop below, otherwise the rotation would also
				// apply to the handles drawn by the base class.
				drawingContext.PushTransform(this.TransGroup);
				drawingContext.DrawText(ft, new Point(r.Left, r.Top));
				drawingContext.Pop();
				// Let the base class draw any tracking handles if we are selected.
				base.Draw(drawingContext);
			}
		}

		/// <summary>
		/// Gets a value indicating whether the object contains the specified point.
		/// </summary>
		/// <param name="point">The point to evaluate.</param>
		/// <returns>True if the point is contained in the object, otherwise false.</returns>
		public override bool Contains(Point point)
		{
			// Only the segment between lineStart and lineEnd is tested; the overshoot, the
			// extension lines and the text do not count as hits.
			LineGeometry l = new LineGeometry(lineStart, lineEnd);
			// We will say that the object contains the point if the pen would touch it
			// if it were to stroke the path.
			return l.StrokeContains(new System.Windows.Media.Pen(Brushes.Black, this.LineHitTestWidth), point);
		}

		/// <summary>
		/// Creates a serialized representation of the object.
		/// </summary>
		/// <returns>The PropertiesGraphicsBase containing the serialized data.</returns>
		public override PropertiesGraphicsBase CreateSerializedObject()
		{
			return(new PropertiesGraphicsDimLineBase(this));
		}

		/// <summary>
		/// Defines the number of handles that a dimension line object exposes. 
		/// </summary>
		/// <returns>The number of handles that a line object exposes.</returns>
		public override int HandleCount
		{
			get
			{
				// Handles 1 and 2 are the end points and 3 is the midpoint; GetHandle and
				// MoveHandleTo rely on this numbering.
				return 3;
			}
		}

		/// <summary>
		/// Returns the point associated with a handle number.
		/// </summary>
		/// <param name="handleNumber">The handle to look up.</param>
		public override Point GetHandle(int handleNumber)
		{
			// Any number other than 1 or 2 falls through to the midpoint.
			if (handleNumber == 1)
				return lineStart;
			else if (handleNumber == 2)
				return lineEnd;
			else
				return this.MidPt;
		}

		/// <summary>
		/// Hit test.
		/// Return value: -1 - no hit
		///				   0 - hit anywhere
		///			      >0 - handle number if objects is selected, 1 - start point, 2 - end point, 3 - midpoint
		/// </summary>
		/// <param name="point">The point to test.</param>
		public override int MakeHitTest(Point point)
		{
			// Handles are checked before the body so that a click on a handle of a selected line
			// returns the handle number instead of 0.
			if (this.IsSelected)
			{
				for (int i = 1; i <= this.HandleCount; i++)
				{
					if (GetHandleRectangle(i).Contains(point))
						return i;
				}
			}
			if (this.Contains(point))
				return 0;
			return -1;
		}

		/// <summary>
		/// Rectangle intersection
		/// </summary>
		/// <param name="rectangle">The rectangle to test.</param>
		public override bool IntersectsWith(Rect rectangle)
		{
			// The line is widened by the hit-test pen, so a selection box that only touches that
			// band still counts as an intersection.
			RectangleGeometry rg = new RectangleGeometry(rectangle);
			LineGeometry l = new LineGeometry(lineStart, lineEnd);
			System.Windows.Media.PathGeometry p1 = l.GetWidenedPathGeometry(new System.Windows.Media.Pen(Brushes.Black, this.LineHitTestWidth));
			System.Windows.Media.PathGeometry p = System.Windows.Media.Geometry.Combine(rg, p1, GeometryCombineMode.Intersect, null);
			if (!p.IsEmpty())
				return true;
			return false;
		}

		/// <summary>
		/// The method to get the appropriate cursor depending on the handle that is passed in.
		/// </summary>
		/// <param name="handleNumber">The handle that the mouse is over.</param>
		/// <returns>The cursor that should be displayed.</returns>
		public override Cursor GetHandleCursor(int handleNumber)
        {
			switch (handleNumber)
			{
				case 1:
					return Cursors.SizeAll;
				case 2:
					return Cursors.SizeAll;
                case 3:
                    return Cursors.SizeAll;
                default:
					return HelperFunctions.DefaultCursor;
			}
		}

		/// <summary>
		/// Moves the handle to the specified point.
		/// </summary>
		/// <param name="point">The point to move the handle to.</param>
		/// <param name="handleNumber">A value that indicates which handle to move.</param>
		public override void MoveHandleTo(Point point, int handleNumber)
        {
			// Dragging an end handle moves that end point only; the other end stays where it is.
			if (handleNumber == 1)
				lineStart = point;
			else if (handleNumber == 2)
				lineEnd = point;
			else
			{
				// Dragging the midpoint shifts the whole line along LotVec by the part of the drag
				// that is perpendicular to the line. For a line from (0,0) to (100,0) dragged to
				// (50,-20), the angle is 90, hy is 20, and both ends move to y = -20. Any drag
				// along the line itself is dropped.
				Vector mp = new Vector(point.X - this.MidPt.X, point.Y - this.MidPt.Y);
				Vector v = new Vector(lineEnd.X - lineStart.X, lineEnd.Y - lineStart.Y);
				double a = Vector.AngleBetween(mp, v);
				double hy = Math.Sin(Math.PI * a / 180) * mp.Length;
				double cross = Vector.CrossProduct(v, mp);
				Vector MovementVec = this.LotVec * hy;
				lineStart = lineStart - MovementVec;
				lineEnd = lineEnd - MovementVec;
			}
			RefreshDrawing();
		}    

		/// <summary>
		/// Moves the line by the specified distance.
		/// </summary>
		/// <param name="deltaX">The horizontal distance to move.</param>
		/// <param name="deltaY">The vertical distance to move.</param>
		public override void Move(double deltaX, double deltaY)
		{
			// Both ends shift by the same amount, so the length and angle stay the same.
			lineStart.X += deltaX;
			lineStart.Y += deltaY;
			lineEnd.X += deltaX;
			lineEnd.Y += deltaY;
			RefreshDrawing();
		}
    }
}
