/*
 * Renders a position's geometry off-screen from a fixed oblique camera and saves it as a PNG,
 * returning the file path and also storing it on the position's geometry. The camera starts from a
 * top view, then rotates, fits, zooms out and pans before the first viewport is written to disk.
 */
using devDept.Eyeshot;
using devDept.Graphics;
using GARSARIX.MergedReport;
using GARSARIX.Windows.Controls;
using System;
using System.IO;
using devDept.Eyeshot.Translators;
using GARSARIX.Contracts;
using SellaVia;

namespace GARSARIX.MergedReport {
	public class Graphic3DHiddenViewport : Graphic3DViewportLayoutBase {
		public Graphic3DHiddenViewport() {

		}


		public string GetDefaultImage()
		{
			string path = "";

			try
			{
				// With no position there is nothing to render, so an empty path is returned and no
				// file is written.
				if (Pos2Draw == null)
					return "";
				SetView(viewType.Top);
				RotateLeft(30);
				RotateDown(40);
				ZoomFit();
				ZoomOut(25);
				PanDown(50);
				Invalidate();

				var imagePathRoot = GetImagePath;
				if (!Directory.Exists(imagePathRoot))
				{
					Directory.CreateDirectory(imagePathRoot);
				}

				// Characters not allowed in Windows file names become underscores, so a name
				// "A/B:1" yields the file Pos_A_B_1.png.
				var posName = Pos2Draw.Name;
				posName = posName.Replace('\\', '_');
				posName = posName.Replace('/', '_');
				posName = posName.Replace(':', '_');
				posName = posName.Replace('*', '_');
				posName = posName.Replace('?', '_');
				posName = posName.Replace('"', '_');
				posName = posName.Replace('<', '_');
				posName = posName.Replace('>', '_');
				posName = posName.Replace('|', '_');


				path = Path.Combine(imagePathRoot, string.Format("Pos_{0}.{1}", posName, "png"));
				Viewports[0].WriteToFileRaster(1f, path, System.Drawing.Imaging.ImageFormat.Png, false, true);
				Pos2Draw.Geometry.ImagePath = path;

			}
			catch (Exception)
			{
				Pos2Draw.Geometry.ImagePath = path;
			}
			finally
			{
			}
			return path;
		}
	}
}
