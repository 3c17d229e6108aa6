using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GARSARIX.Contracts;
using GARSARIX.ViewModel.Resources;
using SellaVia.Measurement;
using Telerik.Windows.Controls;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The load grid: one row per load case of the current position. The grid edits the rows;
    /// handing them back (setting LoadCases) writes them to the load cases. The EN 1992-4 design
    /// code chooses each case's load type (static, extraordinary, fire); CEN/TS 1992-4 only marks
    /// fire cases.
    /// </summary>
    public class InputControlViewModel : ViewModelBase
    {
        private List<LoadCase> loadCases;
        private bool applying;
        private Action commitEdit;

        public InputControlViewModel()
        {
            var notifier = ViewController as INotifyPropertyChanged;
            if (notifier != null)
                notifier.PropertyChanged += OnModelChanged;
        }

        public string ActivLabel
        {
            get { return GeneralResource.Activ; }
        }

        public string Firelabel
        {
            get { return MenuResource.FireLoad; }
        }

        public string LoadKatlabel
        {
            get { return MenuResource.LoadType; }
        }

        public bool IsLoadToadTypeVis
        {
            get { return Position != null && Position.Common.DesignCode == EDesignCode.EN_1992_4; }
        }

        public bool IsBurnVis
        {
            get { return Position != null && Position.Common.DesignCode == EDesignCode.CENTS; }
        }

        public List<LoadCase> LoadCases
        {
            get
            {
                if (loadCases == null)
                    loadCases = Position == null ? new List<LoadCase>() : Position.Loads.Pointloads.Select(load => new LoadCase(load)).ToList();
                return loadCases;
            }
            set
            {
                applying = true;
                try
                {
                    value.ForEach(row => row.Apply());
                }
                finally
                {
                    applying = false;
                }
            }
        }

        /// <summary>
        /// The grid of the load cases; an edit still open in it is committed and written before
        /// another position's load cases take its place.
        /// </summary>
        public void AddGridview2ViewModel(RadGridView grid)
        {
            commitEdit = () => grid.CommitEdit();
            // The grid shows the columns of the current design code from the start.
            firePropertyChangedEvent("Common.DesignCode");
        }

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel")
            {
                if (commitEdit != null && loadCases != null)
                {
                    commitEdit();
                    LoadCases = loadCases;
                }
                loadCases = null;
                firePropertyChangedEvent("Position");
                firePropertyChangedEvent("Common.DesignCode");
                firePropertyChangedEvent("LoadCases");
            }
            else if (e.PropertyName == "Common.DesignCode")
                firePropertyChangedEvent("Common.DesignCode");
            else if (!applying && e.PropertyName.StartsWith("Loads."))
            {
                loadCases = null;
                firePropertyChangedEvent("LoadCases");
            }
        }
    }

    /// <summary>
    /// A row of the load grid: the values of one load case, forces in kN and moments in kNm, which
    /// Apply writes to the load case.
    /// </summary>
    public class LoadCase
    {
        private readonly IDesignLoad load;

        public LoadCase(IDesignLoad load)
        {
            this.load = load;
            IsActiv = load.IsActiv;
            Type = load.Type;
            Nd = load.Nd[Pointload.kN];
            Vx = load.Vx[Pointload.kN];
            Vy = load.Vy[Pointload.kN];
            Mx = load.Mx[PointMoment.kNm];
            My = load.My[PointMoment.kNm];
            Mz = load.Mz[PointMoment.kNm];
        }

        public bool IsActiv { get; set; }

        public ELoadType Type { get; set; }

        public double Nd { get; set; }

        public double Vx { get; set; }

        public double Vy { get; set; }

        public double Mx { get; set; }

        public double My { get; set; }

        public double Mz { get; set; }

        public void Apply()
        {
            load.IsActiv = IsActiv;
            load.Type = Type;
            load.Nd[Pointload.kN] = Nd;
            load.Vx[Pointload.kN] = Vx;
            load.Vy[Pointload.kN] = Vy;
            load.Mx[PointMoment.kNm] = Mx;
            load.My[PointMoment.kNm] = My;
            load.Mz[PointMoment.kNm] = Mz;
        }
    }
}
