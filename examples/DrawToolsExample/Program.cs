// Example: the 2D drawing of DrawToolsLib for the position the program starts with. The services
// are loaded as the program's start loads them; the position's layout comes through its 2D view
// model, and its anchor group, which draws the concrete, the plate and their dimension lines
// itself, is drawn on a WPF canvas. WPF does not run under Mono: on Linux this is built, not run.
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
            // An open side (its bit not set in Edges, or no distance: −1) gets the fallback distance
            // that the program's 3D pane puts there (Graphic3DViewportLayoutBase).
            double r1 = layout.R1 > 50 ? layout.R1 + 50 : 100;
            double r2 = layout.R2 > 50 ? layout.R2 + 50 : 100;
            double c1 = (edges & 2) == 2 && layout.C1 > 0 ? layout.C1 : r1;
            double c2 = (edges & 8) == 8 && layout.C2 > 0 ? layout.C2 : r2;
            double c3 = (edges & 1) == 1 && layout.C3 > 0 ? layout.C3 : r1;
            double c4 = (edges & 4) == 4 && layout.C4 > 0 ? layout.C4 : r2;

            GraphicsAnchorGroup anchorGroup = new GraphicsAnchorGroup(layout.AnchorPts.ToList(), layout.R1, layout.R2, c1, c2, c3, c4,
                edges, 0, new List<double>(), false, 1.0, Colors.Black, 1.0, layout.HolePts.ToList());

            GraphicsCanvas canvas = new GraphicsCanvas { RenderTransform = new TranslateTransform(60 - anchorGroup.Left + c3, 60 - anchorGroup.Top + c4) };
            canvas.Add(anchorGroup);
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
