// Stand-in for the graphics types of the devDept Eyeshot 3D library (not available): materials,
// render options and the point conversion between WPF and System.Drawing.
using System;

namespace devDept.Graphics
{
    /// <summary>A named material of the scene; the stand-in renders nothing, so colours and texture are not kept.</summary>
    public class Material
    {
        public Material(string name, System.Drawing.Color ambient, System.Drawing.Color diffuse, float shininess, System.Drawing.Bitmap texture)
        {
            Name = name;
        }

        public string Name { get; private set; }

        public double Density { get; set; }
    }

    public enum shadowType
    {
        None
    }

    public enum textureMappingType
    {
        Cubemap
    }

    public static class RenderContextUtility
    {
        /// <summary>The pixel nearest to a WPF point.</summary>
        public static System.Drawing.Point ConvertPoint(System.Windows.Point point)
        {
            return new System.Drawing.Point((int)Math.Round(point.X), (int)Math.Round(point.Y));
        }
    }
}
