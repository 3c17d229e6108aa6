/*
 * Backs the 3D graphic pane with the same geometry values as the 2D view model, read from
 * Position.Geometry in millimetres. It adds anchor minimums, the active load, lever, base
 * thickness, eccentricity and an image path. Edges is a bit mask tying each edge to one distance:
 * bit 1 to C3, bit 2 to C1, bit 4 to C4 and bit 8 to C2. Setting a distance negative stores -1 and
 * clears its bit, a non-negative value sets the bit, and setting Edges clears or fills in default
 * distances for each bit that toggled. The edges and c1–c4 fields mirror the model and are
 * reloaded from it on an "IModel" change; ModelPropertyChanged maps model change names to
 * view-model notifications.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using GARSARIX.Contracts;
using SellaVia.Common;
using IView = SellaVia.Common.IView;
using SellaVia.Data;
using SellaVia;
using GARSARIX.Windows.Commands;
using SellaVia.Measurement;
using System.Windows.Media.Media3D;
using System.Windows.Media;
using System.Linq;
using System.IO;

namespace GARSARIX.ViewModel
{
    public class GraphicPane3DViewModel : ViewModelBase,IView
    {
        public GraphicPane3DViewModel():base()
        {
            if (ViewController != null)
                ViewController.Attach(this);
        }
        /// <summary>
        /// Attaches to the base ViewController when present and also to the IViewController service
        /// supplied by the runtime, when that service exists.
        /// </summary>
        public GraphicPane3DViewModel(IApplicationService runtime):base()
        {
            if (ViewController != null)
                ViewController.Attach(this);
            GARSARIX.Contracts.IViewController designController = runtime.GetService<GARSARIX.Contracts.IViewController>();
            if (designController != null)
                designController.Attach(this);
        }

        public string Apply_label
        {
            get { return Resources.MenuResource.ToolTipApply; }
        }

        public string Calculate_label
        {
            get { return Resources.MenuResource.ToolTipCalculate; }
        }

        /// <summary>
        /// Mirrors whether the calculation command can run now; it is re-raised when the model
        /// reports "Results.MessageList".
        /// </summary>
        public bool CalcEnabled
        {
            get
            {
                return CommandProvider.cmdCalculation.CanExecute(EventArgs.Empty);
            }
            
        }

        public IList<Point> AnchorPts
        {
            get {
                if (Position != null)
                    return Position.Geometry.AnchorPts;
                else return null; }
            set
            {
                // Reference comparison against the last list stored in the anchorpts field.
                if (anchorpts != value)
                {
                    anchorpts = value;
                    Position.Geometry.AnchorPts = anchorpts;
                    firePropertyChangedEvent("AnchorPts");
                }
                
            }
        }
        public IList<Vector> HolePts
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.HolePts;
                else return null;
            }
        }
        public AnchorGroupLayout AnchorGroupLayoutNr
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.AnchorGroupLayoutNr;
                else return AnchorGroupLayout.None;
            }
        }
        private double r1, r2, c1, c2, c3, c4;
        /// <summary>
        /// Starts at 4, only the C4 bit set, until a model load replaces it.
        /// </summary>
        private int edges=4;
        public double R1
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.R1[Linear.mm];
                else return -1;
            }
            set
            {
                if (R1 != value)
                {
                    r1 = value;
                    Position.Geometry.R1[Linear.mm] = r1;
                    firePropertyChangedEvent("R1");    
                }
            }
            
        }

        public double R2
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.R2[Linear.mm];
                else return -1;
            }

            set
            {
                if (R2 != value)
                {
                    r2 = value;
                    Position.Geometry.R2[Linear.mm] = r2;
                    firePropertyChangedEvent("R2");
                }
            }
        }

        public double C1
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.C1[Linear.mm];
                else return -1;
            }
            // A negative input is stored as -1 and clears bit 2, and a non-negative input sets it.
            // The bit is changed on the field, so the Edges setter and its defaults are not run;
            // the new mask is written to the model and Edges is raised. For example, Edges 10 with
            // C1 = -5 gives Edges 8 and C1 -1.
            set
            {
                // Compares with the field c1, not with the model value the getter returns.
                if (c1 != value)
                {
                    c1 = value < 0 ? -1 : value;
                    if (c1 < 0 & (Edges & 2) == 2)
                        edges -= 2;
                    if (c1 >= 0 & (Edges & 2) != 2)
                        edges += 2;

                    // Edges is written to the model before C1, and both are written even when the
                    // bit did not change.
                    Position.Geometry.Edges = edges;
                    Position.Geometry.C1[Linear.mm] = c1;
                    firePropertyChangedEvent("C1");
                    firePropertyChangedEvent("Edges");
                }
                
            }
        }

        public double C2
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.C2[Linear.mm];
                else return -1;
            }
            set
            {
                if (c2 != value)
                {
                    // Same pattern as C1 but on bit 8: Edges 3 with C2 = 20 gives Edges 11 and C2
                    // 20.
                    c2 = value < 0 ? -1 : value;
                    if (c2 < 0 & (Edges & 8) == 8)
                        edges -= 8;
                    if (c2 >= 0 & (Edges & 8) != 8)
                        edges += 8;
                    
                    Position.Geometry.Edges = edges;
                    Position.Geometry.C2[Linear.mm] = c2;
                    firePropertyChangedEvent("C2");
                    firePropertyChangedEvent("Edges");
                }
            }
        }

        public double C3
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.C3[Linear.mm];
                else return -1;
            }

            set
            {
                if (c3 != value)
                {
                    // Bit 1 here: Edges 5 with C3 = -2 gives Edges 4 and C3 -1.
                    c3 = value < 0 ? -1 : value;
                    if (c3 < 0 & (Edges & 1) == 1)
                        edges--;
                    if (c3 >= 0 & (Edges & 1) != 1)
                        edges++;

                    Position.Geometry.Edges = edges;
                    Position.Geometry.C3[Linear.mm] = c3;
                    firePropertyChangedEvent("C3");
                    firePropertyChangedEvent("Edges");
                }
                
            }
        }

        public double C4
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.C4[Linear.mm];
                else return -1;
            }
            set
            {
                if (c4 != value)
                {
                    // Bit 4 here: Edges 0 with C4 = 0 gives Edges 4, since zero counts as present.
                    c4 = value < 0 ? -1 : value;
                    if (c4 < 0 & (Edges & 4) == 4)
                        edges -= 4;
                    if (c4 >= 0 & (Edges & 4) != 4)
                        edges += 4;
                    
                    Position.Geometry.Edges = edges;
                    Position.Geometry.C4[Linear.mm] = c4;
                    firePropertyChangedEvent("C4");
                    firePropertyChangedEvent("Edges");
                }
            }
        }
        public int ARow
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.ARow;
                else return 1;
            }
        }
        public int ACol
        {
            get
            {
                if (Position != null)
                    return Position.Geometry.ACol;
                else return 1;
            }
        }
        public int Edges
        {
            get { return edges; }
            set
            {
                if (value != edges)
                {
                    // The old mask is kept so each bit can be tested for a change; a bit that
                    // stays the same leaves its distance alone.
                    int oldEdges = edges;
                    edges = value;
                    Position.Geometry.Edges = edges;
                    // True exactly when bit 2 differs between the old and new mask.
                    if ((edges & 2) != 2 && (oldEdges & 2) == 2 || (edges & 2) == 2 && (oldEdges & 2) != 2)
                    {
                        if ((edges & 2) != 2)
                        {
                            // A cleared bit marks the distance absent with -1 in both the field
                            // and the model.
                            c1 = -1;
                            Position.Geometry.C1[Linear.mm] = c1;
                        }
                        else
                        {
                            // A newly set bit only gets a default if the model distance is
                            // negative, otherwise the existing value is kept. With a layout other
                            // than None the default is R1 + 50, otherwise 100; for example R1 = 30
                            // gives C1 = 80, and Edges going from 0 to 2 with no layout gives C1 =
                            // 100.
                            if (C1 < 0)
                            {
                                c1 = (AnchorGroupLayoutNr != AnchorGroupLayout.None ? (R1 + 50) : 100);
                                Position.Geometry.C1[Linear.mm] = c1;
                            }
                        }  
                    }
                    if ((edges & 8) != 8 && (oldEdges & 8) == 8 || (edges & 8) == 8 && (oldEdges & 8) != 8)
                    {
                        if ((edges & 8) != 8)
                        {
                            c2 = -1;
                            Position.Geometry.C2[Linear.mm] = c2;
                        }
                        else
                        {
                            if (C2 < 0)
                            {
                                // C2 and C4 take their default from R2, while C1 and C3 take
                                // theirs from R1.
                                c2 = (AnchorGroupLayoutNr != AnchorGroupLayout.None ? (R2 + 50) : 100);
                                Position.Geometry.C2[Linear.mm] = c2;
                            }
                        }  
                    }
                    if ((edges & 1) != 1 && (oldEdges & 1) == 1 || (edges & 1) == 1 && (oldEdges & 1) != 1)
                    {
                        if ((edges & 1) != 1)
                        {
                            c3 = -1;
                            Position.Geometry.C3[Linear.mm] = c3;
                        }
                        else
                        {
                            if (C3 < 0)
                            {
                                c3 = (AnchorGroupLayoutNr != AnchorGroupLayout.None ? (R1 + 50) : 100);
                                Position.Geometry.C3[Linear.mm] = c3;
                            }
                        }  
                    }
                    if ((edges & 4) != 4 && (oldEdges & 4) == 4 || (edges & 4) == 4 && (oldEdges & 4) != 4)
                    {
                        if ((edges & 4) != 4)
                        {
                            c4 = -1;
                            Position.Geometry.C4[Linear.mm] = c4;
                        }
                        else
                        {
                            if (C4 < 0)
                            {
                                c4 = (AnchorGroupLayoutNr != AnchorGroupLayout.None ? (R2 + 50) : 100);
                                Position.Geometry.C4[Linear.mm] = c4;
                            }
                        }  
                    }
                    // Only Edges is raised here; the C1–C4 values changed above are written to the
                    // model but not announced by this setter.
                    firePropertyChangedEvent("Edges");
                }
            }
        }
        
        public double Smin{
            get{
                // Smin and Cmin are read from the anchor of the current Position on every access.
                return Position.GarsarixAnchor.Smin;
            }
        }
        public double Cmin
        {
            get
            {
                return Position.GarsarixAnchor.Cmin;
            }
        }
        public double CSmin
        {
            get
            {
                // 1.2 times the anchor's Df, for example Df 12 gives 14.4.
                return Position.GarsarixAnchor.Df*1.2;
            }
        }
        public IDesignLoad ActiveLoad
        {
            get
            {
                // Eccentricity returns a zero vector when this is null.
                return Position.Loads.ActiveLoad;
            }
        }
        
        public bool Fillholes
        {
            // Both flags are read from the model; StandOff is re-raised when the model reports
            // "Geometry.IsStandOff".
            get { return Position.IsToFillHoles; }
        }
        public bool StandOff
        {
            get { return Position.Geometry.IsStandOff; }
        }
        public double Lever
        {
            get
            {
                return Position.Geometry.Lever[Linear.mm];
            }
            set
            {
                // A new measurement property is built through FactoryService, set in mm and
                // assigned whole rather than editing the existing one; the notification uses the
                // model-style name "Geometry.Lever".
                var lever = FactoryService.createMeasurementProperty<SellaVia.Measurement.Linear>("Lever");
                lever[Linear.mm] = value;
                Position.Geometry.Lever = lever;
                firePropertyChangedEvent("Geometry.Lever");
            }
        }
        public double BaseThick
        {
            get {
                if (Position != null)
                    return Position.Basement.Thickness[Linear.mm];
                else return -1;
            }
            set
            {
                // Same pattern as Lever, raising "Basement.Thickness" on this view model.
                var thick = FactoryService.createMeasurementProperty<SellaVia.Measurement.Linear>("Thickness");
                thick[Linear.mm] = value;
                Position.Basement.Thickness = thick;
                firePropertyChangedEvent("Basement.Thickness");
            }
        }
        /// <summary>
        /// Offset of the anchors' centroid from the centre of their bounding box, zero when there
        /// is no active load. For anchors (0,0), (100,0) and (0,100): centroid (33.3, 33.3), box
        /// centre (50, 50), result (-16.7, -16.7).
        /// </summary>
        public Vector Eccentricity
        {
            get
            {
                if (ActiveLoad == null)
                    return new Vector( 0,  0);
                Point boxCentre =new Point();
                Point centroid = new Point();
                int anchornr = AnchorPts.Count;
                double sumx = 0;
                double sumy = 0;
                // The box starts as a zero-size rectangle at the first anchor and grows by Union
                // with each point.
                Rect bounds = new Rect(AnchorPts[0],AnchorPts[0]);
                for (int i = 0; i < anchornr; i++)
                {
                    sumx += AnchorPts[i].X;
                    sumy += AnchorPts[i].Y;
                    bounds.Union(AnchorPts[i]);
                }
                boxCentre.X = (bounds.Left + bounds.Right) / 2;
                boxCentre.Y = (bounds.Top + bounds.Bottom) / 2;

                // Plain average of X and Y over all anchors.
                centroid.X = sumx / anchornr;
                centroid.Y = sumy / anchornr;
                return new Vector(centroid.X - boxCentre.X, centroid.Y - boxCentre.Y);
            }
        }

        /// <summary>
        /// Builds a path in the temp folder: "GARSARIXProject\" plus the part of the main window
        /// title after the first '-', with characters not allowed in file names replaced by '_'.
        /// With no '-' IndexOf gives -1 and the whole title is used; with nothing after the '-' the
        /// name is "tempPrj". For example the title "Tool-C:\a.prj" gives "C__a.prj".
        /// </summary>
        public string GetImagePath
        {
            get
            {
                string path = Path.GetTempPath();
                path += "GARSARIXProject\\";
                string prjname = Application.Current.MainWindow.Title;
                int index=prjname.IndexOf('-');
                string name = prjname.Substring(index+1);
                if (!string.IsNullOrEmpty(name))
                {
                    name = name.Replace('\\','_');
                    name = name.Replace('/','_');
                    name = name.Replace(':','_');
                    name = name.Replace('*','_');
                    name = name.Replace('?','_');
                    name = name.Replace('"','_');
                    name = name.Replace('<','_');
                    name = name.Replace('>','_');
                    name = name.Replace('|','_');
                    path += name;
                }
                else
                    path += "tempPrj";
                return path;
            }
        }
        #region IModelView

        /// <summary>
        /// Any name longer than six characters that begins with "Loads." is handled as "Loads";
        /// names not listed are ignored.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var s = e.PropertyName;
            if (s.Length > 6 && s.Substring(0, 6) == "Loads.")
                s = "Loads";
            switch (s)
            {
                case "IModel":
                    // The fields are assigned directly, bypassing the Edges and C setters, so a
                    // full model load neither fills default distances nor writes back to the
                    // model. AnchorPts is announced explicitly because its setter stays silent
                    // when the list reference is unchanged.
                    AnchorPts = Position.Geometry.AnchorPts;
                    edges = Position.Geometry.Edges;
                    c1 = Position.Geometry.C1[Linear.mm];
                    c2 = Position.Geometry.C2[Linear.mm];
                    c3 = Position.Geometry.C3[Linear.mm];
                    c4 = Position.Geometry.C4[Linear.mm];
                    firePropertyChangedEvent("AnchorPts");
                    break;
                case "Geometry.Edges":
                    // Goes through the Edges setter, so bits that toggled in the model get their
                    // distances cleared or defaulted here.
                    Edges = Position.Geometry.Edges;
                    break;
                case "Geometry.ACol":
                    firePropertyChangedEvent("ACol");
                    break;
                case "Geometry.ARow":
                    firePropertyChangedEvent("ARow");
                    break;
                case "Geometry.AnchorPts":
                    AnchorPts = Position.Geometry.AnchorPts;
                    firePropertyChangedEvent("AnchorPts");
                    break;
                case "Geometry.AnchorGroupLayoutNr":
                    firePropertyChangedEvent("AnchorGroupLayoutNr");
                    break;
                case "GarsarixAnchor":
                    firePropertyChangedEvent("GarsarixAnchor");
                    break;
                case "Loads":
                    // Re-raised as Loads, and the CalculationService is cleared.
                    firePropertyChangedEvent("Loads");
                    CalculationService.Clear();
                    break;
                // Model names are mapped to view-model names: "Basement.Thickness" becomes
                // Thickness, "Geometry.Lever" becomes Lever and "Geometry.IsStandOff" becomes
                // StandOff.
                case "Basement.Thickness":
                    firePropertyChangedEvent("Thickness");
                    break;
                case "Geometry.Lever":
                    firePropertyChangedEvent("Lever");
                    break;
                case "Geometry.IsStandOff":
                    firePropertyChangedEvent("StandOff");
                    break;
                case "Results.MessageList":
                    firePropertyChangedEvent("CalcEnabled");
                    break;
            }
        }

        /// <summary>
        /// Nothing is done on load or unload.
        /// </summary>
        protected internal override void OnLoaded()
        {

        }
        protected internal override void OnUnLoaded()
        { 
        }

        #endregion

        #region fields
        private IList<Point> anchorpts = new List<Point>();
        private List<double> loads = new List<double>(6);
        #endregion
    }
}
