using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using GARSARIX.Contracts;
using GARSARIX.Services;
using GARSARIX.ViewModel.Resources;
using SellaVia.Measurement;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The Anchor tab of the ribbon: the anchor of the current position with the types, threads and
    /// lengths that the product tables hold, its screw class out of the steel table, the layout of
    /// the group, the plate (stand-off with its lever arm, free rotation) and the multi design over
    /// the anchors of its type. Every edit goes to the position, the view controller's model, as the
    /// 3D pane's edits do.
    /// </summary>
    public class AnchorViewModel : ViewModelBase
    {
        private List<EAnchorType> anchorTypes;

        public AnchorViewModel()
        {
            var notifier = ViewController as INotifyPropertyChanged;
            if (notifier != null)
                notifier.PropertyChanged += OnModelChanged;
        }

        private IGarsarixAnchor Anchor
        {
            get { return Position == null ? null : Position.GarsarixAnchor; }
        }

        /// <summary>The product table of the anchor's type, null for none.</summary>
        private string Table
        {
            get { return Anchor == null || Anchor.TabName == "" ? null : Anchor.TabName; }
        }

        /// <summary>The anchor types that have a product table (a TabName).</summary>
        public IList<EAnchorType> AnchorTypes
        {
            get
            {
                if (anchorTypes == null && FactoryService != null)
                {
                    IGarsarixAnchor anchor = FactoryService.createGarsarixAnchor();
                    anchorTypes = new List<EAnchorType>();
                    foreach (EAnchorType type in Enum.GetValues(typeof(EAnchorType)))
                    {
                        anchor.AnchorType = type;
                        if (anchor.TabName != "")
                            anchorTypes.Add(type);
                    }
                }
                return anchorTypes;
            }
        }

        /// <summary>Another type keeps the thread and length where its table holds them.</summary>
        public EAnchorType AnchorType
        {
            get { return Anchor == null ? EAnchorType.None : Anchor.AnchorType; }
            set
            {
                if (Anchor == null || value == Anchor.AnchorType)
                    return;
                Anchor.AnchorType = value;
                TakeHeldThreadAndLength();
            }
        }

        public IList<string> Threads
        {
            get { return Column<string>(Table == null ? null : "select distinct M from " + Table); }
        }

        public string Thread
        {
            get { return Anchor == null ? null : Anchor.Thread; }
            set
            {
                if (Anchor == null || value == null || value == Anchor.Thread)
                    return;
                Anchor.Thread = value;
                TakeHeldThreadAndLength();
            }
        }

        /// <summary>The lengths in mm that the type's table holds for the thread.</summary>
        public IList<double> Lengths
        {
            get { return LengthsOf(Thread); }
        }

        public double Length
        {
            get { return Anchor == null ? 0 : Anchor.Len; }
            set
            {
                if (Anchor != null)
                    Anchor.Len = value;
            }
        }

        /// <summary>The screw classes that the steel table holds for the anchor's type and thread, under the key of the position's core.</summary>
        public IList<string> ScrewClasses
        {
            get
            {
                if (Anchor == null || CalculationService == null)
                    return new List<string>();
                return Column<string>("select distinct Screw_Class from TAB_N_Rks where TYP = @p0 and M = @p1", CalculationService.SelectedCalculationCore.SteelType(AnchorType), Thread);
            }
        }

        public string ScrewStrengthClass
        {
            get { return Position == null ? null : Position.ScrewStrengthClass; }
            set
            {
                if (Position != null)
                    Position.ScrewStrengthClass = value;
            }
        }

        /// <summary>Every layout, named by its anchor count (Anchorgroup1 to Anchorgroup8) and its own name.</summary>
        public IList<KeyValuePair<AnchorGroupLayout, string>> Layouts
        {
            get
            {
                return Enum.GetValues(typeof(AnchorGroupLayout)).Cast<AnchorGroupLayout>().Where(layout => layout != AnchorGroupLayout.None)
                    .Select(layout => new KeyValuePair<AnchorGroupLayout, string>(layout,
                        MenuResource.ResourceManager.GetString("Anchorgroup" + AnchorCount(layout), MenuResource.Culture) + " (" + layout + ")"))
                    .ToList();
            }
        }

        public AnchorGroupLayout AnchorGroupLayoutNr
        {
            get { return Position == null ? AnchorGroupLayout.None : Position.Geometry.AnchorGroupLayoutNr; }
            set
            {
                if (Position != null)
                    Position.Geometry.AnchorGroupLayoutNr = value;
            }
        }

        public bool IsStandOff
        {
            get { return Position != null && Position.Geometry.IsStandOff; }
            set
            {
                if (Position != null)
                    Position.Geometry.IsStandOff = value;
            }
        }

        /// <summary>The lever arm in mm, set as a new measurement, as the 3D pane sets it.</summary>
        public double Lever
        {
            get { return Position == null ? 0 : Position.Geometry.Lever[Linear.mm]; }
            set
            {
                if (Position == null)
                    return;
                var lever = FactoryService.createMeasurementProperty<Linear>("Lever");
                lever[Linear.mm] = value;
                Position.Geometry.Lever = lever;
            }
        }

        public bool IsFreeRotate
        {
            get { return Position != null && Position.Geometry.IsFreeRotate; }
            set
            {
                if (Position != null)
                    Position.Geometry.IsFreeRotate = value;
            }
        }

        /// <summary>
        /// Designs the position with every anchor of its type's table on the core of its design code
        /// and returns the suitable ones; none without an active load.
        /// </summary>
        public List<SuitableAnchor> MultiDesign()
        {
            var suitable = new List<SuitableAnchor>();
            if (Table == null || CalculationService == null)
                return suitable;
            var available = new List<IGarsarixAnchor>();
            foreach (string thread in Threads)
            {
                foreach (double length in LengthsOf(thread))
                {
                    IGarsarixAnchor anchor = FactoryService.createGarsarixAnchor();
                    anchor.AnchorType = Anchor.AnchorType;
                    anchor.Thread = thread;
                    anchor.Len = length;
                    available.Add(anchor);
                }
            }
            List<IGarsarixAnchor> anchors = null;
            List<IResults> results = null;
            var screwClasses = new List<string>();
            List<string> utilisations = null;
            CalculationService.SelectedCalculationCore.MultiDesign(available, ref anchors, ref results, ref screwClasses, ref utilisations);
            for (int i = 0; anchors != null && i < anchors.Count; i++)
                suitable.Add(new SuitableAnchor(anchors[i], screwClasses[i], utilisations[i]));
            return suitable;
        }

        /// <summary>The chosen anchor becomes the position's anchor, with its screw class.</summary>
        public void Choose(SuitableAnchor chosen)
        {
            Position.GarsarixAnchor = chosen.Anchor;
            Position.ScrewStrengthClass = chosen.ScrewClass;
        }

        /// <summary>A thread or length that the type's table does not hold gives way to its first one.</summary>
        private void TakeHeldThreadAndLength()
        {
            IList<string> threads = Threads;
            if (threads.Count > 0 && !threads.Contains(Anchor.Thread))
                Anchor.Thread = threads[0];
            IList<double> lengths = Lengths;
            if (lengths.Count > 0 && !lengths.Contains(Anchor.Len))
                Anchor.Len = lengths[0];
        }

        private IList<double> LengthsOf(string thread)
        {
            return Column<double>(Table == null ? null : "select Length from " + Table + " where M = @p0", thread);
        }

        /// <summary>The first column of the query's rows, its values given as @p0, @p1, ….</summary>
        private static List<T> Column<T>(string sql, params object[] values)
        {
            IDataBaseService dataBase = ApplicationServices.getService<IDataBaseService>();
            if (dataBase == null || sql == null)
                return new List<T>();
            return dataBase.readDataTable(sql, "Column", values).Rows.Cast<DataRow>().Select(row => (T)row[0]).ToList();
        }

        /// <summary>The number after "Anchor_" counts the layout's anchors; Anchor_0 is the single anchor.</summary>
        private static int AnchorCount(AnchorGroupLayout layout)
        {
            return Math.Max(1, int.Parse(layout.ToString().Split('_')[1]));
        }

        /// <summary>The members follow the position: another one, its anchor, screw class, layout and plate.</summary>
        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                case "GarsarixAnchor":
                case "GarsarixAnchor.AnchorType":
                case "GarsarixAnchor.Thread":
                case "GarsarixAnchor.Len":
                case "ScrewStrengthClass":
                case "Geometry.AnchorGroupLayoutNr":
                case "Geometry.IsStandOff":
                case "Geometry.Lever":
                case "Geometry.IsFreeRotate":
                    firePropertyChangedEvent(string.Empty);
                    break;
            }
        }
    }

    /// <summary>An anchor that the multi design found suitable, with the screw class and utilisation it was designed with.</summary>
    public class SuitableAnchor
    {
        public SuitableAnchor(IGarsarixAnchor anchor, string screwClass, string utilisation)
        {
            Anchor = anchor;
            ScrewClass = screwClass;
            Utilisation = utilisation;
        }

        public IGarsarixAnchor Anchor { get; }

        public string Name
        {
            get { return Anchor.Name; }
        }

        public string ScrewClass { get; }

        public string Utilisation { get; }
    }
}
