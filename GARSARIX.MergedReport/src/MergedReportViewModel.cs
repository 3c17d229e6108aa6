using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Automation;
using GARSARIX.Contracts;
using GARSARIX.Services;
using GARSARIX.ViewModel;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.MergedReport
{
    /// <summary>
    /// The merged report's windows: the project's positions to choose from, and the progress of
    /// the report (a value from 0 to 100 and the position being reported).
    /// </summary>
    public class MergedReportViewModel : ViewModelBase
    {
        private int progressValue;
        private string progressPosNr = string.Empty;

        public int ProgressValue
        {
            get { return progressValue; }
            set
            {
                progressValue = value;
                firePropertyChangedEvent("ProgressValue");
            }
        }

        public string ProgressPosNr
        {
            get { return progressPosNr; }
            set
            {
                progressPosNr = value;
                firePropertyChangedEvent("ProgressPosNr");
            }
        }

        /// <summary>The width of the choosing window, wider with the Plus version.</summary>
        public double PlusWidth
        {
            get
            {
                IPlusService plusService = ApplicationServices.getService<IPlusService>();
                return plusService != null && plusService.Enabled ? 450 : 350;
            }
        }

        public string ProjectLabel
        {
            get { return GeneralResource.Project; }
        }

        public List<ReportPos> PostionsToUse { get; private set; } = new List<ReportPos>();

        /// <summary>Lists the project's positions; those whose input is valid and that hold results are checked.</summary>
        public void GetPosToUse()
        {
            IDataElementService dataElementService = ApplicationServices.getService<IDataElementService>();
            if (dataElementService != null)
                PostionsToUse = dataElementService.Root.Elements.OfType<IPosition>().Select(position => new ReportPos(position)).ToList();
        }
    }

    /// <summary>A position in the check tree of the merged report.</summary>
    public class ReportPos : INotifyPropertyChanged
    {
        private ToggleState checkState;

        public ReportPos(IPosition position)
        {
            Position = position;
            checkState = ValidInput ? ToggleState.On : ToggleState.Off;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public IPosition Position { get; private set; }

        public string Name
        {
            get { return Position.Name; }
        }

        /// <summary>Valid input and the results of its calculation: only such a position can be reported.</summary>
        public bool ValidInput
        {
            get { return Position.Results.IsInputValid && Position.Results.RSNedList.Count > 0; }
        }

        public ToggleState CheckState
        {
            get { return checkState; }
            set
            {
                checkState = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("CheckState"));
            }
        }
    }
}
