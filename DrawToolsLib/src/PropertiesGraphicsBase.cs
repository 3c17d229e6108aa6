namespace DrawToolsLib
{
    using System.Windows;
    using System.Windows.Media;

    /// <summary>
    /// The serialized form of a graphic object, as CreateSerializedObject returns it.
    /// </summary>
    public abstract class PropertiesGraphicsBase
    {
    }

    /// <summary>
    /// The serialized form of a dimension line: its points, text size and colour.
    /// </summary>
    public class PropertiesGraphicsDimLineBase : PropertiesGraphicsBase
    {
        public PropertiesGraphicsDimLineBase(GraphicsDimLineBase dimLine)
        {
            Start = dimLine.Start;
            End = dimLine.End;
            Location = dimLine.Location;
            TextSize = dimLine.TextSize;
            ObjectColor = dimLine.ObjectColor;
        }

        public Point Start { get; set; }

        public Point End { get; set; }

        public Point Location { get; set; }

        public double TextSize { get; set; }

        public Color ObjectColor { get; set; }
    }
}
