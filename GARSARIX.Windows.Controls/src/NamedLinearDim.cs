using devDept.Eyeshot.Entities;
using devDept.Geometry;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// A dimension of the 3D pane that names the property it measures (C1..C4, R1, R2, SX1, SX2,
    /// SY1, SY2, BaseH or Lever), so a click on it edits that property.
    /// </summary>
    public class NamedLinearDim : LinearDim
    {
        public NamedLinearDim(Plane plane, Point3D extLine1, Point3D extLine2, Point3D dimLinePosition, double textHeight)
            : base(plane, extLine1, extLine2, dimLinePosition, textHeight)
        {
        }

        public string NameProp { get; set; }
    }
}
