/*
 * Exposes the 2D geometry of the current Position to bindings. Most getters read straight from
 * Position.Geometry: anchor points, hole points, layout, R1/R2, C1–C4 (all in millimetres), and
 * the row and column counts. With no Position they fall back to null, None, -1 or 1. Setters write
 * the new value back into the model in millimetres and then raise a change notification.
 * ModelPropertyChanged runs the other way, turning model change names such as "Geometry.ARow" into
 * view-model notifications. Edges and XCanvas are read from local fields instead of the model, and
 * Edges is refreshed through that handler.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using GARSARIX.Contracts;
using SellaVia.Common;
using IView = SellaVia.Common.IView;
using GARSARIX.Windows.Commands;
using SellaVia.Measurement;
namespace GARSARIX.ViewModel
{
    public class Graphic2DViewModel : ViewModelBase,IView,IDataErrorInfo
    {
        /// <summary>
        /// Registers this instance with the base class's ViewController when one is available; with
        /// no controller the instance is not attached.
        /// </summary>
        public Graphic2DViewModel():base()
        {
            if (ViewController != null)
                ViewController.Attach(this);
        }
        /// <summary>
        /// Last list handed to the AnchorPts setter; the getter ignores it and reads the model, so
        /// it only feeds the setter's change check.
        /// </summary>
        private IList<Point> anchorpts = new List<Point>();

        public IList<Point> AnchorPts
        {
            get {
                if (Position != null)
                    return Position.Geometry.AnchorPts;
                else return null; }
            set
            {
                // Compares by reference against the last assigned list, so passing the same list
                // object again raises nothing.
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
        /// <summary>
        /// Copies of the last values written through the setters; the getters read the model, so
        /// these fields are not what bindings see.
        /// </summary>
        private double r1, r2, c1, c2, c3, c4;
        private int edges;
        public double R1
        {
            get
            {
                // Values are read in millimetres; with no Position the getter yields -1.
                if (Position != null)
                    return Position.Geometry.R1[Linear.mm];
                else return -1;
            }

            set
            {
                // The check reads the getter, that is the model value in mm, not the field, so
                // assigning the value the model already holds raises nothing.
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
            // Unlike R1 and R2 there is no equality check: every assignment writes to the model
            // and raises C1 even when the value is unchanged.
            set
            {
                c1 = value;
                Position.Geometry.C1[Linear.mm] = c1;
                firePropertyChangedEvent("C1");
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
                c2 = value;
                Position.Geometry.C2[Linear.mm] = c2;
                firePropertyChangedEvent("C2");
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
                c3 = value;
                Position.Geometry.C3[Linear.mm] = c3;
                firePropertyChangedEvent("C3");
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
                c4 = value;
                Position.Geometry.C4[Linear.mm] = c4;
                firePropertyChangedEvent("C4");
            }
        }
        public int ARow
        {
            get
            {
                // Row and column counts default to 1 without a Position.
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
            // Served from the field, which ModelPropertyChanged refreshes from the model on
            // "IModel" and "Geometry.Edges".
            get { return edges; }
            set
            {
                if (value != edges)
                {
                    edges = value;
                    Position.Geometry.Edges = edges;
                    firePropertyChangedEvent("Edges");
                }
            }
        }
        private string m_xcanvas;

        public string XCanvas
        {
            get { return m_xcanvas; }
            // Stores the value and forwards it to the model without raising a change notification.
            set { m_xcanvas = value; Position.Geometry.XCanvas = m_xcanvas; }
        }

        

        #region IModelView
        /// <summary>
        /// Any name longer than six characters that starts with "Loads." is collapsed to "Loads",
        /// so "Loads.ActiveLoad" takes the Loads branch; names not listed below are ignored.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var s = e.PropertyName;
            if (s.Length > 6 && s.Substring(0, 6) == "Loads.")
                s = "Loads";
            switch (s)
            {
                case "IModel":
                    // The AnchorPts setter only notifies when the list reference differs, so the
                    // explicit notification below makes bindings refresh even when the model hands
                    // back the same list.
                    AnchorPts = Position.Geometry.AnchorPts;
                    Edges = Position.Geometry.Edges;
                    firePropertyChangedEvent("AnchorPts");
                    break;
                case "Geometry.Edges":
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
                    // A load change raises ValidationMessages and clears the CalculationService.
                    firePropertyChangedEvent("ValidationMessages");
                    CalculationService.Clear();
                    break;
            }
        }
        #endregion


        #region IDataErrorInfo 成员


        /// <summary>
        /// Reports no error for the object as a whole.
        /// </summary>
        public string Error
        {
            get { return null; }
        }

        /// <summary>
        /// Returns null for every property name, so bindings see no validation error on any column.
        /// </summary>
        public string this[string columnName]
        {
            get {
                return null;
            }
        }
        #endregion
    }
}
