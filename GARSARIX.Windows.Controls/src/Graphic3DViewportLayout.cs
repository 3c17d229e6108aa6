/*
 * Shows a baseplate position in a 3D viewport and turns mouse hover, click and double click into
 * edits of the bound GraphicPane3DViewModel. OnMouseMove hit-tests the cursor and records what
 * lies under it in dimToEdit, labToEdit, loadToEdit or nearestEdge, along with a screen point in
 * wLocation. OnMouseLeftButtonUp and OnDoubleClick then act on those fields, so they depend on a
 * prior hover. Edits go into the view model, whose PropertyChanged events come back through
 * OnViewModelPropertyChanged and call RebuildBasement to redraw. UpdateSXAt and UpdateSYAt move
 * whole columns or rows of anchors, and GetDefaultImage renders a fixed oblique view to a PNG
 * file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Data;
using System.Reflection;

using devDept.Geometry;
using devDept.Graphics;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;

using Point = System.Windows.Point;

using GARSARIX.ViewModel;
using GARSARIX.Contracts;
using SellaVia.Measurement;
using DrawToolsLib;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// 3D viewport that shows the baseplate position and lets the user edit its dimensions, loads and edges interactively.
    /// </summary>
    public class Graphic3DViewportLayout : Graphic3DViewportLayoutBase
    {
        /// <summary>
        /// See defaultviewcam
        /// </summary>
        public devDept.Eyeshot.Camera DefaultViewCamera
        {
            get { return this.defaultviewcam; }
            set { this.defaultviewcam = value; }
        }
        /// <summary>
        /// The view model is created at field initialisation, so it already exists when the
        /// constructor body reads its Position and subscribes to its events.
        /// </summary>
        public GraphicPane3DViewModel model = new GraphicPane3DViewModel();
        /// <summary>
        /// Points the base class at the model's current position and listens for model changes, so
        /// every later property change can redraw the baseplate.
        /// </summary>
        public Graphic3DViewportLayout()
            : base()
        {
            this.Pos2Draw = model.Position;
            model.PropertyChanged += OnViewModelPropertyChanged;
        }
        /// <summary>
        /// Binds the enabled state of the ninth button on the first toolbar of the first viewport
        /// one way to the model's CalcEnabled. The toolbars and that button must already exist, or
        /// the indexing throws.
        /// </summary>
        public void setCalcButtonBinding()
        {
            Binding enabledBinding = new Binding();
            enabledBinding.Source = model;
            enabledBinding.Path = new PropertyPath("CalcEnabled");
            enabledBinding.Mode = BindingMode.OneWay;
            this.Viewports[0].ToolBars[0].Buttons[8].SetBinding(ToolBarButton.EnabledProperty, enabledBinding);
        }
        /// <summary>
        /// Returns the top-left corner of the window in screen units. OnMouseMove adds it to a
        /// window-relative mouse position to place the editor dialog.
        /// </summary>
        private Point GetWindowActualPosition(System.Windows.Window window)
        {
            //check for WindowState == Maximized
            //For some reason Window.Left is incorrect when maximized
            if (window.WindowState == System.Windows.WindowState.Maximized)
            {
                //These two fields must be NonPublic to avoid .NET Security error 
                //https://support.microsoft.com/en-us/kb/2698981
                FieldInfo actualLeftFieldInfo = typeof(System.Windows.Window).GetField(
                    "_actualLeft", BindingFlags.NonPublic | BindingFlags.Instance);
                FieldInfo actualTopFieldInfo = typeof(System.Windows.Window).GetField(
                    "_actualTop", BindingFlags.NonPublic | BindingFlags.Instance);

                return new Point(
                             (double)actualLeftFieldInfo.GetValue(window),
                             (double)actualTopFieldInfo.GetValue(window));
            }
            //Window sizes are not maximized 
            return new Point(window.Left, window.Top);
        }

        /// <summary>
        /// Called every time the mouse is moved.
        /// </summary>
        /// <param name="e">Mouse event arguments (see <see cref="MouseEventArgs"/> class).</param>
        protected override void OnMouseMove(System.Windows.Input.MouseEventArgs e)
        {
            // Converts the cursor to screen terms and offsets it by 20 right and 20 up, so editor
            // dialogs open beside the pointer. For example, a cursor at (300, 200) in a window at
            // (100, 50) gives (420, 230).
            wLocation = e.GetPosition(System.Windows.Application.Current.MainWindow);
            var location = GetWindowActualPosition(System.Windows.Application.Current.MainWindow);
            wLocation.X += location.X + 20;
            wLocation.Y += location.Y - 20;

            // Eyeshot hit tests and the toolbar check need a System.Drawing point rather than a
            // WPF point.
            System.Drawing.Point mousePos = devDept.Graphics.RenderContextUtility.ConvertPoint(GetMousePosition(e));

            // While a view action such as rotate or pan is running, or the cursor is over the
            // toolbar, hover handling is skipped entirely and the recorded fields keep their last
            // values.
            if (this.ActionMode != actionType.None ||
                this.Viewports[0].ToolBars[0].Contains(mousePos) // no graphical effects when mouse over a toolbar
                )
            {
                base.OnMouseMove(e);
                return;
            }

            try
            {
                // Selection is cleared on every move, so only the item under the cursor now can
                // stay highlighted. A stale highlight from the previous move cannot survive.
                this.Entities.ClearSelection();
                this.Labels.ClearSelection();

                // Entities are tested before labels, so an entity overlapping a label wins.
                int id = GetEntityUnderMouseCursor(mousePos, true);
                if (id <= -1)
                {
                    int labId = GetLabelUnderMouseCursor(mousePos, true);
                    if (labId <= -1)
                    {
                        // With nothing under the cursor, each recorded target is released. A
                        // following click then does nothing, and the edge loses its selection.
                        this.Cursor = System.Windows.Input.Cursors.Arrow;
                        if (this.labToEdit != null)
                        {
                            this.labToEdit.Selected = false;
                        }
                        // Dropping the load target stops a later click from flipping the sign of a
                        // load that is no longer under the cursor.
                        if (this.loadToEdit != null) loadToEdit = null;
                        if (this.nearestEdge != null)
                        {
                            this.nearestEdge.Selected = false;
                            nearestEdge = null;
                        }
                    }
                    else
                    {
                        Label item = this.Labels[labId];
                        if (item.Selectable)
                        {
                            // Only PropLabel labels carry a NameProp that the click handler can
                            // map to a load component. Other selectable labels just get the arrow
                            // cursor.
                            if(item is PropLabel)
                            {
                                this.labToEdit = (PropLabel)item;
                                item.Selected = true;
                                this.Cursor = System.Windows.Input.Cursors.Hand;
                                this.Invalidate();
                            }
                            else
                            {
                                // The old labToEdit reference is kept but deselected. The click
                                // handler tests Selected, so this deselection is enough to stop an
                                // edit.
                                this.Cursor = System.Windows.Input.Cursors.Arrow;
                                if (this.labToEdit != null)
                                {
                                    labToEdit.Selected = false;
                                    this.Invalidate();
                                }
                            }
                        }
                    }
                }
                else
                {
                    Entity item = this.Entities[id];
                    if (item is NamedLinearDim)
                    {
                        // A dimension hover marks the dimension selected, which is the condition
                        // OnMouseLeftButtonUp checks before opening the editor. Any highlighted
                        // edge is reset to weight 1.
                        this.dimToEdit = (NamedLinearDim)item;
                        this.dimToEdit.Selected = true;
                        if (nearestEdge != null)
                        {
                            this.nearestEdge.LineWeight = 1;
                            this.nearestEdge.Selected = false;
                            nearestEdge = null;
                        }
                        this.Cursor = System.Windows.Input.Cursors.Hand;
                        this.Invalidate();
                    }
                    else if (item is Mesh && ((item.EntityData as string == "Nd") ||
                                                                (item.EntityData as string == "Vx") ||
                                                                (item.EntityData as string == "Vy") ||
                                                                (item.EntityData as string == "Mx") ||
                                                                (item.EntityData as string == "My") ||
                                                                (item.EntityData as string == "Mz")))
                    {
                        // The mesh's EntityData tag names the load component it draws. The mesh
                        // gets no selection highlight, only the hand cursor, and a click reverses
                        // that component's sign.
                        this.loadToEdit = (Mesh)item;
                        if (nearestEdge != null)
                        {
                            this.nearestEdge.LineWeight = 1;
                            this.nearestEdge.Selected = false;
                            nearestEdge = null;
                            this.Invalidate();
                        }
                        this.Cursor = System.Windows.Input.Cursors.Hand;
                    }
                    else if(item is LinearPath &&
                           (item.EntityData as string == "EdgeLeft" ||
                           item.EntityData as string == "EdgeRight" ||
                           item.EntityData as string == "EdgeTop" ||
                           item.EntityData as string == "EdgeBottom"))
                    {
                        // The edge under the cursor is drawn at weight 6 and selected. Other hover
                        // branches set it back to weight 1 and clear nearestEdge, so OnDoubleClick
                        // sees only the currently hovered edge.
                        this.Cursor = System.Windows.Input.Cursors.Hand;
                        nearestEdge = item as LinearPath;
                        nearestEdge.LineWeight = 6;
                        nearestEdge.LineWeightMethod = colorMethodType.byLayer;
                        nearestEdge.Selected = true;
                        this.Invalidate();
                    }
                    else
                    {
                        // Any other entity releases all targets. The dimension is only deselected,
                        // which is enough because the click handler requires Selected.
                        this.Cursor = System.Windows.Input.Cursors.Arrow;
                        if (this.dimToEdit != null) { this.dimToEdit.Selected = false; this.Invalidate(); }
                        if (this.loadToEdit != null) loadToEdit = null;

                        if (nearestEdge != null)
                        {
                            this.nearestEdge.LineWeight = 1;
                            this.nearestEdge.LineWeightMethod = colorMethodType.byLayer;
                            this.nearestEdge.Selected = false;
                            this.Invalidate();
                            nearestEdge = null;
                        }
                    }
                }
            }
            catch (Exception ex) { }
            // The base handler runs after the hover logic, and exceptions from hit testing are
            // swallowed so mouse movement never fails.
            base.OnMouseMove(e);
        }

        /// <summary>
        /// Toggles the presence of the hovered baseplate edge. Edges is a bit set: 1 is left and
        /// uses C3, 2 is right and uses C1, 4 is top and uses C4, 8 is bottom and uses C2.
        /// </summary>
        protected override void OnDoubleClick(EventArgs e)
        {
            if (nearestEdge != null)
            {
                string nameProp = nearestEdge.EntityData as string;
                switch (nameProp)
                {
                    case "EdgeLeft":
                        // Adding or subtracting the bit is only correct because of this test.
                        // Subtracting an unset bit or adding a set bit would corrupt the other
                        // flags.
                        if ((model.Position.Geometry.Edges & 1) == 1)
                        {
                            model.Position.Geometry.Edges -= 1;
                            // A negative distance, -1 here, marks the edge as absent. The
                            // dimension editor uses the same rule: C values below 0 clear the bit.
                            model.Position.Geometry.C3[Linear.mm] = -1;
                        }
                        else
                        {
                            model.Position.Geometry.Edges += 1;
                            // A new edge gets a default distance. With an anchor layout this is
                            // the anchor margin plus 50, so R1 = 60 gives C3 = 110. Without an
                            // anchor layout it is 100.
                            model.Position.Geometry.C3[Linear.mm] = model.Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None ? model.Position.Geometry.R1[Linear.mm] + 50 : 100;
                        }
                        break;
                    case "EdgeRight":
                        if ((model.Position.Geometry.Edges & 2) == 2)
                        {
                            model.Position.Geometry.Edges -= 2;
                            model.Position.Geometry.C1[Linear.mm] = -1;
                        }
                        else
                        {
                            model.Position.Geometry.Edges += 2;
                            model.Position.Geometry.C1[Linear.mm] = model.Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None ? model.Position.Geometry.R1[Linear.mm] + 50 : 100;
                        }
                        break;
                    case "EdgeTop":
                        if ((model.Position.Geometry.Edges & 4) == 4)
                        {
                            model.Position.Geometry.Edges -= 4;
                            model.Position.Geometry.C4[Linear.mm] = -1;
                        }
                        else
                        {
                            model.Position.Geometry.Edges += 4;
                            model.Position.Geometry.C4[Linear.mm] = model.Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None ? model.Position.Geometry.R2[Linear.mm] + 50 : 100;
                        }
                        break;
                    case "EdgeBottom":
                        if ((model.Position.Geometry.Edges & 8) == 8)
                        {
                            model.Position.Geometry.Edges -= 8;
                            model.Position.Geometry.C2[Linear.mm] = -1;
                        }
                        else
                        {
                            model.Position.Geometry.Edges += 8;
                            model.Position.Geometry.C2[Linear.mm] = model.Position.Geometry.AnchorGroupLayoutNr != AnchorGroupLayout.None ? model.Position.Geometry.R2[Linear.mm] + 50 : 100;
                        }
                        break;
                    default:
                        break;
                }
            }
            base.OnDoubleClick(e);
        }
        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            // Clicks are handled in priority order: a selected dimension opens the value editor,
            // then a selected property label, and otherwise a hovered load mesh has its sign
            // flipped.
            if (this.dimToEdit != null && dimToEdit.Selected)
            {
                DimEditor inputDialog = new DimEditor();
                inputDialog.Topmost = true;
                inputDialog.Location = wLocation;
                // The editor starts with the dimension's override text if it has one, otherwise
                // its measured distance with up to two decimals. For example, 120.456 shows as
                // "120.46".
                if (dimToEdit.TextOverride == null)
                    inputDialog.Dimtext = dimToEdit.Distance.ToString("0.##");
                else
                    inputDialog.Dimtext = dimToEdit.TextOverride;
                // The distance is captured before the dialog because the anchor spacing cases
                // apply the change as a difference, not as an absolute value.
                double oldDistance = dimToEdit.Distance;

                inputDialog.ShowDialog();
                if (inputDialog.DialogResult.HasValue && inputDialog.DialogResult.Value)
                {
                    double value;
                    // Text that does not parse leaves the model untouched and returns at once.
                    if (!double.TryParse(inputDialog.Dimtext, out value)) return;
                    if (dimToEdit != null)
                    {
                        NamedLinearDim dim = dimToEdit as NamedLinearDim;
                        if (dim != null)
                        {
                            switch (dim.NameProp)
                            {
                                case "C1":
                                    // Setting a C distance also keeps the matching Edges bit
                                    // consistent. For example, C1 = -5 clears bit 2 if set, and C1
                                    // = 0 or more sets it if clear.
                                    model.C1 = value;
                                    if ((model.C1 < 0) && ((model.Edges & 2) == 2)) model.Edges -= 2;
                                    if ((model.C1 >= 0) && !((model.Edges & 2) == 2)) model.Edges += 2;
                                    break;
                                case "C2":
                                    model.C2 = value;
                                    if ((model.C2 < 0) && ((model.Edges & 8) == 8)) model.Edges -= 8;
                                    if ((model.C2 >= 0) && !((model.Edges & 8) == 8)) model.Edges += 8;
                                    break;
                                case "C3":
                                    model.C3 = value;
                                    if ((model.C3 < 0) && ((model.Edges & 1) == 1)) model.Edges -= 1;
                                    if ((model.C3 >= 0) && !((model.Edges & 1) == 1)) model.Edges += 1;
                                    break;
                                case "C4":
                                    model.C4 = value;
                                    if ((model.C4 < 0) && ((model.Edges & 4) == 4)) model.Edges -= 4;
                                    if ((model.C4 >= 0) && !((model.Edges & 4) == 4)) model.Edges += 4;
                                    break;
                                case "R1":
                                    // R1 is the margin on each side of the anchor span, so the
                                    // typed value counts as the full width. With first and last
                                    // anchors 200 apart and 300 typed, R1 becomes (300 - 200) / 2
                                    // = 50.
                                    double width = Math.Abs(model.AnchorPts.Last().X - model.AnchorPts.First().X);
                                    model.R1 = (value - width) / 2;
                                    break;
                                case "R2":
                                    double height = Math.Abs(model.AnchorPts.Last().Y - model.AnchorPts.First().Y);
                                    model.R2 = (value - height) / 2;
                                    break;
                                case "SX1":
                                    // Spacing dimensions pass the change in distance. Typing 150
                                    // over an old 120 shifts the column by 30.
                                    UpdateSXAt(1, value - oldDistance);
                                    break;
                                case "SX2":
                                    UpdateSXAt(2, value - oldDistance);
                                    break;
                                case "SY1":
                                    UpdateSYAt(1, value - oldDistance);
                                    break;
                                case "SY2":
                                    UpdateSYAt(2, value - oldDistance);
                                    break;
                                case "BaseH":
                                    model.BaseThick = value;
                                    break;
                                case "Lever":
                                    model.Lever = value;
                                    break;
                            }
                        }

                        // The geometry's edge flags are overwritten from the model after any edit.
                        // RebuildBasement then redraws from the updated position.
                        model.Position.Geometry.Edges = model.Edges;
                        RebuildBasement();
                    }


                    // Deselecting the dimension stops the next click from reopening the editor
                    // until the dimension is hovered again.
                    dimToEdit.Selected = false;
                    this.Invalidate();
                }
            }
            else if (this.labToEdit != null && labToEdit.Selected)
            {
                PropLabel toEdit = labToEdit as PropLabel;
                if (toEdit == null) return;
                DimEditor inputDialog = new DimEditor();
                inputDialog.Topmost = true;
                inputDialog.Location = wLocation;
                // Only the first word of the label text is offered for editing. For example,
                // "12.50 kN" is edited as "12.50".
                inputDialog.Dimtext = toEdit.Text.Split(' ')[0];
                inputDialog.ShowDialog();
                if (inputDialog.DialogResult.HasValue && inputDialog.DialogResult.Value)
                {
                    double value;
                    if (!double.TryParse(inputDialog.Dimtext, out value)) return;
                    if (toEdit != null)
                    {
                        switch (toEdit.NameProp)
                        {
                            case "Nd":
                                // Forces go into the active load in kN and moments in kNm, picked
                                // by the label's NameProp.
                                model.ActiveLoad.Nd[Pointload.kN] = value;
                                break;
                            case "Vx":
                                model.ActiveLoad.Vx[Pointload.kN] = value;
                                break;
                            case "Vy":
                                model.ActiveLoad.Vy[Pointload.kN] = value;
                                break;
                            case "Mx":
                                model.ActiveLoad.Mx[PointMoment.kNm] = value;
                                break;
                            case "My":
                                model.ActiveLoad.My[PointMoment.kNm] = value;
                                break;
                            case "Mz":
                                model.ActiveLoad.Mz[PointMoment.kNm] = value;
                                break;
                        }
                        // The label shows the new value with exactly two decimals, so 7.5 displays
                        // as "7.50".
                        toEdit.Text = value.ToString("0.00");
                        this.Invalidate();
                        toEdit = null;
                    }
                }
            }
            else if(loadToEdit != null)
            {
                // A click on a load arrow mesh reverses the sign of that component of the active
                // load. For example, Nd of 40 kN becomes -40 kN and a second click restores it.
                string nameProp = loadToEdit.EntityData as string;
                switch (nameProp)
                {
                    case "Nd":
                        model.ActiveLoad.Nd[Pointload.kN] *= -1;
                        break;
                    case "Vx":
                        model.ActiveLoad.Vx[Pointload.kN] *= -1;
                        break;
                    case "Vy":
                        model.ActiveLoad.Vy[Pointload.kN] *= -1;
                        break;
                    case "Mx":
                        model.ActiveLoad.Mx[PointMoment.kNm] *= -1;
                        break;
                    case "My":
                        model.ActiveLoad.My[PointMoment.kNm] *= -1;
                        break;
                    case "Mz":
                        model.ActiveLoad.Mz[PointMoment.kNm] *= -1;
                        break;
                }
            }
            // The base handler runs after every path except the early returns on unparsable input
            // or a non-PropLabel label.
            base.OnMouseLeftButtonUp(e);
        }
        /// <summary>
        /// Projects each index line of a mesh edge list to screen space and keeps the one nearest
        /// the mouse. Only edges whose perpendicular foot lies within the segment count. The caller
        /// seeds minDist and reads the winner back through the ref parameters, and a null edge list
        /// leaves both unchanged.
        /// </summary>
        private void FindClosestEdge(Point2D mousePos, IList<IndexLine> edges, IList<Point3D> vertices, ref double minDist, ref Segment2D nearestEdge)
        {
            if (edges == null)
                return;

            foreach (var line in edges)
            {
                var start = vertices[line.V1];
                var end = vertices[line.V2];
                Point2D sp = WorldToScreen(start);
                Point2D ep = WorldToScreen(end);
                Segment2D edge = new Segment2D(sp, ep);
                double d = edge.ClosestPointTo(mousePos);
                // d is the segment parameter of the closest point, from 0 at the start to 1 at the
                // end. For a segment (0,0)-(10,0) and mouse (4,3), d is 0.4, the foot is (4,0) and
                // the distance is 3.
                if (d >= 0 && d <= 1)
                {
                    double dist = Point2D.Distance(mousePos, edge.PointAt(d));
                    if (dist < minDist)
                    {
                        minDist = dist;
                        nearestEdge = edge;
                    }
                }
            }
        }
        /// <summary>
        /// Two segments count as the same only when both are non-null and their matching endpoints
        /// agree within 1e-6 in X and Y. A reversed segment or any null argument counts as
        /// different.
        /// </summary>
        private bool Different(Segment2D seg1, Segment2D seg2){
            return !((seg1 != null) && (seg2 != null) && (Math.Abs(seg1.P0.X - seg2.P0.X) < 0.000001) &&
            (Math.Abs(seg1.P0.Y - seg2.P0.Y) < 0.000001) && (Math.Abs(seg1.P1.X - seg2.P1.X) < 0.000001) &&
            (Math.Abs(seg1.P1.Y - seg2.P1.Y) < 0.000001));
        }
        /// <summary>
        /// Modifies the Eyeshot visualization of the BasementPosModel to match the baseplate parameters updated by the user
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e">PropertyChangedEventArgs with "IModel" as its property name if called for the first time</param>
        private void OnViewModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Geometry and load property names reassign Pos2Draw before rebuilding, so the drawing
            // follows the model's current Position object.
            switch (e.PropertyName)
            {
                case "IModel":
                    this.Pos2Draw = model.Position;
                    RebuildBasement();
                    break;
                case "AnchorGroupLayoutNr":
                case "AnchorPts":
                case "Loads":
                case "C1":
                case "C2":
                case "C3":
                case "C4":
                case "R1":
                case "R2":
                case "Edges":
                case "Thickness":
                case "Lever":
                case "StandOff":
                    this.Pos2Draw = model.Position;
                    RebuildBasement();
                    break;
                // An anchor change rebuilds only while the control is visible and keeps the
                // existing Pos2Draw.
                case "GarsarixAnchor":
                    if (this.IsVisible) RebuildBasement();
                    break;
            }
        }
        /// <summary>
        /// Set by hover and read on click. Its Selected flag, not just its presence, decides
        /// whether a click opens the dimension editor.
        /// </summary>
        private Dimension dimToEdit;

        /// <summary>
        /// A PropLabel chosen on hover. Like dimToEdit, it is only edited while Selected is true.
        /// </summary>
        private Label labToEdit;
        /// <summary>
        /// The load arrow mesh under the cursor, or null. A left click reverses the sign of its
        /// load component.
        /// </summary>
        private Mesh loadToEdit;
        /// <summary>
        /// The baseplate edge path highlighted on hover. A double click toggles its edge flag.
        /// </summary>
        private LinearPath nearestEdge;
        /// <summary>
        /// Screen point computed on each mouse move and used to position the editor dialogs.
        /// </summary>
        private Point wLocation;

        /// <summary>
        /// This method modifies the horizontal distance between anchors located in the same column.
        /// It adds the delta value to all the points with the same X coordinate as that of the base point corresponding the given anchor index.
        /// Those points located in the same column will act in accordance with the user modification, even if the new anchor approaches the others closely.
        /// </summary>
        /// <param name="colIndex">The column index of the selected anchor, 1 for the left column, 2 for the right</param>
        /// <param name="deltaVal">The difference in the new horizontal distance with the old one</param>
        public void UpdateSXAt(int colIndex, double deltaVal)
        {
            // Only two columns can be addressed. Any other index, or no sorted anchor list yet,
            // leaves the model unchanged.
            if (colIndex < 1 || colIndex > 2) return;
            if (sortedXAnchorPts == null) return;

            try
            {
                int n = this.model.AnchorPts.Count;
                // The centre of the anchor bounds, which RebuildBasement moved to the origin.
                double dx = (this.model.AnchorPts.Min(pt => pt.X) + this.model.AnchorPts.Max(pt => pt.X)) / 2;
                double dy = (this.model.AnchorPts.Min(pt => pt.Y) + this.model.AnchorPts.Max(pt => pt.Y)) / 2;

                // The number of distinct Y values, rounded to 0.1, gives the number of anchors in
                // a column. With three columns of two anchors, colSize is 2.
                int colSize = this.model.AnchorPts.GroupBy(pt => Math.Round(pt.Y, 1)).Count();
                // In an X-ordered list, column k starts at index k times colSize. In the 3 by 2
                // example, index 1 gives element 2, the first anchor of the second column.
                double xCoord = sortedXAnchorPts[colIndex * colSize].X;

                //Index of the first anchor in the column of the specified anchor
                int xindex = 0;
                for (int i = 0; i < sortedXAnchorPts.Count; i++)
                {
                    if (Math.Abs(sortedXAnchorPts[i].X - xCoord) < 0.01)
                    {
                        xindex = i; break;
                    }
                }

                //Modify the x-coordinate of values in the same column
                for (int i = xindex; i < sortedXAnchorPts.Count; i++)
                {
                    // Every point from xindex to the end of the list moves, so with the list
                    // ordered by X the chosen column and all columns after it shift together. For
                    // columns at -100, 0 and 100, index 1 and delta 30, they become -100, 30 and
                    // 130.
                    Point2D p = sortedXAnchorPts[i];
                    p.X += deltaVal;
                    sortedXAnchorPts[i] = p;
                }

                //Modify x-index to set R1
                List<Point> ancPts = new List<Point>();
                for (int i = 0; i < sortedXAnchorPts.Count; i++)
                {
                    // Points are mapped back to model coordinates by undoing the centring.
                    ancPts.Add(new Point(sortedXAnchorPts[i].X + dx, dy - sortedXAnchorPts[i].Y));
                }

                // Points are converted back with Y negated, then sorted with PointCompareXY before
                // the whole list is assigned to the model.
                PointCompareXY comparer = new PointCompareXY();
                ancPts.Sort(comparer);

                // Sort points and apply
                this.model.AnchorPts = ancPts;
                // The margin changes by half the delta. Delta 30 adds 15 to R1.
                this.model.R1 = this.model.R1 + deltaVal / 2;
                
            }
            catch(Exception e){
            // Failures are only written to the console. The model keeps whatever was assigned
            // before the exception.
            Console.WriteLine(e);
            }
        }
        /// <summary>
        /// This method modifies the vertical distance between anchors located in the same column.
        /// It adds the delta value to all the points with the same Y coordinate as that of the base point corresponding to the specified anchor index.
        /// Those points located in the same row will act in accordance with the user modification, even if the new anchor approaches the others closely.
        /// </summary>
        /// <param name="rowIndex">The row index of the selected anchor, 1 for the top row, 2 for the bottom</param>
        /// <param name="deltaVal">The difference between the new vertical distance and the old one</param>
        public void UpdateSYAt(int rowIndex, double deltaVal)
        {
            // Only two rows can be addressed. Without a sorted Y list, nothing changes.
            if (rowIndex < 1 || rowIndex > 2) return;
            if (sortedYAnchorPts == null) return;
            try
            {

                int n = this.model.AnchorPts.Count;
                // The centre of the anchor bounds, which RebuildBasement moved to the origin.
                double dx = (this.model.AnchorPts.Min(pt => pt.X) + this.model.AnchorPts.Max(pt => pt.X)) / 2;
                double dy = (this.model.AnchorPts.Min(pt => pt.Y) + this.model.AnchorPts.Max(pt => pt.Y)) / 2;

                // Distinct X values give the number of anchors in a row, so the row starting index
                // is rowIndex times that count.
                int colSize = this.model.AnchorPts.GroupBy(pt => Math.Round(pt.X, 1)).Count();
                double yCoord = sortedYAnchorPts[rowIndex * colSize].Y;

                //Index of the first anchor in the row of the specified anchor
                int yindex = 0;
                for (int i = 0; i < sortedYAnchorPts.Count; i++)
                {
                    if (Math.Abs(sortedYAnchorPts[i].Y - yCoord) < 0.01)
                    {
                        yindex = i; break;
                    }
                }

                //Modify the y-coordinate of values in the same row
                for (int i = yindex; i < sortedYAnchorPts.Count; i++)
                {
                    Point2D p = sortedYAnchorPts[i];
                    p.Y += deltaVal;
                    sortedYAnchorPts[i] = p;
                }

                //Modify y-index to set R2
                sortedXAnchorPts = new List<Point2D>(sortedYAnchorPts);
                // The shifted points are reordered with xycompare before being mapped back to
                // model coordinates with Y negated.
                sortedXAnchorPts.Sort(xycompare);
                List<Point2D> ancPts = new List<Point2D>(sortedXAnchorPts);

                for (int i = 0; i < sortedXAnchorPts.Count; i++)
                    ancPts[i] = new Point2D(sortedXAnchorPts[i].X + dx, dy - sortedXAnchorPts[i].Y);

                // The anchors are written back one index at a time into the existing model list,
                // not as a new list as UpdateSXAt does. The point count stays the same.
                ancPts.Sort(xycompare);

                // Sort points and apply
                for(int i = 0; i <ancPts.Count ; i++)
                    this.model.AnchorPts[i] = new Point(ancPts[i].X, ancPts[i].Y);
                // As for R1, half of the row shift goes into the vertical margin R2.
                this.model.R2 = this.model.R2 + deltaVal / 2;
            }
            catch(Exception e){
            Console.WriteLine(e);
            }
        }

        public void UpdateModelPropertiesFromGraphic()
        {
        }
        /// <summary>
        /// This method returns the path of the image captured from the 3d Viewport 
        /// </summary>
        /// <returns></returns>
        public string GetDefaultImage()
        {
            // Stays empty if anything fails before the file name is built. That empty path is then
            // stored on the geometry.
            string imagePath = "";
            devDept.Eyeshot.Camera cam = null;
            // The viewport size is kept so the finally block can restore it after rendering at the
            // fixed capture size.
            System.Drawing.Size oldSize = Viewports[0].Size;

            try
            {
                // Stores old values
                SaveView(out cam);

                // you must call this method only after the OnPaint method has been called at least once.
                // This is necessary to assign a valid size to the 3D viewport.
                Viewports[0].Size = new System.Drawing.Size(1160, 735);

                // Set Temporary values
                SetView(viewType.Top);
                // Rotation of the main view
                RotateLeft(30);
                RotateDown(40);

                // Fits the model into view, then zooms out and pans down so the oblique view has
                // margin around the baseplate.
                this.ZoomFit();
                this.ZoomOut(25);
                this.PanDown(40);

                // The coordinate icon and grid are hidden and labels kept, so only the baseplate
                // and its annotations are captured.
                GetCoordinateSystemIcon().Visible = false;
                GetGrid().Visible = false;

                this.AutoHideLabels = false;

                Invalidate();
                // The image folder comes from the model and is created when missing.
                string path = model.GetImagePath;
                if (!Directory.Exists(path))
                    Directory.CreateDirectory(path);

                // Change the name of the basement - so it matches the save files system
                string name = model.Position.Name;
                // Each character that Windows does not allow in file names is replaced with an
                // underscore. For example, "A/1:2" becomes "A_1_2".
                name = name.Replace('\\', '_');
                name = name.Replace('/', '_');
                name = name.Replace(':', '_');
                name = name.Replace('*', '_');
                name = name.Replace('?', '_');
                name = name.Replace('"', '_');
                name = name.Replace('<', '_');
                name = name.Replace('>', '_');
                name = name.Replace('|', '_');

                // For example, position "A_1_2" yields "Pos_A_1_2.png" in the image folder.
                imagePath = Path.Combine(path, string.Format("Pos_{0}.{1}", name, "png"));

                // Gets Image
                this.Viewports[0].WriteToFileRaster(1.0f, imagePath, System.Drawing.Imaging.ImageFormat.Png, false, true);

                // The geometry records the written image path so later consumers can find the
                // picture.
                model.Position.Geometry.ImagePath = imagePath;
            }
            catch (Exception e)
            {
                // Errors are swallowed. The geometry receives the path built so far, which may be
                // empty or point to a file that was never written.
                model.Position.Geometry.ImagePath = imagePath;
            }
            finally
            {
                // The size, grid and icon are restored and label auto-hiding is switched back on,
                // whether or not capture succeeded.
                Viewports[0].Size = oldSize;
                GetGrid().Visible = true;
                GetCoordinateSystemIcon().Visible = true;
                AutoHideLabels = true;
            }

            // Returns the PNG path, or an empty string when capture failed before the name was
            // built.
            return imagePath;
        }
    }
}
