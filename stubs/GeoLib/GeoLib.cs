// Stand-in for the GeoLib geometry library (not available): the points, polygons and holed polygon
// sets that the calculation cores call, with the polygon union handed to the Clipper2 package.
using System;
using System.Collections.Generic;
using System.Linq;
using Clipper2Lib;

namespace GeoLib
{
    /// <summary>A point in the plane.</summary>
    public class C2DPoint
    {
        public double x;
        public double y;

        public C2DPoint(double x, double y)
        {
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>A closed polygon given by its points.</summary>
    public class C2DPolyBase
    {
        internal PathD Path = new PathD();

        /// <summary>Area enclosed by the polygon, whatever its orientation.</summary>
        public double GetArea()
        {
            return Math.Abs(Clipper.Area(Path));
        }
    }

    /// <summary>A polygon made of a list of points; the flag (reorder the points) changes no area.</summary>
    public class C2DPolygon : C2DPolyBase
    {
        public C2DPolygon(List<C2DPoint> points, bool reorder)
        {
            Path = new PathD(points.Select(p => new PointD(p.x, p.y)));
        }
    }

    /// <summary>A polygon with an outer rim; holes are not kept.</summary>
    public class C2DHoledPolyBase
    {
        public C2DPolyBase Rim;
    }

    /// <summary>A holed polygon made from its rim.</summary>
    public class C2DHoledPolygon : C2DHoledPolyBase
    {
        public C2DHoledPolygon(C2DPolyBase rim)
        {
            Rim = rim;
        }

        public double GetArea()
        {
            return Rim.GetArea();
        }
    }

    /// <summary>The grid on which polygons are unified; its size sets the precision of the union.</summary>
    public class CGrid
    {
        public enum eDegenerateHandling
        {
            DynamicGrid,
            PreDefinedGrid,
        }

        public eDegenerateHandling DegenerateHandling;

        /// <summary>Degenerate cases met by the union; Clipper2 resolves them, so it stays 0.</summary>
        public int DegenerateErrors;

        internal double GridSize = 0.0001;

        public void SetGridSize(double gridSize)
        {
            GridSize = gridSize;
        }

        public void ResetDegenerateErrors()
        {
            DegenerateErrors = 0;
        }
    }

    /// <summary>A set of holed polygons, unified into the polygons of their union.</summary>
    public class C2DHoledPolyBaseSet : List<C2DHoledPolyBase>
    {
        /// <summary>Takes every polygon of the list in as a holed polygon of its own.</summary>
        public void ExtractAllOf(List<C2DPolyBase> polygons)
        {
            AddRange(polygons.Select(p => new C2DHoledPolyBase { Rim = p }));
        }

        /// <summary>Replaces the set by the union of its rims: one member per outer rim of the union.</summary>
        public void UnifyProgressive(CGrid grid)
        {
            int precision = Math.Max(0, Math.Min(8, (int)Math.Round(-Math.Log10(grid.GridSize))));
            PathsD union = Clipper.Union(new PathsD(this.Select(p => p.Rim.Path)), new PathsD(), FillRule.NonZero, precision);
            Clear();
            // Clipper2 gives outer rims a positive area and holes a negative one.
            AddRange(union.Where(path => Clipper.Area(path) > 0).Select(path => new C2DHoledPolyBase { Rim = new C2DPolyBase { Path = path } }));
        }
    }
}
