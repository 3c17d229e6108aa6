/*
 * Wraps one position and produces its preview image through a hidden 3D viewport.
 * CreateGraphicImageInBackground builds and configures the viewport (size, hidden grid, no edges,
 * reflections, vertices or curve directions). It then hands the viewport the position, rebuilds
 * its content, writes the image through GetDefaultImage and disposes the viewport.
 */
using GARSARIX.Contracts;
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows;
using System.Windows.Threading;
using devDept.Eyeshot.Control;

namespace GARSARIX.MergedReport
{
    public class GraphicImagen : DispatcherObject
    {
        IPosition pos2draw = null;

        public GraphicImagen()
        {

        }

        public GraphicImagen(IPosition pos)
        {
            Pos2draw = pos;
        }

        public IPosition Pos2draw
        {
            get
            {
                return pos2draw;
            }
            set
            {
                pos2draw = value;
            }
        }

        public void CreateGraphicImageInBackground()
        {
            try
            {
                if (Pos2draw == null) return;


                // Dispatcher.Invoke runs the delegate synchronously on the thread that created
                // this object, so the control is created, used and disposed on that thread while
                // the caller waits.
                Dispatcher.Invoke(() =>
                    {
                        var geviewport = new Graphic3DHiddenViewport();
                        geviewport.InitializeViewports();
                        geviewport.Viewports[0].Grids.Add(new devDept.Eyeshot.Grid());
                        // This size sets the raster size of the saved image, since GetDefaultImage
                        // writes at scale 1.
                        geviewport.Size = new System.Drawing.Size(1160,735);
                        geviewport.CreateControl();
                        geviewport.GetGrid().Visible = false;

                        geviewport.Rotate.RotationCenter = devDept.Eyeshot.rotationCenterType.ViewportCenter;
                        geviewport.Rendered.EdgeThickness = 1f;
                        geviewport.Rendered.ShowEdges = false;
                        geviewport.Rendered.PlanarReflections = false;
                        geviewport.Viewports[0].ShowVertices = false;
                        geviewport.ShowCurveDirection = false;
                        geviewport.Pos2Draw = Pos2draw;
                        // Rebuilding happens after Pos2Draw is set and before the capture, since
                        // GetDefaultImage saves whatever the viewport holds at that point.
                        geviewport.RebuildBasement();
                        geviewport.GetDefaultImage();
                        geviewport.Dispose();

                    }
                    );
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }
    }
}
