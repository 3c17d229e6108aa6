/*
 * Builds an Eyeshot 3D scene of a concrete slab with an anchor plate, anchors, load arrows, axes
 * and dimensions from the IPosition held in Pos2Draw. RebuildBasement drives it: it clears all
 * entities and labels, derives the slab offsets from the edge distances, calls
 * CreateBasementOutline for the slab, cuts the anchor holes into the plate, calls the arrow and
 * axis builders with one shared working height, and finishes with MakeLinearDim dimensions. The
 * constructor registers the materials, the centeraxis line type and the text styles that later
 * code looks up by name. The arrow builders and Eccentricity read Pos2Draw directly, so they rely
 * on the null and anchor-count checks RebuildBasement makes first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Drawing;
using devDept.Geometry;
using devDept.Graphics;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using GARSARIX.Contracts;
using GARSARIX.Windows.Commands;
using GARSARIX.Windows.Views;
using SellaVia.Measurement;
using Region = devDept.Eyeshot.Entities.Region;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Eyeshot Model subclass whose entity and label collections are replaced wholesale on every
    /// RebuildBasement call; subclasses reach the sorted anchor lists and the mesh helpers through
    /// protected members.
    /// </summary>
    public class Graphic3DViewportLayoutBase : devDept.Eyeshot.Model
    {
        private enum materialEnum { Beton, Metal }
        /// <summary>
        /// The Materials registration and every AddEntityWithMaterial call both go through these
        /// two constants, so the lookup name stays in step on both sides.
        /// </summary>
        const string concreteMatName = "Beton";
        const string metalMatName = "Metall";
       
        /// <summary>
        /// Backing field of Pos2Draw; RebuildBasement tests this field for null before it clears
        /// anything, so a null model leaves the previous scene on screen.
        /// </summary>
        IPosition pos2draw;

        /// <summary>
        /// Arrow proportions shared by all force and moment builders: a 50-long shaft plus a
        /// 15-long cone give a 65-unit arrow, and mRadius is the radius of the 270-degree ring
        /// drawn for moments.
        /// </summary>
        double cylRadius = 2.5;
         double cylLength = 50;
         double coneRadius = 5;
         double coneLength = 15;
         double mRadius = 25;
         
         /// <summary>
         /// Fonts for the load values and for the axis letters; labelvec and labelvec1 are screen
         /// offsets that push the Nd/Mx and Vy labels off their anchor points in opposite
         /// directions.
         /// </summary>
         System.Drawing.Font labelfont = new System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold);
         System.Drawing.Font axislabelfont = new System.Drawing.Font("Arial", 16, System.Drawing.FontStyle.Regular);
        Color arrowcolor = Color.DeepSkyBlue;
        Vector2D labelvec = new Vector2D(-20.0, 20.0);
        Vector2D labelvec1 = new Vector2D(20.0, -20.0);
        Color labeltxtcolor = Color.Black;

        /// <summary>
        /// Centred anchor points sorted by the two comparers; null until RebuildBasement runs with
        /// at least one anchor, then rebuilt on every call.
        /// </summary>
        protected List<Point2D> sortedXAnchorPts = null;
        protected List<Point2D> sortedYAnchorPts = null;
        protected Point2DCompareXY xycompare = new Point2DCompareXY();
        protected Point2DCompareYX yxcompare = new Point2DCompareYX();
        protected devDept.Eyeshot.Camera defaultviewcam = null;

        public Graphic3DViewportLayoutBase()
        {

            this.Unlock("EYESHOT-LICENSE-KEY");
            // Back faces take the entity colour, so faces seen from behind keep the colour they
            // were added with.
            this.Backface.ColorMethod = backfaceColorMethodType.EntityColor;
            // Both textures are read from pack resources of the GARSARIX.Windows.Controls
            // assembly.
            System.Windows.Resources.StreamResourceInfo src = System.Windows.Application.GetResourceStream(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txAnkerplatte.jpg"));
            Bitmap plateTexture = new Bitmap(src.Stream);
            src = System.Windows.Application.GetResourceStream(new Uri("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/Textures/txBeton.jpg"));
            Bitmap obergrund = new Bitmap(src.Stream);
            // Both materials share the grey diffuse and white specular colours and differ in
            // texture and density, 0.0025 for concrete and 0.0078 for metal.
            Material matBeton = new Material(concreteMatName, System.Drawing.Color.FromArgb(100, 100, 100), System.Drawing.Color.White, 1.0f, obergrund);
            matBeton.Density = 0.0025;
            this.Materials.Add(matBeton);
            Material matMetal = new Material(metalMatName, System.Drawing.Color.FromArgb(100, 100, 100), System.Drawing.Color.White, 1.0f, plateTexture);
            matMetal.Density = 0.0078;
            this.Materials.Add(matMetal);
            this.TextStyles.Add(new TextStyle("Arial", "Arial", System.Drawing.FontStyle.Regular, 1.0));
            this.TextStyles.Add(new TextStyle("Segoe UI", "Segoe UI", System.Drawing.FontStyle.Regular, 1.0));
            this.TextStyles.Add(new TextStyle("Palatino Linotype", "Palatino Linotype", System.Drawing.FontStyle.Regular, 1.0));
            // Dash pattern for the axis lines: 15 drawn, 1.5 gap, 0.25 drawn, 1.5 gap;
            // createXAxis, createYAxis and createZAxis refer to it by the name centeraxis, so the
            // name here and there must match.
            this.LineTypes.Add(new LinePattern("centeraxis", new float[] { 15, -1.5f, 0.25f, -1.5f }, "centerline"));

        }
        
        /// <summary>
        /// Setting the model does not redraw; RebuildBasement has to be called afterwards, and the
        /// builders in this class read the value through this property.
        /// </summary>
        public IPosition Pos2Draw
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
        protected Mesh MakeBox(double Width, double Depth, double height)
        {
            return devDept.Eyeshot.Entities.Mesh.CreateBox(Width, Depth, height);
        }
        /// <summary>
        /// Wrapper used for the anchor heads and stand-off rods; the mesh is built at the origin
        /// and the caller moves it into place with a Translation.
        /// </summary>
        protected Mesh MakeCylinder(double radius, double height, int slices)
        {
            return devDept.Eyeshot.Entities.Mesh.CreateCylinder(radius, height, slices);
        }
        /// <summary>
        /// Turns a closed polygon into a planar mesh and extrudes it in place along +Z by height,
        /// so the solid spans from the points' z up to z plus height; CreateBasementOutline uses it
        /// to give the slab its drawn thickness.
        /// </summary>
        protected Mesh MakeExtrude(IList<Point3D> ptlist, double height)
        {
            var vecExtrude = new Vector3D(0, 0, height);
            var ExtrudePlanar = devDept.Eyeshot.Entities.Mesh.CreatePlanar(ptlist);
            ExtrudePlanar.ExtrudePlanar(vecExtrude);
            return ExtrudePlanar;
        }
        /// <summary>
        /// Applies a material by name with cube-map texture mapping at a 1:1 texture scale, then
        /// adds the mesh; the name has to be one the constructor registered.
        /// </summary>
        protected void AddEntityWithMaterial(ref Mesh m, string matName)
        {
            m.ApplyMaterial(matName, textureMappingType.Cubemap, 1, 1);
            Entities.Add(m);
        }
        /// <summary>
        /// Builds the slab outline as a closed loop from baseLP along the minimum-Y side, up the
        /// maximum-X side, back along the maximum-Y side and down the minimum-X side to baseLP.
        /// Each side whose Edges bit is clear gets jittered intermediate points, giving a rough
        /// outline; a set bit leaves that side straight between its corners. The loop is extruded
        /// into the concrete slab, and the four sides are also added as grey paths on the slab's
        /// top face.
        /// </summary>
        protected IList<Point3D> CreateBasementOutline(Point3D baseLP, Point3D baseTR, int edges)
        {
            const int basementThicknessMax = 200;
            const int xBasementOutlineCornerPointRandomFactor = 10;
            const int yBasementOutlineCornerPointRandomFactor = 7;
            const double basementOutlineVariertAnchorStepping = 25.1;

            double x, y;
            // A new unseeded Random on every call, so the jittered sides come out different on
            // each rebuild.
            Random r = new Random();
            // One list per side, each running from its first corner to the next, plus the complete
            // loop; the side lists become the four edge paths and the complete list becomes the
            // extrusion.
            IList<Point3D> ptListLB = new List<Point3D>();
            IList<Point3D> ptListRB = new List<Point3D>();
            IList<Point3D> ptListRT = new List<Point3D>();
            IList<Point3D> ptListLT = new List<Point3D>();
            IList<Point3D> ptListComplete = new List<Point3D>();
            // Drawn thickness is capped at 200 mm: a 350 mm base is drawn 200 high, while the
            // BaseH dimension in RebuildBasement still reports 350.
            double b_th = Math.Min(Pos2Draw.Basement.Thickness[Linear.mm], basementThicknessMax);

            Point3D pt = null;
            ptListComplete.Add(baseLP);
            ptListLB.Add(new Point3D(baseLP.X, baseLP.Y, baseLP.Z));
            // Bit 8 keeps the minimum-Y side straight; when it is clear, intermediate points are
            // added along that side.
            if (!((Pos2Draw.Geometry.Edges & 8) == 8))
            {
                // Step count from side length: a 300 mm side gives 300 / 25.1 = 11.95, truncated
                // to 11, so the loop adds 10 points. Each one advances 25.1 plus an integer from
                // -10 to 9 and is moved off the side line by -7 to 6, since Random.Next excludes
                // its upper bound.
                int iSteps = Convert.ToInt32(Math.Truncate((baseTR.X - baseLP.X) / basementOutlineVariertAnchorStepping));
                x = baseLP.X;
                for (int i = 0; i < iSteps - 1; i++)
                {
                    x = x + basementOutlineVariertAnchorStepping + r.Next(-xBasementOutlineCornerPointRandomFactor, xBasementOutlineCornerPointRandomFactor);
                    pt = new Point3D(x, baseLP.Y + r.Next(-yBasementOutlineCornerPointRandomFactor, yBasementOutlineCornerPointRandomFactor), baseLP.Z);
                    ptListLB.Add(pt);
                    ptListComplete.Add(new Point3D(pt.X, pt.Y, pt.Z));
                }

            }
            // The corner goes into both the finishing side list and the next one, so neighbouring
            // edge paths share their end points.
            ptListLB.Add(new Point3D(baseTR.X, baseLP.Y, baseLP.Z));
            ptListComplete.Add(new Point3D(baseTR.X, baseLP.Y, baseLP.Z));
            ptListRB.Add(new Point3D(baseTR.X, baseLP.Y, baseLP.Z));
            // Bit 2 governs the maximum-X side, stepping Y upward with the same jitter ranges.
            if (!((Pos2Draw.Geometry.Edges & 2) == 2))
            {
                int iSteps = Convert.ToInt32(Math.Truncate((baseTR.Y - baseLP.Y) / basementOutlineVariertAnchorStepping));
                y = baseLP.Y;
                for (int i = 0; i < iSteps - 1; i++)
                {
                    y = y + basementOutlineVariertAnchorStepping + r.Next(-xBasementOutlineCornerPointRandomFactor, xBasementOutlineCornerPointRandomFactor);
                    pt = new Point3D(baseTR.X + r.Next(-yBasementOutlineCornerPointRandomFactor, yBasementOutlineCornerPointRandomFactor), y, baseLP.Z);
                    ptListRB.Add(pt);
                    ptListComplete.Add(new Point3D(pt.X, pt.Y, pt.Z));
                }
            }
            // The far corner closes the right side and, as the same point, opens the maximum-Y
            // side.
            ptListRB.Add(new Point3D(baseTR.X, baseTR.Y, baseTR.Z));
            ptListRT.Add(baseTR);
            ptListComplete.Add(new Point3D(baseTR.X, baseTR.Y, baseTR.Z));
            // Bit 4 governs the maximum-Y side, stepping X back down from baseTR.X.
            if (!((Pos2Draw.Geometry.Edges & 4) == 4))
            {
                int iSteps = Convert.ToInt32(Math.Truncate((baseTR.X - baseLP.X) / basementOutlineVariertAnchorStepping));
                x = baseTR.X;
                for (int i = 0; i < iSteps - 1; i++)
                {
                    x = x - basementOutlineVariertAnchorStepping + r.Next(-xBasementOutlineCornerPointRandomFactor, xBasementOutlineCornerPointRandomFactor);
                    pt = new Point3D(x, baseTR.Y + r.Next(-yBasementOutlineCornerPointRandomFactor, yBasementOutlineCornerPointRandomFactor), baseLP.Z);
                    ptListRT.Add(pt);
                    ptListComplete.Add(new Point3D(pt.X, pt.Y, pt.Z));
                }
            }
            ptListRT.Add(new Point3D(baseLP.X, baseTR.Y, baseLP.Z));
            ptListComplete.Add(new Point3D(baseLP.X, baseTR.Y, baseLP.Z));
            ptListLT.Add(new Point3D(baseLP.X, baseTR.Y, baseLP.Z));
            // Bit 1 governs the minimum-X side, stepping Y back down towards baseLP.
            if (!((Pos2Draw.Geometry.Edges & 1) == 1))
            {
                int iSteps = Convert.ToInt32(Math.Truncate((baseTR.Y - baseLP.Y) / basementOutlineVariertAnchorStepping));
                y = baseTR.Y;
                for (int i = 0; i < iSteps - 1; i++)
                {
                    y = y - basementOutlineVariertAnchorStepping + r.Next(-xBasementOutlineCornerPointRandomFactor, xBasementOutlineCornerPointRandomFactor);
                    pt = new Point3D(baseLP.X + r.Next(-yBasementOutlineCornerPointRandomFactor, yBasementOutlineCornerPointRandomFactor), y, baseLP.Z);
                    ptListLT.Add(pt);
                    ptListComplete.Add(new Point3D(pt.X, pt.Y, pt.Z));
                }
            }
            ptListLT.Add(new Point3D(baseLP.X, baseLP.Y, baseLP.Z));
            // The loop ends on baseLP again, so the first and last points of the complete list
            // coincide and the polygon is closed.
            ptListComplete.Add(baseLP);
            // Extruded from z = 0 to the capped thickness; the slab is not selectable and carries
            // Basement in EntityData.
            Mesh shape = MakeExtrude(ptListComplete, b_th);
            shape.Selectable = false;
            shape.EntityData = "Basement";
            AddEntityWithMaterial(ref shape, concreteMatName);

            // The four sides are added as selectable paths tagged EdgeBottom, EdgeRight, EdgeTop
            // and EdgeLeft, lifted by the drawn thickness so they lie on the slab's top face.
            LinearPath lpbottom = new LinearPath(ptListLB);
            lpbottom.Selectable = true;
            lpbottom.EntityData = "EdgeBottom";
            lpbottom.Translate(new Vector3D(0, 0, b_th));
            lpbottom.ColorMethod = colorMethodType.byEntity;
            lpbottom.Color = Color.Gray;
            Entities.Add(lpbottom);
            LinearPath lpright = new LinearPath(ptListRB);
            lpright.Selectable = true;
            lpright.EntityData = "EdgeRight";
            lpright.Translate(new Vector3D(0, 0, b_th));
            lpright.ColorMethod = colorMethodType.byEntity;
            lpright.Color = Color.Gray;
            Entities.Add(lpright);
            LinearPath lptop = new LinearPath(ptListRT);
            lptop.Selectable = true;
            lptop.EntityData = "EdgeTop";
            lptop.Translate(new Vector3D(0, 0, b_th));
            lptop.ColorMethod = colorMethodType.byEntity;
            lptop.Color = Color.Gray;
            Entities.Add(lptop);
            LinearPath lpleft = new LinearPath(ptListLT);
            lpleft.Selectable = true;
            lpleft.EntityData = "EdgeLeft";
            lpleft.Translate(new Vector3D(0, 0, b_th));
            lpleft.ColorMethod = colorMethodType.byEntity;
            lpleft.Color = Color.Gray;
            Entities.Add(lpleft);

            // Returns the closed loop of corners and jitter points in drawing order.
            return ptListComplete;
        }
        /// <summary>
        /// Draws the X axis as a centre line from the origin to offsetX + 190 (a 50 gap, the
        /// 65-long arrow and a 75 overhang) at offsetZ + 10, the height the shear arrows use, and
        /// puts the letter X at its far end.
        /// </summary>
        protected void createXAxis(double offsetX, double offsetZ)
        {
            try
            {
                var lineX = new Line(new Point3D(0, 0, offsetZ + 10), new Point3D(offsetX + 50 + cylLength + coneLength + 75, 0, offsetZ + 10));
                lineX.LineTypeMethod = colorMethodType.byEntity;
                lineX.LineTypeName = "centeraxis";
                lineX.Selectable = false;
                lineX.EntityData = "X-axis";
                Entities.Add(lineX, "Default", Color.DarkSlateGray);

                Point3D pt = new Point3D(offsetX + 50 + cylLength + coneLength + 75, 0, offsetZ + 10);
                // A zero offset vector puts the letter right at the line end, where the load
                // labels are instead pushed off by their offset vectors.
                PropLabel labelX = new PropLabel(pt, "X", axislabelfont, labeltxtcolor, new Vector2D(0, 0));
                labelX.Selectable = false;
                Labels.Add(labelX);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Same construction as the X axis, but along Y and measured from offsetY.
        /// </summary>
        protected void createYAxis(double offsetY, double offsetZ)
        {
            try
            {
                var lineY = new Line(new Point3D(0, 0, offsetZ + 10), new Point3D(0, offsetY + 50 + cylLength + coneLength + 75, offsetZ + 10));
                lineY.LineTypeMethod = colorMethodType.byEntity;
                lineY.LineTypeName = "centeraxis";
                lineY.Selectable = false;
                lineY.EntityData = "Y-axis";
                Entities.Add(lineY, "Default", Color.DarkSlateGray);

                Point3D pt = new Point3D(0, offsetY + 50 + cylLength + coneLength + 75, offsetZ + 10);
                PropLabel labelY = new PropLabel(pt, "Y", axislabelfont, labeltxtcolor, new Vector2D(0, 0));
                labelY.Selectable = false;
                Labels.Add(labelY);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// The Z axis starts at offsetZ itself rather than 10 above it and ends at offsetZ + 190,
        /// above the Nd arrow's top at offsetZ + 115.
        /// </summary>
        protected void createZAxis(double offsetZ)
        {
            try
            {
                var lineZ = new Line(new Point3D(0, 0, offsetZ), new Point3D(0, 0, offsetZ + 50 + cylLength + coneLength + 75));
                lineZ.LineTypeMethod = colorMethodType.byEntity;
                lineZ.LineTypeName = "centeraxis";
                lineZ.Selectable = false;
                lineZ.EntityData = "Z-axis";
                Entities.Add(lineZ, "Default", Color.DarkSlateGray);

                Point3D pt = new Point3D(0, 0, offsetZ + 50 + cylLength + coneLength + 75);
                PropLabel labelZ = new PropLabel(pt, "Z", axislabelfont, labeltxtcolor, new Vector2D(0, 0));
                labelZ.Selectable = false;
                Labels.Add(labelZ);

            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Draws the axial force Nd as a vertical arrow on the Z axis starting 50 above offsetZ.
        /// The rotation about Y turns the arrow's shaft to +Z; a negative Nd uses the opposite
        /// rotation and moves the base to the top, so the same span is used with the tip at the
        /// bottom. With offsetZ = 200 a positive Nd spans z 250 to 315 pointing up, and a negative
        /// one spans the same range with its tip at 250. Zero counts as positive.
        /// </summary>
        protected void createArrowNd(double offsetZ)
        {
            try
            {
                Mesh arrow = Mesh.CreateArrow(cylRadius, cylLength, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t = new Translation(0, 0, offsetZ + 50);
                Rotation r = new Rotation(-Math.PI / 2, Vector3D.AxisY);
                if (Pos2Draw.Loads.ActiveLoad.Nd[Pointload.kN] < 0)
                {
                    t = new Translation(0, 0, offsetZ + 50 + cylLength + coneLength);
                    r = new Rotation(Math.PI / 2, Vector3D.AxisY);
                }
                // t * r applies the rotation first and the translation second, so the arrow turns
                // about its own base before it is moved.
                arrow.TransformBy(t * r);
                arrow.EntityData = "Nd";
                Entities.Add(arrow, "Default", arrowcolor);
                // The label sits at the tip in both cases: z = offsetZ + 115 for a positive load,
                // offsetZ + 50 for a negative one.
                Point3D arrowLabelPos = new Point3D(0, 0, offsetZ + 50 + cylLength + coneLength);
                if (Pos2Draw.Loads.ActiveLoad.Nd[Pointload.kN] < 0)
                    arrowLabelPos = new Point3D(0, 0, offsetZ + 50);
                // The absolute value is shown with two decimals, since the arrow direction already
                // carries the sign: -12.5 kN reads 12.50 kN.
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.Nd[Pointload.kN]).ToString("0.00") + " kN", labelfont, labeltxtcolor, labelvec);
                // Translucent white fill (alpha 88) behind the text; NameProp tags the label with
                // the same name the arrow mesh carries in EntityData.
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.NameProp = "Nd";
                arrowlabel.Selectable = true;
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Horizontal shear arrow Vx along +X, starting 50 beyond offsetX at offsetZ + 10. A
        /// negative value turns it 180 degrees about Z and moves the base to offsetX + 115, so its
        /// tip lands at offsetX + 50 and the arrow covers the same span.
        /// </summary>
        protected void createArrowVx(double offsetX, double offsetZ)
        {
            try
            {
                Mesh arrow = Mesh.CreateArrow(cylRadius, cylLength, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t = new Translation(offsetX + 50, 0, offsetZ + 10);
                Rotation r = new Rotation(0, Vector3D.AxisZ);
                if (Pos2Draw.Loads.ActiveLoad.Vx[Pointload.kN] < 0)
                {
                    t = new Translation(offsetX + 50 + cylLength + coneLength, 0, offsetZ + 10);
                    r = new Rotation(Math.PI, Vector3D.AxisZ);
                }
                arrow.TransformBy(t * r);
                arrow.EntityData = "Vx";
                Entities.Add(arrow, "Default", arrowcolor);
                // Label at the tip: offsetX + 115 for a positive load, offsetX + 50 for a negative
                // one, shifted on screen by (10, 20).
                Point3D arrowLabelPos = new Point3D(offsetX + 50 + cylLength + coneLength, 0, offsetZ + 10);
                if (Pos2Draw.Loads.ActiveLoad.Vx[Pointload.kN] < 0)
                    arrowLabelPos = new Point3D(offsetX + 50, 0, offsetZ + 10);
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.Vx[Pointload.kN]).ToString("0.00") + " kN", labelfont, labeltxtcolor, new Vector2D(10, 20));
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.NameProp = "Vx";
                arrowlabel.Selectable = true;
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Shear arrow Vy along the Y axis beyond offsetY: a quarter turn about Z points it to +Y,
        /// and for a negative value three quarters point it to -Y with the base moved to offsetY +
        /// 115.
        /// </summary>
        protected void createArrowVy(double offsetY, double offsetZ)
        {
            try
            {
                Mesh arrow = Mesh.CreateArrow(cylRadius, cylLength, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t = new Translation(0, offsetY + 50, offsetZ + 10);
                Rotation r = new Rotation(Math.PI / 2, Vector3D.AxisZ);
                if (Pos2Draw.Loads.ActiveLoad.Vy[Pointload.kN] < 0)
                {
                    t = new Translation(0, offsetY + 50 + cylLength + coneLength, offsetZ + 10);
                    r = new Rotation(3 * Math.PI / 2, Vector3D.AxisZ);
                }
                arrow.TransformBy(t * r);
                arrow.EntityData = "Vy";
                Entities.Add(arrow, "Default", arrowcolor);
                Point3D arrowLabelPos = new Point3D(0, offsetY + 50 + cylLength + coneLength, offsetZ + 10);
                if (Pos2Draw.Loads.ActiveLoad.Vy[Pointload.kN] < 0)
                    arrowLabelPos = new Point3D(0, offsetY + 50, offsetZ + 10);
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.Vy[Pointload.kN]).ToString("0.00") + " kN", labelfont, labeltxtcolor, labelvec1);
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.NameProp = "Vy";
                arrowlabel.Selectable = true;
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Draws Mx as a 270-degree tube ring of radius mRadius around the X axis line at offsetX +
        /// 90, with a cone at one end of the ring. The sign only picks the cone: positive puts it
        /// on top of the ring pointing towards -Y, negative puts it at y = -mRadius pointing up.
        /// The ring itself is the same for both signs.
        /// </summary>
        protected void createArrowMx(double offsetX, double offsetZ)
        {
            try
            {
                // A shaft length of 0.001 leaves only the cone visible; the ring built below is
                // the body of the arrow.
                Mesh arrow = Mesh.CreateArrow(cylRadius, 0.001, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t;
                if (Pos2Draw.Loads.ActiveLoad.Mx[PointMoment.kNm] < 0)
                {
                    arrow.Rotate(Utility.DegToRad(-90), Vector3D.AxisY);
                    t = new Translation(0, -mRadius, 0);
                    arrow.TransformBy(t);
                }
                else
                {
                    arrow.Rotate(Utility.DegToRad(-90), Vector3D.AxisZ);
                    t = new Translation(0, 0, mRadius);
                    arrow.TransformBy(t);
                }
                // Both cases then get the same shift, which puts the ring centre on the X axis
                // line at offsetX + 90, between the base and tip of the Vx arrow (offsetX + 50 to
                // + 115).
                t = new Translation(offsetX + 90, 0, offsetZ + 10);
                arrow.TransformBy(t);
                arrow.EntityData = "Mx";
                Entities.Add(arrow, "Default", arrowcolor);


                // The tube is a circle of the shaft radius swept 3π/2 around an X-direction axis
                // through (0, -mRadius, 0), which gives a ring centred there. The 180-degree turn
                // about X moves that centre to (0, mRadius, 0), and the shift by -mRadius in Y
                // brings it to (offsetX + 90, 0, offsetZ + 10).
                Circle curveXY = new Circle(Plane.XY, cylRadius);
                Region region = new Region(curveXY);
                Mesh cMesh = region.ConvertToMesh(0.15, devDept.Eyeshot.Entities.Mesh.natureType.Plain);
                cMesh.RevolvePlanar(0.0, 3 * Math.PI / 2, Vector3D.AxisX, new Point3D(0, -mRadius, 0), 64, Mesh.natureType.Smooth);
                cMesh.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                cMesh.Rotate(Utility.DegToRad(-180), Vector3D.AxisX);
                t = new Translation(offsetX + 90, -mRadius, offsetZ + 10);
                cMesh.TransformBy(t);
                cMesh.EntityData = "Mx";
                Entities.Add(cMesh, "Default", arrowcolor);

                // The label goes next to the cone's end of the ring in each case and is anchored
                // at its bottom centre.
                Point3D arrowLabelPos = new Point3D(offsetX + 90, -coneLength, offsetZ + 10 + mRadius);
                if (Pos2Draw.Loads.ActiveLoad.Mx[PointMoment.kNm] < 0)
                    arrowLabelPos = new Point3D(offsetX + 90, -mRadius, offsetZ + 10 + coneLength);
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.Mx[PointMoment.kNm]).ToString("0.00") + " kNm", labelfont, labeltxtcolor, labelvec);
                arrowlabel.Alignment = System.Drawing.ContentAlignment.BottomCenter;
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.Selectable = true;
                arrowlabel.NameProp = "Mx";
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Draws My as a 270-degree ring around the Y axis line at offsetY + 90, built like Mx. A
        /// negative My turns the cone to point up and leaves it at x = mRadius after the final
        /// shift; a positive My lifts it to the top of the ring, where it points along +X.
        /// </summary>
        protected void createArrowMy(double offsetY, double offsetZ)
        {
            try
            {
                Mesh arrow = Mesh.CreateArrow(cylRadius, 0.001, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t;
                if (Pos2Draw.Loads.ActiveLoad.My[PointMoment.kNm] < 0)
                    arrow.Rotate(Utility.DegToRad(-90), Vector3D.AxisY);
                else
                {
                    t = new Translation(-mRadius, 0, mRadius);
                    arrow.TransformBy(t);
                }
                t = new Translation(mRadius, offsetY + 90, offsetZ + 10);
                arrow.TransformBy(t);
                arrow.EntityData = "My";
                Entities.Add(arrow, "Default", arrowcolor);

                // Sweeping about the Y direction through (-mRadius, 0, 0) gives a ring centred
                // there; the following shift by +mRadius in X centres it on the Y axis line.
                Circle curveXY = new Circle(Plane.XY, cylRadius);
                Region region = new Region(curveXY);
                Mesh cMesh = region.ConvertToMesh(0.15, devDept.Eyeshot.Entities.Mesh.natureType.Plain);
                cMesh.RevolvePlanar(0.0, 3 * Math.PI / 2, Vector3D.AxisY, new Point3D(-mRadius, 0, 0), 64, Mesh.natureType.Smooth);
                cMesh.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                t = new Translation(mRadius, offsetY + 90, offsetZ + 10);
                cMesh.TransformBy(t);
                cMesh.EntityData = "My";
                Entities.Add(cMesh, "Default", arrowcolor);

                // The label sits beside the cone: near the ring top for a positive moment, near x
                // = mRadius for a negative one.
                Point3D arrowLabelPos = new Point3D(coneLength, offsetY + 90, offsetZ + 10 + mRadius);
                if (Pos2Draw.Loads.ActiveLoad.My[PointMoment.kNm] < 0)
                    arrowLabelPos = new Point3D(mRadius, offsetY + 90, offsetZ + 10 + coneLength);
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.My[PointMoment.kNm]).ToString("0.00") + " kNm", labelfont, labeltxtcolor, new Vector2D(-40, 20));
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.Selectable = true;
                arrowlabel.NameProp = "My";
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }

        }
        /// <summary>
        /// Draws Mz as a horizontal ring around the Z axis at offsetZ + 90, above the Nd arrow. A
        /// positive Mz leaves the cone pointing along +X at y = -mRadius; a negative one turns it
        /// to -Y and places it at x = mRadius.
        /// </summary>
        protected void createArrowMz(double offsetZ)
        {
            try
            {
                Mesh arrow = Mesh.CreateArrow(cylRadius, 0.001, coneRadius, coneLength);
                arrow.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                Translation t;
                if (Pos2Draw.Loads.ActiveLoad.Mz[PointMoment.kNm] < 0)
                {
                    arrow.Rotate(Utility.DegToRad(-90), Vector3D.AxisZ);
                    t = new Translation(mRadius, 0, 0);
                    arrow.TransformBy(t);
                }
                else
                {
                    t = new Translation(0, -mRadius, 0);
                    arrow.TransformBy(t);
                }
                t = new Translation(0, 0, offsetZ + 90);
                arrow.TransformBy(t);
                arrow.EntityData = "Mz";
                Entities.Add(arrow, "Default", arrowcolor);

                // A circle in the ZX plane swept about Z gives a horizontal ring; the axis runs
                // through (-mRadius, 0, 0), and the shift by +mRadius in X centres the ring on the
                // Z axis.
                Circle curveXY = new Circle(Plane.ZX, cylRadius);
                Region region = new Region(curveXY);
                Mesh cMesh = region.ConvertToMesh(0.15, Mesh.natureType.Plain);
                cMesh.RevolvePlanar(0.0, 3 * Math.PI / 2, Vector3D.AxisZ, new Point3D(-mRadius, 0, 0), 64, Mesh.natureType.Smooth);
                cMesh.EdgeStyle = Mesh.edgeStyleType.FlatOnly;
                t = new Translation(mRadius, 0, offsetZ + 90);
                cMesh.TransformBy(t);
                cMesh.EntityData = "Mz";
                Entities.Add(cMesh, "Default", arrowcolor);

                Point3D arrowLabelPos = new Point3D(coneLength, -mRadius, offsetZ + 90);
                if (Pos2Draw.Loads.ActiveLoad.Mz[PointMoment.kNm] < 0)
                    arrowLabelPos = new Point3D(mRadius, -coneLength, offsetZ + 90);
                PropLabel arrowlabel = new PropLabel(arrowLabelPos, Math.Abs(Pos2Draw.Loads.ActiveLoad.Mz[PointMoment.kNm]).ToString("0.00") + " kNm", labelfont, labeltxtcolor, new Vector2D(-40, -20));
                arrowlabel.FillColor = Color.FromArgb(88, Color.White);
                arrowlabel.Selectable = true;
                arrowlabel.NameProp = "Mz";
                Labels.Add(arrowlabel);
            }
            catch (Exception)
            {
                throw;
            }

        }
        /// <summary>
        /// Rebuilds the whole scene from Pos2Draw in a fixed order: slab and edges, plate with
        /// holes, anchor heads and numbers, arrows and axes, then dimensions, and finally the
        /// bounding box and a redraw. After the centring step every coordinate is relative to the
        /// middle of the anchor bounding box, with Y negated. A null model leaves the scene
        /// untouched; zero anchors clear it and leave it empty.
        /// </summary>
        public void RebuildBasement()
        {
            // Smallest margin from the anchors to the slab edge; it is reused below as
            // safeDistance, the spacing of the dimension text.
            const double anchorPointsDistanceToBasementBorder = 50;
            try
            {
                if (pos2draw == null)
                    return;

                // Both collections are cleared, so nothing from an earlier rebuild survives,
                // including labels added by the arrow and axis builders.
                Entities.Clear();
                Labels.Clear();
                int numAnchor = Pos2Draw.Geometry.AnchorPts.Count;
                if (numAnchor < 1)
                    return;
                // Bounding box of the anchors in their input coordinates, seeded with the first
                // point so the union starts from a real anchor rather than the origin.
                Rect anchorBounds = new Rect(Pos2Draw.Geometry.AnchorPts[0], Pos2Draw.Geometry.AnchorPts[0]);
                for (int i = 0; i < numAnchor; i++)
                {
                    anchorBounds.Union(Pos2Draw.Geometry.AnchorPts[i]);
                }
                // Default side distance when a C value is not used: R plus 50 if R exceeds 50,
                // else 100. R1 = 120 gives 170; R1 = 30 gives 100.
                double r1 = (Pos2Draw.Geometry.R1[Linear.mm]) > anchorPointsDistanceToBasementBorder ? Pos2Draw.Geometry.R1[Linear.mm] + anchorPointsDistanceToBasementBorder : anchorPointsDistanceToBasementBorder + 50;
                double r2 = (Pos2Draw.Geometry.R2[Linear.mm]) > anchorPointsDistanceToBasementBorder ? Pos2Draw.Geometry.R2[Linear.mm] + anchorPointsDistanceToBasementBorder : anchorPointsDistanceToBasementBorder + 50;

                // A positive C value is taken as given; zero or negative falls back to the R-based
                // default.
                double c1 = Pos2Draw.Geometry.C1[Linear.mm] > 0 ? Pos2Draw.Geometry.C1[Linear.mm] : r1;
                double c2 = Pos2Draw.Geometry.C2[Linear.mm] > 0 ? Pos2Draw.Geometry.C2[Linear.mm] : r2;
                double c3 = Pos2Draw.Geometry.C3[Linear.mm] > 0 ? Pos2Draw.Geometry.C3[Linear.mm] : r1;
                double c4 = Pos2Draw.Geometry.C4[Linear.mm] > 0 ? Pos2Draw.Geometry.C4[Linear.mm] : r2;

                // A clear Edges bit replaces C with the default, so only sides whose bit is set
                // use their own C value. Bit 2 goes with C1 (maximum X), 8 with C2, 1 with C3
                // (minimum X) and 4 with C4, the same bits CreateBasementOutline tests for those
                // sides.
                if (!((Pos2Draw.Geometry.Edges & 2) == 2)) c1 = r1;
                if (!((Pos2Draw.Geometry.Edges & 8) == 8)) c2 = r2;
                if (!((Pos2Draw.Geometry.Edges & 1) == 1)) c3 = r1;
                if (!((Pos2Draw.Geometry.Edges & 4) == 4)) c4 = r2;

                // Each offset is capped at R plus 250 so a large edge distance does not blow up
                // the slab: R1 = 120 and C1 = 500 give 380 > 250, so the right offset becomes 370,
                // while C1 = 300 gives 180 and stays 300. The trailing numbers tag C1 to C4.
                double basementRightOffset = (c1 - Pos2Draw.Geometry.R1[Linear.mm]) > 250 ? 250 + Pos2Draw.Geometry.R1[Linear.mm] : c1;              //1
                double basementTopOffset = (c2 - Pos2Draw.Geometry.R2[Linear.mm]) > 250 ? 250 + Pos2Draw.Geometry.R2[Linear.mm] : c2;                 //2
                double basementLeftOffset = (c3 - Pos2Draw.Geometry.R1[Linear.mm]) > 250 ? 250 + Pos2Draw.Geometry.R1[Linear.mm] : c3;                //3
                double basementBottomOffset = (c4 - Pos2Draw.Geometry.R2[Linear.mm]) > 250 ? 250 + Pos2Draw.Geometry.R2[Linear.mm] : c4;              //4
                Point2D topLeft = new Point2D(anchorBounds.Left - basementLeftOffset, anchorBounds.Top - basementBottomOffset);
                Point2D topRight = new Point2D(anchorBounds.Right + basementRightOffset, anchorBounds.Top - basementBottomOffset);
                Point2D bottomLeft = new Point2D(anchorBounds.Left - basementLeftOffset, anchorBounds.Bottom + basementTopOffset);
                Point2D bottomRight = new Point2D(anchorBounds.Right + basementRightOffset, anchorBounds.Bottom + basementTopOffset);
                double width = Math.Abs(topRight.X - topLeft.X);
                double height = Math.Abs(topRight.Y - bottomRight.Y);
                // Same 200 mm cap as in CreateBasementOutline, so the plate, anchors and arrows
                // sit on the drawn slab top.
                double b_th = Pos2Draw.Basement.Thickness[Linear.mm];
                b_th = Math.Min(b_th, 200);

                //anchor points arrangement inside outline
                double dx = (anchorBounds.Left + anchorBounds.Right) / 2;
                // dx and dy are the centre of the anchor bounding box; each point is moved so this
                // centre becomes the origin, and its Y is taken as dy - Y, which flips the Y axis.
                double dy = (anchorBounds.Top + anchorBounds.Bottom) / 2;
                List<Point2D> centredAnchorPts = new List<Point2D>();
                // Starting from a zero-size rect at the origin does not widen the bounds, because
                // centred points straddle zero on both axes; a single anchor gives an all-zero
                // rect.
                Rect newAnchorBounds = new Rect(0, 0, 0, 0);
                for (int cnt = 0; cnt < numAnchor; cnt++)
                {
                    centredAnchorPts.Add(new Point2D((Pos2Draw.Geometry.AnchorPts[cnt].X - dx), (dy - Pos2Draw.Geometry.AnchorPts[cnt].Y)));
                    newAnchorBounds.Union(new System.Windows.Point(Pos2Draw.Geometry.AnchorPts[cnt].X - dx, dy - Pos2Draw.Geometry.AnchorPts[cnt].Y));
                }
                // Sorted copies for the spacing dimensions; centredAnchorPts itself keeps the
                // AnchorPts order, which the hole and anchor loops index by the same i.
                sortedXAnchorPts = new List<Point2D>(centredAnchorPts);
                sortedXAnchorPts.Sort(xycompare);
                sortedYAnchorPts = new List<Point2D>(sortedXAnchorPts);
                sortedYAnchorPts.Sort(yxcompare);
                // Slab extent in the centred frame. System.Windows.Rect has Top as its minimum Y,
                // so top here is the minimum-Y side and bottom the maximum-Y side.
                double left = newAnchorBounds.Left - basementLeftOffset;
                double right = newAnchorBounds.Right + basementRightOffset;
                double bottom = newAnchorBounds.Bottom + basementBottomOffset;
                double top = newAnchorBounds.Top - basementTopOffset;
                // Plate rectangle: the anchor bounds grown by R1 in X and R2 in Y. rightNoOffset
                // is the minimum-X side and leftNoOffset the maximum-X side, bottomNoOffset is
                // minimum Y and topNoOffset maximum Y. Anchors at X = ±100 with R1 = 120 give a
                // plate from -220 to 220.
                double rightNoOffset = newAnchorBounds.Left - Pos2Draw.Geometry.R1[Linear.mm];
                double leftNoOffset = newAnchorBounds.Right + Pos2Draw.Geometry.R1[Linear.mm];
                double topNoOffset = newAnchorBounds.Bottom + Pos2Draw.Geometry.R2[Linear.mm];
                double bottomNoOffset = newAnchorBounds.Top - Pos2Draw.Geometry.R2[Linear.mm];

                // baseLP is the minimum corner and baseTR the maximum corner of the slab, both at
                // z = 0.
                IList<Point3D> basementOutline = CreateBasementOutline(new Point3D(left, top, 0), new Point3D(right, bottom, 0), Pos2Draw.Geometry.Edges);

                double shapeDepth = 10;		                                                                                    //Extrude height of all cuts
                // Round holes have radius 6. A slot is two half-circles of that radius whose
                // centres sit 10 to either side of the anchor, so it is 32 long and 12 wide.
                double holeRadius = 6;
                double incr_offset = 10;
                System.Drawing.Color cutShapeColor = System.Drawing.Color.Cyan;

                // The plate, holes and optional lever block are only built when a group layout is
                // set; without one, shapeDepth becomes 0 and the anchor heads sit directly on the
                // slab.
                if (Pos2Draw.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None)
                {
                    Rect cutsOuterBounds = new Rect(basementLeftOffset, basementTopOffset, anchorBounds.Width, anchorBounds.Height);
                    LinearPath outlineCut = new LinearPath(new Point3D(rightNoOffset, bottomNoOffset, b_th),
                                                            new Point3D(leftNoOffset, bottomNoOffset, b_th),
                                                            new Point3D(leftNoOffset, topNoOffset, b_th),
                                                            new Point3D(rightNoOffset, topNoOffset, b_th),
                                                            new Point3D(rightNoOffset, bottomNoOffset, b_th));
                    // One hole curve per anchor in AnchorPts order; together with the plate
                    // rectangle they form one region with holes.
                    ICurve[] anchorCutShapes = new ICurve[Pos2Draw.Geometry.AnchorPts.Count];
                    for (int i = 0; i < Pos2Draw.Geometry.AnchorPts.Count; i++)
                    {
                        // A hole vector of length 0.5 or more gives a slot, along X when its X
                        // part exceeds 0.5, else along Y when its Y part does; an anchor with no
                        // hole vector or a shorter one gets a round hole.
                        if (Pos2Draw.Geometry.HolePts.Count > i && Pos2Draw.Geometry.HolePts[i].Length >= 0.5)
                        {
                            Point3D LeftPt = new Point3D(centredAnchorPts[i].X, centredAnchorPts[i].Y, b_th);
                            Point3D RightPt = new Point3D(centredAnchorPts[i].X, centredAnchorPts[i].Y, b_th);

                            if (Math.Abs(Pos2Draw.Geometry.HolePts[i].X) > 0.5)
                            {
                                // LeftPt is moved to +10 and RightPt to -10 in X, so each arc's
                                // centre is one end of the slot's straight part.
                                LeftPt.X += incr_offset;
                                RightPt.X -= incr_offset;

                                // The straight sides run holeRadius above and below the two
                                // centres, and the arcs close the ends; in the order added, the
                                // four pieces form a counter-clockwise loop.
                                Line topLine = new Line(new Point3D(LeftPt.X, LeftPt.Y + holeRadius, b_th), new Point3D(RightPt.X, RightPt.Y + holeRadius, b_th));
                                Line botLine = new Line(new Point3D(RightPt.X, RightPt.Y - holeRadius, b_th), new Point3D(LeftPt.X, LeftPt.Y - holeRadius, b_th));
                                Arc leftArc = new Arc(Plane.XY, LeftPt, holeRadius, Utility.DegToRad(-90), Utility.DegToRad(90));
                                Arc rightArc = new Arc(Plane.XY, RightPt, holeRadius, Utility.DegToRad(90), Utility.DegToRad(270));

                                Line botVirtualLine = new Line(new Point3D(RightPt.X, RightPt.Y + holeRadius, b_th)
                                                                , new Point3D(RightPt.X, RightPt.Y - holeRadius, b_th));
                                Line topVirtualLine = new Line(new Point3D(LeftPt.X, LeftPt.Y - holeRadius, b_th)
                                                                , new Point3D(LeftPt.X, LeftPt.Y + holeRadius, b_th));
                                List<ICurve> icurvelist = new List<ICurve>();
                                icurvelist.Add(leftArc);
                                icurvelist.Add(topLine);
                                icurvelist.Add(rightArc);
                                icurvelist.Add(botLine);
                                anchorCutShapes[i] = new CompositeCurve(icurvelist,true);
                                // With IsToFillHoles set, the slot shape is also extruded 10 high
                                // as a cyan filler at plate level, lifted by Lever for stand-off.
                                if (Pos2Draw.IsToFillHoles == true)
                                {
                                    Region anchorCutRegion = new Region(anchorCutShapes[i]);
                                    Mesh anchorCutMesh = anchorCutRegion.ConvertToMesh(0.15, Mesh.natureType.Plain);
                                    anchorCutMesh.ExtrudePlanar(new Vector3D(0, 0, shapeDepth));
                                    if (Pos2Draw.Geometry.IsStandOff)
                                        anchorCutMesh.Translate(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));
                                    Entities.Add(anchorCutMesh, "Default", cutShapeColor);
                                }
                                // Reversing makes the hole loop clockwise, against the
                                // counter-clockwise plate rectangle, as an inner contour of the
                                // region.
                                anchorCutShapes[i].Reverse();

                            }
                            else if (Math.Abs(Pos2Draw.Geometry.HolePts[i].Y) > 0.5)
                            {
                                // Y slot: the centres sit 10 above and below the anchor, and the
                                // straight sides run holeRadius to either side in X.
                                LeftPt.Y += incr_offset;
                                RightPt.Y -= incr_offset;

                                Line topLine = new Line(new Point3D(LeftPt.X - holeRadius, LeftPt.Y, b_th), new Point3D(RightPt.X - holeRadius, RightPt.Y, b_th));
                                Line botLine = new Line(new Point3D(RightPt.X + holeRadius, RightPt.Y, b_th), new Point3D(LeftPt.X + holeRadius, LeftPt.Y, b_th));
                                Arc leftArc = new Arc(Plane.XY, LeftPt, holeRadius, Utility.DegToRad(0), Utility.DegToRad(180));
                                Arc rightArc = new Arc(Plane.XY, RightPt, holeRadius, Utility.DegToRad(180), Utility.DegToRad(360));
                                anchorCutShapes[i] = new CompositeCurve(leftArc, topLine, rightArc, botLine);
                                if (Pos2Draw.IsToFillHoles == true)
                                {
                                    Region anchorCutRegion = new Region(anchorCutShapes[i]);
                                    Mesh anchorCutMesh = anchorCutRegion.ConvertToMesh(0.15, Mesh.natureType.Plain);
                                    anchorCutMesh.ExtrudePlanar(new Vector3D(0, 0, shapeDepth));
                                    if (Pos2Draw.Geometry.IsStandOff)
                                        anchorCutMesh.Translate(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));
                                    Entities.Add(anchorCutMesh, "Default", cutShapeColor);
                                }
                                anchorCutShapes[i].Reverse();
                            }
                        }
                        else
                        {
                            // Round hole of radius 6 at plate-top height b_th.
                            Circle anchorCutShape = new Circle(centredAnchorPts[i].X, centredAnchorPts[i].Y, b_th, holeRadius);
                            anchorCutShapes[i] = anchorCutShape;

                            if (Pos2Draw.IsToFillHoles == true)
                            {
                                // The filler for a round hole is its own cylinder, 4 wider than
                                // the hole and 10.1 high, placed at slab top, plus Lever for
                                // stand-off; it is not built from the cut curve.
                                Mesh anchorCutMesh = Mesh.CreateCylinder(holeRadius + 4, shapeDepth + 0.1, 64);
                                double normalRiseHeight = (Pos2Draw.Geometry.IsStandOff) ? b_th + Pos2Draw.Geometry.Lever[Linear.mm] : b_th;
                                Translation t = new Translation(centredAnchorPts[i].X, centredAnchorPts[i].Y, normalRiseHeight);
                                anchorCutMesh.TransformBy(t);
                                Entities.Add(anchorCutMesh, "Default", cutShapeColor);

                            }
                            anchorCutShapes[i].Reverse();
                        }
                    }

                    // The rectangle comes first, then the hole curves, so the region has one outer
                    // loop and one inner loop per anchor.
                    List<ICurve> buildRegionList = new List<ICurve>();
                    buildRegionList.Add(outlineCut);
                    buildRegionList.AddRange(anchorCutShapes);
                    Region finalCut = new Region(buildRegionList);

                    // The plate mesh spans z from b_th to b_th + 10 before any stand-off shift.
                    Mesh plateMesh = finalCut.ConvertToMesh(0.15, Mesh.natureType.Plain);
                    plateMesh.ExtrudePlanar(new Vector3D(0, 0, shapeDepth));
                    // A stand-off plate is lifted by Lever. A cyan block with the same holes then
                    // fills the gap from the slab top to the plate when Mx or My is non-zero, or
                    // when Nd is negative and the eccentricity exceeds 0.001.
                    if (Pos2Draw.Geometry.IsStandOff && (Pos2Draw.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None))
                    {
                        plateMesh.Translate(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));

                        if (!(Pos2Draw.Loads.ActiveLoad.Mx[PointMoment.kNm] == 0 &&
                            Pos2Draw.Loads.ActiveLoad.My[PointMoment.kNm] == 0)
                            || ((Pos2Draw.Loads.ActiveLoad.Nd[Pointload.kN] < 0) && (Eccentricity.Length > 0.001)))
                        {
                            Region extrudeEmptyfinalCutReg = new Region(buildRegionList);
                            Mesh leverBlockMesh = extrudeEmptyfinalCutReg.ConvertToMesh(0.15, Mesh.natureType.Plain);
                            leverBlockMesh.ExtrudePlanar(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));
                            leverBlockMesh.Selectable = false;
                            Entities.Add(leverBlockMesh, "Default", cutShapeColor);
                        }
                    }
                    plateMesh.Selectable = false;
                    // The plate takes the metal material and cannot be selected.
                    AddEntityWithMaterial(ref plateMesh, metalMatName);
                }
                else
                    shapeDepth = 0;
                // Red head per anchor, radius 8 and 8 high, on top of the plate at b_th + 10, or
                // on the slab when there is no plate, lifted by Lever for stand-off.
                for (int cnt = 0; cnt < Pos2Draw.Geometry.AnchorPts.Count; cnt++)
                {
                    Mesh cm = MakeCylinder(8, 8, 64);
                    Translation t = new Translation(centredAnchorPts[cnt].X, centredAnchorPts[cnt].Y, b_th + shapeDepth);
                    cm.TransformBy(t);
                    cm.Selectable = false;
                    if (Pos2Draw.Geometry.IsStandOff)
                    {
                        cm.Translate(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));

                        // Counterpart of the lever-block test: with no plate layout, or with zero
                        // Mx and My and either non-negative Nd or eccentricity under 0.001, each
                        // anchor gets a rod across the gap instead of the block.
                        if (Pos2Draw.Geometry.AnchorGroupLayoutNr == AnchorGroupLayout.None ||
                                (Pos2Draw.Loads.ActiveLoad.Mx[PointMoment.kNm] == 0 &&
                                Pos2Draw.Loads.ActiveLoad.My[PointMoment.kNm] == 0 &&
                                (Pos2Draw.Loads.ActiveLoad.Nd[Pointload.kN] >= 0 || Eccentricity.Length < 0.001)))
                        {
                            // The rod has the hole radius and rises from the slab top through the
                            // gap and the plate, so its height is Lever plus shapeDepth.
                            Mesh cm1 = MakeCylinder(holeRadius, Pos2Draw.Geometry.Lever[Linear.mm] + shapeDepth, 64);
                            t = new Translation(centredAnchorPts[cnt].X, centredAnchorPts[cnt].Y, b_th);
                            cm1.TransformBy(t);
                            cm1.Selectable = false;
                            Entities.Add(cm1, "Default", Color.Red);
                        }
                    }
                    Entities.Add(cm, "Default", Color.Red);
                    // Anchor numbers are 1-based and follow the order of AnchorPts, since
                    // centredAnchorPts keeps that order.
                    Text labelText = new Text(Plane.XY, new Point3D(centredAnchorPts[cnt].X + 5, centredAnchorPts[cnt].Y - 25, b_th + shapeDepth + 2), (cnt + 1).ToString(), 14);
                    // The number sits 2 above the head, offset (5, -25) in plan, and follows the
                    // head up by Lever for stand-off.
                    labelText.Selectable = false;
                    if (Pos2Draw.Geometry.IsStandOff)
                        labelText.Translate(new Vector3D(0, 0, Pos2Draw.Geometry.Lever[Linear.mm]));
                    Entities.Add(labelText, "Default", Color.White);
                }
                // The working height for arrows, axes and dimensions: the drawn concrete top, plus
                // Lever for stand-off.
                double workingHeight = b_th;
                if (Pos2Draw.Geometry.IsStandOff)
                    workingHeight += Pos2Draw.Geometry.Lever[Linear.mm];
                // Arrows and axes share workingHeight; the X-direction items start beyond right
                // and the Y-direction ones beyond bottom (the maximum-Y side), so they stand clear
                // of the slab.
                createArrowNd(workingHeight);
                createArrowVx(right, workingHeight);
                createArrowVy(bottom, workingHeight);
                createArrowMx(right, workingHeight);
                createArrowMy(bottom, workingHeight);
                createArrowMz(workingHeight);
                createXAxis(right, workingHeight);
                createYAxis(bottom, workingHeight);
                createZAxis(workingHeight);

                //Dimensions
                Plane plane = Plane.XY;
                // Dimension plane is the XY plane moved to the slab corner at working height, so
                // the horizontal dimensions are drawn at that level.
                plane.Origin = new Point3D(left, bottom, workingHeight);

                double textHeight = 16;
                const double safeDistance = anchorPointsDistanceToBasementBorder;
                // Text rows keep safeDistance from the slab. When the slab edge is less than 50
                // beyond the plate edge, the row moves 100 beyond the plate edge instead: with R2
                // = 120 and a top offset of 150, bottomNoOffset - top = 30, so the row lands 220
                // below the minimum anchor Y rather than 200.
                double c3_textPos = ((rightNoOffset - left) < safeDistance) ? (rightNoOffset - (safeDistance * 2)) : left - safeDistance;
                double c2_textPos = ((bottomNoOffset - top) < safeDistance) ? (bottomNoOffset - (safeDistance * 2)) : top - safeDistance;

                // C3 runs from the slab's minimum-X side to the nearest anchors; the reported
                // value is the input C3, checked against the anchor's Cmin, so MakeLinearDim turns
                // it red when C3 is below Cmin.
                var ndc3x = MakeLinearDim(plane, new Point3D(left, top, workingHeight), new Point3D(newAnchorBounds.Left, newAnchorBounds.Top, workingHeight), new Point3D((newAnchorBounds.Left + left) / 2, c2_textPos, workingHeight), "C3", Pos2Draw.GarsarixAnchor.Cmin, Pos2Draw.Geometry.C3[Linear.mm], textHeight);
                ndc3x.Selectable = true;
                Entities.Add(ndc3x, "Default");
                // For stand-off with bit 1 set, a vertical line joins the dimension level to the
                // slab top at that corner.
                if (((Pos2Draw.Geometry.Edges & 1) == 1) && Pos2Draw.Geometry.IsStandOff)
                {
                    Line l = new Line(new Point3D(left, top, workingHeight), new Point3D(left, top, b_th));
                    l.Selectable = false;
                    Entities.Add(l, "Default");
                }
                // One spacing dimension per gap between distinct X values in sortedXAnchorPts: j
                // skips points within 0.01 of point i, a dimension joins i to the first differing
                // point, and i = j - 1 makes the for loop resume at j. A list with X -100, -100,
                // 0, 100 gives SX1 from -100 to 0 and SX2 from 0 to 100, each checked against
                // Smin.
                int seq = 1;
                for (int i = 0; i < sortedXAnchorPts.Count; i++)
                {
                    int j = i + 1;
                    while (j < sortedXAnchorPts.Count)
                    {
                        if (Math.Abs(sortedXAnchorPts[j].X - sortedXAnchorPts[i].X) < 0.01)
                        {
                            j += 1;
                            continue;
                        }
                        string textPrefix = string.Format("SX{0}", seq);
                        var x_sdim = MakeLinearDim(plane, new Point3D(sortedXAnchorPts[i].X, newAnchorBounds.Top, workingHeight), new Point3D(sortedXAnchorPts[j].X, newAnchorBounds.Top, workingHeight),
                                            new Point3D((sortedXAnchorPts[i].X + sortedXAnchorPts[j].X) / 2, c2_textPos, workingHeight), textPrefix, Pos2Draw.GarsarixAnchor.Smin, Math.Abs(sortedXAnchorPts[j].X - sortedXAnchorPts[i].X), textHeight);
                        x_sdim.Selectable = true;
                        Entities.Add(x_sdim, "Default");
                        seq += 1;
                        i = j - 1;
                        break;
                    }
                }
                // C1 runs from the maximum-X anchors to the slab's right side; when the offset was
                // capped, for example drawn as 370 for C1 = 500, the text reads (500.0) through
                // MakeLinearDim.
                var ndc1x = MakeLinearDim(plane, new Point3D(right, top, workingHeight), new Point3D(newAnchorBounds.Right, newAnchorBounds.Top, workingHeight), new Point3D((newAnchorBounds.Right + right) / 2, c2_textPos, workingHeight), "C1", Pos2Draw.GarsarixAnchor.Cmin, Pos2Draw.Geometry.C1[Linear.mm], textHeight);
                ndc1x.Selectable = true;
                Entities.Add(ndc1x, "Default");

                // For stand-off with bit 2 set, a vertical line drops from the dimension level to
                // the slab top at the (right, top) corner.
                if (((Pos2Draw.Geometry.Edges & 2) == 2) && Pos2Draw.Geometry.IsStandOff)
                {
                    Line l = new Line(new Point3D(right, top, workingHeight), new Point3D(right, top, b_th));
                    l.Selectable = false;
                    Entities.Add(l, "Default");
                }

                if (Pos2Draw.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None)
                {
                    // R1 measures the plate width, anchor width plus twice R1, at plate-top height
                    // and is checked against the bare anchor width; anchors at ±100 with R1 = 120
                    // report 440 against 200.
                    var sdr1x = MakeLinearDim(plane, new Point3D(rightNoOffset, bottomNoOffset, workingHeight + shapeDepth), new Point3D(leftNoOffset, bottomNoOffset, workingHeight + shapeDepth), new Point3D((rightNoOffset + leftNoOffset) / 2, bottomNoOffset - safeDistance, workingHeight + shapeDepth), "R1", newAnchorBounds.Width, (leftNoOffset - rightNoOffset), textHeight);
                    sdr1x.Selectable = true;
                    Entities.Add(sdr1x, "Default");
                }
                // Turning the plane 90 degrees about Z makes the following dimensions run along Y.
                plane.Rotate(Utility.DegToRad(90), Vector3D.AxisZ, Point3D.Origin);

                // C4 runs from the slab's maximum-Y side to the nearest anchors, with its text in
                // the column at c3_textPos.
                var ndc4y = MakeLinearDim(plane, new Point3D(left, bottom, workingHeight), new Point3D(newAnchorBounds.Left, newAnchorBounds.Bottom, workingHeight), new Point3D(c3_textPos, (newAnchorBounds.Bottom + bottom) / 2, workingHeight), "C4", Pos2Draw.GarsarixAnchor.Cmin, Pos2Draw.Geometry.C4[Linear.mm], textHeight);
                ndc4y.Selectable = true;
                Entities.Add(ndc4y, "Default");

                // For stand-off with bit 4 set, the vertical line is drawn at the (left, bottom)
                // corner.
                if (((Pos2Draw.Geometry.Edges & 4) == 4) && Pos2Draw.Geometry.IsStandOff)
                {
                    Line l = new Line(new Point3D(left, bottom, workingHeight), new Point3D(left, bottom, b_th));
                    l.Selectable = false;
                    Entities.Add(l, "Default");
                }
                // Same gap walk as for SX, over Y values in sortedYAnchorPts, labelled SY1, SY2
                // and so on.
                seq = 1;
                for (int i = 0; i < sortedYAnchorPts.Count; i++)
                {
                    int j = i + 1;
                    while (j < sortedYAnchorPts.Count)
                    {
                        if (Math.Abs(sortedYAnchorPts[j].Y - sortedYAnchorPts[i].Y) < 0.01)
                        {
                            j += 1;
                            continue;
                        }
                        string textPrefix = string.Format("SY{0}", seq);
                        var y_sdim = MakeLinearDim(plane,
                                    new Point3D(newAnchorBounds.Left, sortedYAnchorPts[i].Y, workingHeight),
                                    new Point3D(newAnchorBounds.Left, sortedYAnchorPts[j].Y, workingHeight),
                                    new Point3D(c3_textPos, (sortedYAnchorPts[i].Y + sortedYAnchorPts[j].Y) / 2, workingHeight), textPrefix, Pos2Draw.GarsarixAnchor.Smin, Math.Abs(sortedYAnchorPts[i].Y - sortedYAnchorPts[j].Y), textHeight);
                        y_sdim.Selectable = true;
                        Entities.Add(y_sdim, "Default");
                        seq += 1;
                        i = j - 1;
                        break;
                    }
                }
                // C2 runs from the slab's minimum-Y side to the nearest anchors and is checked
                // against Cmin like the others.
                var ndc2y = MakeLinearDim(plane, new Point3D(left, top, workingHeight), new Point3D(newAnchorBounds.Left, newAnchorBounds.Top, workingHeight), new Point3D(c3_textPos, (newAnchorBounds.Top + top) / 2, workingHeight), "C2", Pos2Draw.GarsarixAnchor.Cmin, Pos2Draw.Geometry.C2[Linear.mm], textHeight);
                ndc2y.Selectable = true;
                Entities.Add(ndc2y, "Default");

                // For stand-off with bit 8 set, a vertical line is drawn at the (left, top)
                // corner.
                if (((Pos2Draw.Geometry.Edges & 8) == 8) && Pos2Draw.Geometry.IsStandOff)
                {
                    Line l = new Line(new Point3D(left, top, workingHeight), new Point3D(left, top, b_th));
                    l.Selectable = false;
                    Entities.Add(l, "Default");
                }

                if (Pos2Draw.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None)
                {
                    // R2 measures the plate depth, anchor depth plus twice R2, in the column
                    // safeDistance beyond the plate's minimum-X side.
                    var sdr2y = MakeLinearDim(plane, new Point3D(rightNoOffset, topNoOffset, workingHeight + shapeDepth), new Point3D(rightNoOffset, bottomNoOffset, workingHeight + shapeDepth), new Point3D(rightNoOffset - safeDistance, (topNoOffset + bottomNoOffset) / 2, workingHeight + shapeDepth), "R2", newAnchorBounds.Height, (topNoOffset - bottomNoOffset), textHeight);
                    sdr2y.Selectable = true;
                    Entities.Add(sdr2y, "Default");
                }

                // The ZX plane turned 180 degrees about X gives a vertical plane for the thickness
                // dimensions at the (right, top) corner.
                plane = Plane.ZX;
                plane.Rotate(Utility.DegToRad(-180), Vector3D.AxisX, Point3D.Origin);
                // BaseH spans the drawn slab from 0 to b_th but reports the real thickness against
                // MinBasementT, so a slab capped at 200 shows its real value in parentheses.
                NamedLinearDim baseThick = MakeLinearDim(plane, new Point3D(right, top, 0), new Point3D(right, top, b_th), new Point3D(right + (2 * safeDistance), top, b_th / 2),
                                                                                "BaseH", Pos2Draw.MinBasementT, Pos2Draw.Basement.Thickness[Linear.mm], textHeight);
                baseThick.Selectable = true;
                Entities.Add(baseThick, "Default");
                if (Pos2Draw.Geometry.IsStandOff)
                {
                    // The Lever dimension spans from the slab top up by Lever; with minVal 0 it is
                    // never coloured red for a non-negative lever.
                    var leverNodim = MakeLinearDim(plane, new Point3D(right, top, b_th), new Point3D(right, top, b_th + Pos2Draw.Geometry.Lever[Linear.mm]),
                                   new Point3D(right + (2 * safeDistance), top, b_th + Pos2Draw.Geometry.Lever[Linear.mm] / 2), "Lever", 0, Pos2Draw.Geometry.Lever[Linear.mm], textHeight);
                    leverNodim.Selectable = true;
                    Entities.Add(leverNodim, "Default");
                }
                // The bounding box is refreshed after all entities are added and before Invalidate
                // triggers the redraw.
                Entities.UpdateBoundingBox();
                Invalidate();
            }
            catch (Exception)
            {

                throw;
            }
        }
        /// <summary>
        /// Offset of the anchors' mean position from the centre of their bounding box, in input
        /// coordinates; with no active load it is zero. Anchors at (0,0), (100,0) and (100,100)
        /// have mean (66.67, 33.33) and box centre (50, 50), giving (16.67, -16.67), length about
        /// 23.6; a symmetric rectangle of anchors gives zero. In this file it is only read after
        /// RebuildBasement has returned on zero anchors, since it indexes AnchorPts[0].
        /// </summary>
        protected Vector Eccentricity
        {
            get
            {
                IDesignLoad ld = default;
                ld = Pos2Draw.Loads.ActiveLoad;
                if (ld == null)
                    return new Vector(0.0, 0.0);

                Vector AnchorGroupCenter = default;
                Vector AnchorCenter = default;

                int AnchorCount = Pos2Draw.Geometry.AnchorPts.Count;
                double sumX = 0.0, sumY = 0.0;
                Rect anchorBounds = new Rect(Pos2Draw.Geometry.AnchorPts[0], Pos2Draw.Geometry.AnchorPts[0]);
                for (int i = 0; i < AnchorCount; i++)
                {
                    sumX += Pos2Draw.Geometry.AnchorPts[i].X;
                    sumY += Pos2Draw.Geometry.AnchorPts[i].Y;
                    anchorBounds.Union(Pos2Draw.Geometry.AnchorPts[i]);
                }
                AnchorGroupCenter.X = (anchorBounds.Left + anchorBounds.Right) / 2;
                AnchorGroupCenter.Y = (anchorBounds.Top + anchorBounds.Bottom) / 2;

                AnchorCenter.X = sumX / AnchorCount;
                AnchorCenter.Y = sumY / AnchorCount;

                return new Vector(AnchorCenter.X - AnchorGroupCenter.X, AnchorCenter.Y - AnchorGroupCenter.Y);
            }
        }
        
        /// <summary>
        /// Builds a per-project folder path under the temp directory from the main window title:
        /// the text after its first '-' becomes the folder name, with the characters Windows
        /// forbids in file names replaced by '_'. A title without '-' is used whole, since IndexOf
        /// gives -1 and Substring(0) keeps everything. An empty remainder, as for a title ending in
        /// '-', falls back to tempPrj. A space after the dash is kept, so 'App - p1' yields ' p1'.
        /// Nothing is created on disk.
        /// </summary>
        protected string GetImagePath
        {
            get
            {
                string imagePath = System.IO.Path.GetTempPath();
                imagePath += "GARSARIXProject\\";
                string projectPath = System.Windows.Application.Current.MainWindow.Title;
                int pos = projectPath.IndexOf('-');
                string projectName = projectPath.Substring(pos + 1);
                if (!string.IsNullOrEmpty(projectName))
                {
                    projectName = projectName.Replace('\\', '_');
                    projectName = projectName.Replace('/', '_');
                    projectName = projectName.Replace(':', '_');
                    projectName = projectName.Replace('*', '_');
                    projectName = projectName.Replace('?', '_');
                    projectName = projectName.Replace('"', '_');
                    projectName = projectName.Replace('<', '_');
                    projectName = projectName.Replace('>', '_');
                    projectName = projectName.Replace('|', '_');
                    imagePath += projectName;

                }
                else
                    imagePath += "tempPrj";
                return imagePath;
            }
        }
        /// <summary>
        /// Blocks until the dispatcher reaches an empty delegate queued at Background priority, so
        /// pending work of higher priority, such as input, layout and rendering, runs first.
        /// </summary>
        public static void DoEvents()
        {
            System.Windows.Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background,
                new Action(delegate { }));
        }
        /// <summary>
        /// Creates a dimension without arrowheads whose text and colour show how istVal compares
        /// with minVal. A negative istVal, the default, shows ∞. Otherwise a value more than 0.01
        /// below minVal turns the dimension red: 80 against 100 is red, 99.995 against 100 is not.
        /// When the drawn distance is shorter than istVal, as for a capped slab or offset, the text
        /// becomes istVal with one decimal in parentheses, such as (350.0).
        /// </summary>
        protected NamedLinearDim MakeLinearDim(Plane dimPlane, Point3D extLine1, Point3D extLine2, Point3D dimLinePos, string propName = "", double minVal = -1, double istVal = -1, double textHeight = 12)
        {
            NamedLinearDim dim = new NamedLinearDim(dimPlane, extLine1, extLine2, dimLinePos, textHeight);
            dim.LeftArrowhead = arrowheadType.None;
            dim.RightArrowhead = arrowheadType.None;
            dim.Simplify = true;
            dim.ArrowheadSize = 10;
            // Only a non-empty name is assigned to NameProp.
            if (propName != "")
                dim.NameProp = propName;
            if (istVal < 0)
            {
                dim.TextOverride = "∞";
            }
            else
                if (istVal + 0.01 < minVal)
            {
                dim.Color = System.Drawing.Color.Red;
                dim.ColorMethod = colorMethodType.byEntity;
            }
            // This test also runs after the ∞ case, but a negative istVal can never exceed the
            // drawn distance, so ∞ stays.
            if (dim.Distance < istVal)
            {
                dim.TextPrefix = "(";
                dim.TextOverride = istVal.ToString("0.0");
                dim.TextSuffix = ")";
            }
            return dim;
        }

    }
}
