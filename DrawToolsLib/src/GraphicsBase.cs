namespace DrawToolsLib
{
    using System;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Media;
    using System.Xml.Linq;

    /// <summary>
    /// Base of every graphic object of the drawing: a visual that draws itself, shows handles
    /// while it is selected, and is hit-tested, resized by its handles, moved and exported.
    /// </summary>
    public abstract class GraphicsBase : DrawingVisual
    {
        /// <summary>
        /// The line width at scale 1.
        /// </summary>
        protected double graphicsLineWidth;

        /// <summary>
        /// The colour of lines and texts.
        /// </summary>
        protected Color graphicsObjectColor;

        /// <summary>
        /// The zoom of the canvas. Lines and handles are divided by it, so they keep their size
        /// on the screen.
        /// </summary>
        protected double graphicsActualScale = 1.0;

        /// <summary>
        /// The text scale of the dimensions, set by Export for the dimension helpers.
        /// </summary>
        protected double dimtextscale = 1.0;

        private bool selected;

        public Color ObjectColor
        {
            get { return graphicsObjectColor; }
        }

        /// <summary>
        /// The line width on the screen at the current zoom.
        /// </summary>
        public double ActualLineWidth
        {
            get { return graphicsLineWidth / graphicsActualScale; }
        }

        /// <summary>
        /// The width of the band around a line that counts as a hit: the line itself, but at
        /// least 8 screen units.
        /// </summary>
        public double LineHitTestWidth
        {
            get { return Math.Max(ActualLineWidth, 8.0 / graphicsActualScale); }
        }

        /// <summary>
        /// A selected object shows its handles.
        /// </summary>
        public bool IsSelected
        {
            get { return selected; }
            set
            {
                selected = value;
                RefreshDrawing();
            }
        }

        public abstract int HandleCount { get; }

        public abstract Point GetHandle(int handleNumber);

        public abstract Cursor GetHandleCursor(int handleNumber);

        public abstract void MoveHandleTo(Point point, int handleNumber);

        public abstract void Move(double deltaX, double deltaY);

        /// <summary>
        /// Returns -1 for a miss, 0 for a hit on the object and the handle number for a hit on a
        /// handle.
        /// </summary>
        public abstract int MakeHitTest(Point point);

        public abstract bool Contains(Point point);

        public abstract bool IntersectsWith(Rect rectangle);

        public abstract PropertiesGraphicsBase CreateSerializedObject();

        /// <summary>
        /// Draws the handles of a selected object; the derived classes draw themselves first.
        /// </summary>
        public virtual void Draw(DrawingContext drawingContext)
        {
            if (!IsSelected)
                return;
            Brush handleBrush = new SolidColorBrush(Colors.Black);
            for (int i = 1; i <= HandleCount; i++)
                drawingContext.DrawRectangle(handleBrush, null, GetHandleRectangle(i));
        }

        /// <summary>
        /// Writes the object as markup elements under xParent. An object without markup of its
        /// own writes nothing.
        /// </summary>
        public virtual void Export(XElement xParent, double dDimTextScale = 1.0)
        {
        }

        /// <summary>
        /// The square of a handle, 7 screen units wide, centred on the handle point.
        /// </summary>
        public Rect GetHandleRectangle(int handleNumber)
        {
            Point point = GetHandle(handleNumber);
            double size = 7.0 / graphicsActualScale;
            return new Rect(point.X - size / 2, point.Y - size / 2, size, size);
        }

        /// <summary>
        /// Draws the object again into this visual.
        /// </summary>
        public void RefreshDrawing()
        {
            using (DrawingContext drawingContext = RenderOpen())
            {
                Draw(drawingContext);
            }
        }
    }
}
