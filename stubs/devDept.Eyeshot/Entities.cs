// Stand-in for the entities of the devDept Eyeshot 3D library (not available). The stand-in
// renders no scene, so entities keep only what the program reads back (selection, tags, colours,
// and the measured distance of a dimension); meshes and curves keep no geometry to transform.
using System.Collections.Generic;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot.Entities
{
    public abstract class Entity
    {
        public bool Selectable { get; set; } = true;

        public bool Selected { get; set; }

        /// <summary>The program's tag of the entity.</summary>
        public object EntityData { get; set; }

        public string LayerName { get; set; }

        public System.Drawing.Color Color { get; set; }

        public colorMethodType ColorMethod { get; set; }

        public float LineWeight { get; set; }

        public colorMethodType LineWeightMethod { get; set; }

        public colorMethodType LineTypeMethod { get; set; }

        public string LineTypeName { get; set; }

        public void TransformBy(Transformation transformation)
        {
        }

        public void Translate(Vector3D vector)
        {
        }

        /// <summary>Turns the entity by angle (radians) about an axis through the origin.</summary>
        public void Rotate(double angle, Vector3D axis)
        {
        }
    }

    public interface ICurve
    {
        void Reverse();
    }

    public abstract class Curve : Entity, ICurve
    {
        public void Reverse()
        {
        }
    }

    public class Line : Curve
    {
        public Line(Point3D start, Point3D end)
        {
        }
    }

    public class LinearPath : Curve
    {
        public LinearPath(IList<Point3D> points)
        {
        }

        public LinearPath(params Point3D[] points)
        {
        }
    }

    public class Circle : Curve
    {
        public Circle(Plane plane, double radius)
        {
        }

        public Circle(double x, double y, double z, double radius)
        {
        }
    }

    public class Arc : Curve
    {
        /// <summary>Angles in radians.</summary>
        public Arc(Plane plane, Point3D center, double radius, double startAngle, double endAngle)
        {
        }
    }

    public class CompositeCurve : Curve
    {
        public CompositeCurve(IList<ICurve> curves, bool sortCurves)
        {
        }

        public CompositeCurve(params ICurve[] curves)
        {
        }
    }

    /// <summary>A planar region bounded by an outer contour and the contours of its holes.</summary>
    public class Region : Entity
    {
        public Region(params ICurve[] contours)
        {
        }

        public Region(IList<ICurve> contours)
        {
        }

        public Mesh ConvertToMesh(double tolerance, Mesh.natureType nature)
        {
            return new Mesh();
        }
    }

    public class Mesh : Entity
    {
        public enum natureType
        {
            Plain,
            Smooth
        }

        public enum edgeStyleType
        {
            FlatOnly
        }

        public edgeStyleType EdgeStyle { get; set; }

        public static Mesh CreateBox(double width, double depth, double height)
        {
            return new Mesh();
        }

        public static Mesh CreateCylinder(double radius, double height, int slices)
        {
            return new Mesh();
        }

        /// <summary>An arrow along +X from the origin: a shaft, then a cone.</summary>
        public static Mesh CreateArrow(double shaftRadius, double shaftLength, double coneRadius, double coneLength)
        {
            return new Mesh();
        }

        public static Mesh CreatePlanar(IList<Point3D> outline)
        {
            return new Mesh();
        }

        public void ExtrudePlanar(Vector3D amount)
        {
        }

        /// <summary>Sweeps the planar mesh by angle (radians) from startAngle about the axis through center.</summary>
        public void RevolvePlanar(double startAngle, double angle, Vector3D axis, Point3D center, int slices, natureType nature)
        {
        }

        public void ApplyMaterial(string materialName, textureMappingType mapping, double scaleU, double scaleV)
        {
        }
    }

    public class Text : Entity
    {
        public Text(Plane plane, Point3D insertionPoint, string textString, double height)
        {
        }
    }

    public enum arrowheadType
    {
        None
    }

    public abstract class Dimension : Entity
    {
        /// <summary>The measured length.</summary>
        public double Distance { get; protected set; }

        /// <summary>Shown instead of the measured length when set.</summary>
        public string TextOverride { get; set; }

        public string TextPrefix { get; set; }

        public string TextSuffix { get; set; }
    }

    /// <summary>A dimension of the distance between two points along the X axis of its plane.</summary>
    public class LinearDim : Dimension
    {
        public LinearDim(Plane plane, Point3D extLine1, Point3D extLine2, Point3D dimLinePosition, double textHeight)
        {
            Vector3D axis = plane.AxisX;
            double along = (extLine2.X - extLine1.X) * axis.X + (extLine2.Y - extLine1.Y) * axis.Y + (extLine2.Z - extLine1.Z) * axis.Z;
            Distance = System.Math.Abs(along);
        }

        public bool Simplify { get; set; }

        public double ArrowheadSize { get; set; }

        public arrowheadType LeftArrowhead { get; set; }

        public arrowheadType RightArrowhead { get; set; }
    }
}
