namespace DrawToolsLib
{
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Input;

    /// <summary>
    /// Helpers shared by the graphic objects.
    /// </summary>
    public static class HelperFunctions
    {
        /// <summary>
        /// The cursor shown where no handle is under the mouse.
        /// </summary>
        public static Cursor DefaultCursor
        {
            get { return Cursors.Arrow; }
        }
    }

    /// <summary>
    /// Bit flags of the concrete edges that really exist; the same bits as the Edges of the
    /// position (1 left, 2 right, 4 top, 8 bottom).
    /// </summary>
    public enum eEdges
    {
        Left = 1,
        Right = 2,
        Top = 4,
        Bottom = 8
    }

    /// <summary>
    /// The dimension and load labels of an anchor group. GraphicsAnchorGroup.MakeHitDimTextTest
    /// tries them in this order; Max ends the list.
    /// </summary>
    public enum DimDistType
    {
        S1,
        S2,
        C1,
        C2,
        C3,
        C4,
        R1,
        R2,
        Nd,
        Vx,
        Vy,
        Mx,
        My,
        Mz,
        Max
    }

    /// <summary>
    /// Orders points by X, then by Y.
    /// </summary>
    public class PointCompareXY : IComparer<Point>
    {
        public int Compare(Point a, Point b)
        {
            int result = a.X.CompareTo(b.X);
            return result != 0 ? result : a.Y.CompareTo(b.Y);
        }
    }

    /// <summary>
    /// Orders points by Y, then by X.
    /// </summary>
    public class PointCompareYX : IComparer<Point>
    {
        public int Compare(Point a, Point b)
        {
            int result = a.Y.CompareTo(b.Y);
            return result != 0 ? result : a.X.CompareTo(b.X);
        }
    }
}
