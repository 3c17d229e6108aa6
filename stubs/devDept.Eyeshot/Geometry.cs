// Stand-in for the geometry types of the devDept Eyeshot 3D library (not available): points,
// vectors, segments, planes and transformations with their real arithmetic.
using System;

namespace devDept.Geometry
{
    public class Point3D
    {
        public Point3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public double Z { get; set; }

        public static Point3D Origin
        {
            get { return new Point3D(0, 0, 0); }
        }
    }

    public class Vector3D
    {
        public Vector3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public double Z { get; set; }

        public static Vector3D AxisX
        {
            get { return new Vector3D(1, 0, 0); }
        }

        public static Vector3D AxisY
        {
            get { return new Vector3D(0, 1, 0); }
        }

        public static Vector3D AxisZ
        {
            get { return new Vector3D(0, 0, 1); }
        }
    }

    public class Point2D
    {
        public Point2D(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public static double Distance(Point2D a, Point2D b)
        {
            return Math.Sqrt((b.X - a.X) * (b.X - a.X) + (b.Y - a.Y) * (b.Y - a.Y));
        }
    }

    public class Vector2D
    {
        public Vector2D(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; set; }

        public double Y { get; set; }
    }

    /// <summary>The segment from P0 to P1; a parameter t gives the point P0 + t (P1 - P0).</summary>
    public class Segment2D
    {
        public Segment2D(Point2D p0, Point2D p1)
        {
            P0 = p0;
            P1 = p1;
        }

        public Point2D P0 { get; set; }

        public Point2D P1 { get; set; }

        /// <summary>The parameter of the point of the segment's line closest to p; 0 to 1 lies on the segment.</summary>
        public double ClosestPointTo(Point2D p)
        {
            double dx = P1.X - P0.X, dy = P1.Y - P0.Y;
            return ((p.X - P0.X) * dx + (p.Y - P0.Y) * dy) / (dx * dx + dy * dy);
        }

        public Point2D PointAt(double t)
        {
            return new Point2D(P0.X + t * (P1.X - P0.X), P0.Y + t * (P1.Y - P0.Y));
        }
    }

    /// <summary>An edge of a mesh, given by the indices of its two vertices.</summary>
    public class IndexLine
    {
        public IndexLine(int v1, int v2)
        {
            V1 = v1;
            V2 = v2;
        }

        public int V1 { get; set; }

        public int V2 { get; set; }
    }

    /// <summary>A plane through Origin spanned by AxisX and AxisY; dimensions measure along AxisX.</summary>
    public class Plane
    {
        public Plane(Point3D origin, Vector3D axisX, Vector3D axisY)
        {
            Origin = origin;
            AxisX = axisX;
            AxisY = axisY;
        }

        public static Plane XY
        {
            get { return new Plane(Point3D.Origin, Vector3D.AxisX, Vector3D.AxisY); }
        }

        /// <summary>The plane whose X axis is the world Z axis and whose Y axis is the world X axis.</summary>
        public static Plane ZX
        {
            get { return new Plane(Point3D.Origin, Vector3D.AxisZ, Vector3D.AxisX); }
        }

        public Point3D Origin { get; set; }

        public Vector3D AxisX { get; private set; }

        public Vector3D AxisY { get; private set; }

        /// <summary>Turns the plane by angle (radians) about the axis through center.</summary>
        public void Rotate(double angle, Vector3D axis, Point3D center)
        {
            Rotation rotation = new Rotation(angle, axis);
            Vector3D fromCenter = rotation.Apply(new Vector3D(Origin.X - center.X, Origin.Y - center.Y, Origin.Z - center.Z));
            Origin = new Point3D(center.X + fromCenter.X, center.Y + fromCenter.Y, center.Z + fromCenter.Z);
            AxisX = rotation.Apply(AxisX);
            AxisY = rotation.Apply(AxisY);
        }
    }

    /// <summary>An affine transformation as a 4 × 4 matrix; a * b applies b first, then a.</summary>
    public class Transformation
    {
        protected readonly double[,] matrix = { { 1, 0, 0, 0 }, { 0, 1, 0, 0 }, { 0, 0, 1, 0 }, { 0, 0, 0, 1 } };

        public static Transformation operator *(Transformation a, Transformation b)
        {
            Transformation product = new Transformation();
            for (int row = 0; row < 4; row++)
                for (int column = 0; column < 4; column++)
                {
                    double sum = 0;
                    for (int k = 0; k < 4; k++)
                        sum += a.matrix[row, k] * b.matrix[k, column];
                    product.matrix[row, column] = sum;
                }
            return product;
        }

        /// <summary>Transforms a direction: the translation part does not apply.</summary>
        internal Vector3D Apply(Vector3D v)
        {
            return new Vector3D(
                matrix[0, 0] * v.X + matrix[0, 1] * v.Y + matrix[0, 2] * v.Z,
                matrix[1, 0] * v.X + matrix[1, 1] * v.Y + matrix[1, 2] * v.Z,
                matrix[2, 0] * v.X + matrix[2, 1] * v.Y + matrix[2, 2] * v.Z);
        }
    }

    public class Translation : Transformation
    {
        public Translation(double dx, double dy, double dz)
        {
            matrix[0, 3] = dx;
            matrix[1, 3] = dy;
            matrix[2, 3] = dz;
        }
    }

    /// <summary>A rotation by angle (radians, right-handed) about an axis through the origin.</summary>
    public class Rotation : Transformation
    {
        public Rotation(double angle, Vector3D axis)
        {
            double length = Math.Sqrt(axis.X * axis.X + axis.Y * axis.Y + axis.Z * axis.Z);
            double x = axis.X / length, y = axis.Y / length, z = axis.Z / length;
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            matrix[0, 0] = t * x * x + c;
            matrix[0, 1] = t * x * y - s * z;
            matrix[0, 2] = t * x * z + s * y;
            matrix[1, 0] = t * x * y + s * z;
            matrix[1, 1] = t * y * y + c;
            matrix[1, 2] = t * y * z - s * x;
            matrix[2, 0] = t * x * z - s * y;
            matrix[2, 1] = t * y * z + s * x;
            matrix[2, 2] = t * z * z + c;
        }
    }

    public static class Utility
    {
        public static double DegToRad(double degrees)
        {
            return degrees * Math.PI / 180;
        }
    }
}
