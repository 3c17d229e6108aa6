using System.Collections.Generic;
using devDept.Geometry;

namespace GARSARIX.Windows.Views
{
    /// <summary>
    /// Orders points of the 3D pane by X, then by Y.
    /// </summary>
    public class Point2DCompareXY : IComparer<Point2D>
    {
        public int Compare(Point2D a, Point2D b)
        {
            int result = a.X.CompareTo(b.X);
            return result != 0 ? result : a.Y.CompareTo(b.Y);
        }
    }

    /// <summary>
    /// Orders points of the 3D pane by Y, then by X.
    /// </summary>
    public class Point2DCompareYX : IComparer<Point2D>
    {
        public int Compare(Point2D a, Point2D b)
        {
            int result = a.Y.CompareTo(b.Y);
            return result != 0 ? result : a.X.CompareTo(b.X);
        }
    }
}
