// Example: the 2D drawing of DrawToolsLib for the position the program starts with. The services
// are loaded as the program's start loads them; the position's layout comes through its 2D view
// model, and its concrete basement, anchor group and a dimension line over the plate's width are
// drawn on a WPF canvas. WPF does not run under Mono: on Linux this is built, not run.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using DrawToolsLib;
using GARSARIX.Project;
using GARSARIX.Services;
using GARSARIX.ViewModel;

namespace DrawToolsExample
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            // The application comes first: the textures load through its pack URIs.
            Application application = new Application();
            ApplicationServices.Load(new FactoryServiceFactory(), new ViewControllerFactory(), new DataElementServiceFactory());
            Graphic2DViewModel layout = new Graphic2DViewModel();
            int edges = layout.Position.Geometry.Edges;

            GraphicsAnchorGroup anchorGroup = new GraphicsAnchorGroup(layout.AnchorPts.ToList(), layout.R1, layout.R2, layout.C1, layout.C2, layout.C3, layout.C4,
                edges, 0, new List<double>(), false, 1.0, Colors.Black, 1.0, layout.HolePts.ToList());
            GraphicsConcretBasement basement = new GraphicsConcretBasement(anchorGroup.Left - layout.C3, anchorGroup.Top - layout.C4,
                layout.C1, layout.C2, layout.C3, layout.C4, anchorGroup.Rectangle.Width, anchorGroup.Rectangle.Height, edges, 1.0, Colors.Black, 1.0);
            double plateBottom = anchorGroup.Bottom + layout.R2;
            GraphicsDimLineBase dimLine = new GraphicsDimLineBase(new Point(anchorGroup.Left - layout.R1, plateBottom), new Point(anchorGroup.Right + layout.R1, plateBottom),
                new Point(anchorGroup.Left - layout.R1, plateBottom + 40), 1.0, Colors.Blue, 1.0);

            GraphicsCanvas canvas = new GraphicsCanvas { RenderTransform = new TranslateTransform(60 - basement.Left, 60 - basement.Top) };
            canvas.Add(basement);
            canvas.Add(anchorGroup);
            canvas.Add(dimLine);
            application.Run(new Window { Title = "DrawToolsLib: " + layout.Position.Name, Width = 700, Height = 700, Content = canvas });
            ApplicationServices.Destroy();
        }
    }

    /// <summary>A canvas that shows the graphics of DrawToolsLib as its visual children.</summary>
    class GraphicsCanvas : Canvas
    {
        private readonly List<GraphicsBase> graphics = new List<GraphicsBase>();

        public void Add(GraphicsBase graphic)
        {
            graphic.RefreshDrawing();
            graphics.Add(graphic);
            AddVisualChild(graphic);
        }

        protected override int VisualChildrenCount
        {
            get { return graphics.Count; }
        }

        protected override Visual GetVisualChild(int index)
        {
            return graphics[index];
        }
    }
}
