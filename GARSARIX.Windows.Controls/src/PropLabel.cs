using System.Drawing;
using devDept.Eyeshot.Labels;
using devDept.Geometry;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// A label of the 3D pane that names the property it shows (an axis, or the load Nd, Vx, Vy,
    /// Mx, My or Mz), so a click on it edits that property.
    /// </summary>
    public class PropLabel : LeaderAndText
    {
        public PropLabel(Point3D location, string text, Font font, Color textColor, Vector2D offset)
            : base(location, text, font, textColor, offset)
        {
        }

        public string NameProp { get; set; }
    }
}
