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
    /// The result pane: the report of the current position as FlowDocument XAML, written when its
    /// calculation has finished and emptied when the results are cleared or another position is
    /// chosen. The shown report is put out by Preview, Print, PdfOutput and XpsOutput. The main
    /// window's ribbon binds to it too: the inputs of the selected position, which it writes to
    /// the position, and the report choices, which the "Report" settings keep for every report.
    /// </summary>
    public class ResultViewModel : ResultViewModelBase, ICalculationCalculatedListener, ICalculationClearedListener
    {
        private readonly ReportGenerator generator = new ReportGenerator(null, true);
        private string report = string.Empty;

        public ResultViewModel()
        {
            if (CalculationService != null)
                CalculationService.attach(this);
            PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == "IModel")
                    Report = string.Empty;
            };
            var notifier = ViewController as INotifyPropertyChanged;
            if (notifier != null)
                notifier.PropertyChanged += OnPositionInputChanged;
        }

        public override string HeaderText
        {
            get { return GeneralResource.ResultTitle; }
        }

        public string Report
        {
            get { return report; }
            private set
            {
                report = value;
                firePropertyChangedEvent("Report");
            }
        }

        public void OnCalculated(object sender, IResults result)
        {
            generator.Pos2Report = Position;
            generator.TakeReportSettings();
            // A position without results (a failed run, or another position's outcome replayed) gets none.
            Report = Position != null && Position.Results.RSNedList.Count > 0 ? generator.DetailReport() : string.Empty;
        }

        public void OnCleared(object sender, EventArgs e)
        {
            Report = string.Empty;
        }

        /// <summary>Shows the report in the print preview.</summary>
        public void Preview()
        {
            Output("Preview");
        }

        /// <summary>Prints the report through the print dialog.</summary>
        public void Print()
        {
            Output("Printer");
        }

        /// <summary>Writes the report as PDF and opens it.</summary>
        public void PdfOutput()
        {
            Output("Pdf");
        }

        /// <summary>Writes the report as XPS and opens it in the XPS viewer.</summary>
        public void XpsOutput()
        {
            Output("XPS");
        }

        private void Output(string exportFormat)
        {
            if (Report == string.Empty || Position == null)
                return;
            SellaVia.Setting.SetValue("Report", "ExportFormat", exportFormat);
            generator.Pos2Report = Position;
            generator.TakeReportSettings();
            generator.CreateXpsReport();
            generator.showReport();
        }

        #region The ribbon's inputs: the selected position's concrete, reinforcement, fire and design values, and the report choices

        private IList<string> concretes;

        /// <summary>The concrete classes the database holds.</summary>
        public IList<string> Concretes
        {
            get
            {
                var database = ApplicationServices.getService<IDataBaseService>();
                if (concretes == null && database != null)
                    concretes = database.readDataTable("select Description from TAB_CONCRETES", "TAB_CONCRETES").Rows
                        .Cast<DataRow>().Select(row => (string)row["Description"]).ToList();
                return concretes;
            }
        }

        public string Concrete
        {
            get { return Position?.Basement.Concrete; }
            set
            {
                if (Position != null)
                    Position.Basement.Concrete = value;
            }
        }

        public bool IsCracked
        {
            get { return Position?.Basement.IsCracked ?? false; }
            set
            {
                if (Position != null)
                    Position.Basement.IsCracked = value;
            }
        }

        /// <summary>The thickness of the member in mm.</summary>
        public double Thickness
        {
            get { return Position?.Basement.Thickness[Linear.mm] ?? 0; }
            set
            {
                if (Position != null)
                    Position.Basement.Thickness[Linear.mm] = value;
            }
        }

        /// <summary>The concrete cover in mm.</summary>
        public double ConcreteCover
        {
            get { return Position?.Basement.Cnom[Linear.mm] ?? 0; }
            set
            {
                if (Position != null)
                    Position.Basement.Cnom[Linear.mm] = value;
            }
        }

        /// <summary>1: dense reinforcement, 0: wide reinforcement (the factors psi_re of the cores).</summary>
        public int Reinforcement
        {
            get { return Position?.Basement.Reinforcement ?? 0; }
            set
            {
                if (Position != null)
                    Position.Basement.Reinforcement = value;
            }
        }

        public bool IsSplittingReinforced
        {
            get { return Position?.Basement.IsSplittingReinforced ?? false; }
            set
            {
                if (Position != null)
                    Position.Basement.IsSplittingReinforced = value;
            }
        }

        /// <summary>0: none, 1: straight edge reinforcement, 2: straight edge reinforcement and stirrups.</summary>
        public int EdgeReinforcement
        {
            get { return Position?.Basement.EdgeReinforcement ?? 0; }
            set
            {
                if (Position != null)
                    Position.Basement.EdgeReinforcement = value;
            }
        }

        /// <summary>Supplementary reinforcement for tension.</summary>
        public bool IsSupplementaryReinforced
        {
            get { return Position?.Basement.IsSupplementaryReinforced ?? false; }
            set
            {
                if (Position != null)
                    Position.Basement.IsSupplementaryReinforced = value;
            }
        }

        /// <summary>Supplementary reinforcement for shear.</summary>
        public bool IsSupplementaryReinforcedShear
        {
            get { return Position?.Basement.IsSupplementaryReinforcedShear ?? false; }
            set
            {
                if (Position != null)
                    Position.Basement.IsSupplementaryReinforcedShear = value;
            }
        }

        /// <summary>No supplementary reinforcement: setting it removes both.</summary>
        public bool IsNotSupplementaryReinforced
        {
            get { return !IsSupplementaryReinforced && !IsSupplementaryReinforcedShear; }
            set
            {
                if (value)
                    IsSupplementaryReinforced = IsSupplementaryReinforcedShear = false;
            }
        }

        /// <summary>The bar diameter in mm, the yield strength in N/mm², the shape (0 hooked, 1
        /// straight), the bond (0 good, 1 medium) and the number of legs of the supplementary
        /// reinforcement for tension; ReS_ the same for shear.</summary>
        public double ReT_Ds
        {
            get { return Position?.SupReT.ReT_Ds ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReT.ReT_Ds = value;
            }
        }

        public double ReT_Fyk
        {
            get { return Position?.SupReT.ReT_Fyk ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReT.ReT_Fyk = value;
            }
        }

        public int ReT_Shape
        {
            get { return Position?.SupReT.ReT_Shape ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReT.ReT_Shape = value;
            }
        }

        public int ReT_Bond
        {
            get { return Position?.SupReT.ReT_Bond ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReT.ReT_Bond = value;
            }
        }

        public int ReT_Count
        {
            get { return Position?.SupReT.ReT_Count ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReT.ReT_Count = value;
            }
        }

        public double ReS_Ds
        {
            get { return Position?.SupReS.ReS_Ds ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReS.ReS_Ds = value;
            }
        }

        public double ReS_Fyk
        {
            get { return Position?.SupReS.ReS_Fyk ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReS.ReS_Fyk = value;
            }
        }

        public int ReS_Shape
        {
            get { return Position?.SupReS.ReS_Shape ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReS.ReS_Shape = value;
            }
        }

        public int ReS_Bond
        {
            get { return Position?.SupReS.ReS_Bond ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReS.ReS_Bond = value;
            }
        }

        public int ReS_Count
        {
            get { return Position?.SupReS.ReS_Count ?? 0; }
            set
            {
                if (Position != null)
                    Position.SupReS.ReS_Count = value;
            }
        }

        /// <summary>The fire duration of the active load case.</summary>
        public FireDuration FireDuration
        {
            get { return Position?.Loads.ActiveLoad.Fireload.Duration ?? FireDuration.R30; }
            set
            {
                if (Position != null)
                    Position.Loads.ActiveLoad.Fireload.Duration = value;
            }
        }

        /// <summary>Fire from more than one side in the active load case.</summary>
        public bool Multiside
        {
            get { return Position?.Loads.ActiveLoad.Fireload.Multiside ?? false; }
            set
            {
                if (Position != null)
                    Position.Loads.ActiveLoad.Fireload.Multiside = value;
            }
        }

        /// <summary>The permitted maximum utilisation in percent.</summary>
        public double PermittedMaxUtilisation
        {
            get { return Position?.Results.PermittedMaxUtilisation ?? 0; }
            set
            {
                if (Position != null)
                    Position.Results.PermittedMaxUtilisation = value;
            }
        }

        /// <summary>
        /// The full report, with the detailed proofs, or the short one, for every report of a
        /// position and the merged report. The report shown is written anew.
        /// </summary>
        public bool FullReport
        {
            get { return SellaVia.Setting.GetValue("Report", nameof(ReportGenerator.bFull), true); }
            set
            {
                SellaVia.Setting.SetValue("Report", nameof(ReportGenerator.bFull), value);
                if (Report != string.Empty)
                    CalculationService.ShowResults();
            }
        }

        /// <summary>The page settings of the reports: the number of the first page, the prefix and
        /// suffix of the page numbers, and the mark on the pages of a failed design.</summary>
        public int PageStartNr
        {
            get { return SellaVia.Setting.GetValue("Report", nameof(ReportGenerator.PageStartNr), 1); }
            set { SellaVia.Setting.SetValue("Report", nameof(ReportGenerator.PageStartNr), value); }
        }

        public string PageNrPrefix
        {
            get { return SellaVia.Setting.GetValue("Report", nameof(ReportGenerator.PageNrPrefix), ""); }
            set { SellaVia.Setting.SetValue("Report", nameof(ReportGenerator.PageNrPrefix), value); }
        }

        public string PageNrSuffix
        {
            get { return SellaVia.Setting.GetValue("Report", nameof(ReportGenerator.PageNrSuffix), ""); }
            set { SellaVia.Setting.SetValue("Report", nameof(ReportGenerator.PageNrSuffix), value); }
        }

        public bool Showwatermaker
        {
            get { return SellaVia.Setting.GetValue("Report", nameof(ReportGenerator.Showwatermaker), false); }
            set { SellaVia.Setting.SetValue("Report", nameof(ReportGenerator.Showwatermaker), value); }
        }

        /// <summary>Another position, or a change of the values above, is shown.</summary>
        private void OnPositionInputChanged(object sender, PropertyChangedEventArgs e)
        {
            string name = e.PropertyName;
            if (name == "IModel" || name.StartsWith("Basement.") || name.StartsWith("SupRe") || name.StartsWith("Loads.") || name == "Results.PermittedMaxUtilisation")
                firePropertyChangedEvent(string.Empty);
        }

        #endregion
    }
}
