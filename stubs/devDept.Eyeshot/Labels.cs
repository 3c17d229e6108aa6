// Stand-in for the labels of the devDept Eyeshot 3D library (not available): texts pinned to a
// point of the scene, which the program selects and edits.
using devDept.Geometry;

namespace devDept.Eyeshot.Labels
{
    public abstract class Label
    {
        public bool Selectable { get; set; } = true;

        public bool Selected { get; set; }
    }

    /// <summary>A text shown at a point of the scene, moved on the screen by offset.</summary>
    public class LeaderAndText : Label
    {
        public LeaderAndText(Point3D location, string text, System.Drawing.Font font, System.Drawing.Color textColor, Vector2D offset)
        {
            Text = text;
        }

        public string Text { get; set; }

        public System.Drawing.Color FillColor { get; set; }

        public System.Drawing.ContentAlignment Alignment { get; set; }
    }
}
