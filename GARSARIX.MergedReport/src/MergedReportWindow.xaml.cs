/*
 * Lets the user choose which positions go into a merged report, its first page number and its
 * output format. The window builds one ProjectToReport node whose children are the view model's
 * positions and shows it expanded in a tree. After the dialog closes, the caller can read the
 * checked positions and the start page. Each output button stores the chosen format under the
 * Report settings and sets DialogResult to true, while Cancel closes without setting it.
 * ProjectToReport keeps the parent check box and its children in step, using a flag to stop the
 * two directions from feeding back into each other.
 */
using SellaVia;
using SellaVia.Log;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Drawing.Drawing2D;
using System.Collections.ObjectModel;
using GARSARIX.ViewModel;
using GARSARIX.Contracts;
using GARSARIX.Services;
using System.Drawing.Printing;
using Telerik.Windows.Controls;
using SellaVia.Common.Extensions;

namespace GARSARIX.MergedReport
{
    /// <summary>
    /// Interaction logic for MergedReport.xaml
    /// </summary>
    public partial class MergedReportWindow : Window
    {
        /// <summary>
        /// Holds exactly one project; every handler and property here reads index 0.
        /// </summary>
        private List<ProjectToReport> projects = new List<ProjectToReport>();


        private MergedReportViewModel mrViewModel = new MergedReportViewModel();

        public MergedReportWindow()
        {
            InitializeComponent();

            this.DataContext = this.mrViewModel;
            this.Width = mrViewModel.PlusWidth;
            this.projects.Add(new ProjectToReport());
            this.projects[0].ProjectName = this.mrViewModel.ProjectLabel;


            // GetPosToUse is called before the view model's PostionsToUse is read into the
            // project.
            this.mrViewModel.GetPosToUse();
            this.projects[0].PostionsToUse = this.mrViewModel.PostionsToUse;

            this.PosTreeView.ItemsSource = this.projects;


            this.PosTreeView.ExpandAll();


        }

        /// <summary>
        /// The checked positions, in the order the tree shows them.
        /// </summary>
        public IEnumerable<ReportPos> PositionsToReport
        {
            // Evaluated lazily, so it reflects the check states at the moment it is enumerated.
            get { return this.projects[0].PostionsToUse.Where(reportPos => reportPos.CheckState == System.Windows.Automation.ToggleState.On); }
        }

        /// <summary>The number of the merged report's first page; 1 when the spinner holds none.</summary>
        public int PageStartNr
        {
            get { return (int)(this.starNrSpinner.Value ?? 1); }
        }

        private void PDFReport_Click(object sender, RoutedEventArgs e)
        {
            // The format travels through the Report settings, not through a property of this
            // window.
            Setting.SetValue("Report", "ExportFormat", "Pdf");
            DialogResult = true;

            this.Close();

        }

        private void XPSReport_Click(object sender, RoutedEventArgs e)
        {
            Setting.SetValue("Report", "ExportFormat", "XPS");
            DialogResult = true;

            this.Close();
        }

        private void PrintButton_Click(object sender, RoutedEventArgs e)
        {
            Setting.SetValue("Report", "ExportFormat", "Preview");
            DialogResult = true;

            this.Close();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            // Closing without setting DialogResult makes ShowDialog return false to the caller.
            this.Close();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The first page number starts from the page settings' (File > Page settings).
            this.starNrSpinner.Value = Setting.GetValue("Report", nameof(ReportGenerator.PageStartNr), 1);

            // Selects the single project node so the tree opens on it.
            this.PosTreeView.SelectedItem = (this.PosTreeView.ItemsSource as List<ProjectToReport>)[0];
        }

	    private void CheckSort_Checked(object sender, RoutedEventArgs e)
	    {

		    // Sorts a copy by comparing StringNum values built from each name, leaving the view
		    // model's order intact so unchecking the sort box can restore it.
		    var sortedItems = new List<ReportPos>(this.mrViewModel.PostionsToUse);
		    sortedItems.Sort((a, b) => new StringNum(a.Name).CompareTo(new StringNum(b.Name)));
		    this.projects[0].PostionsToUse = sortedItems;

		    // A fresh list is assigned as ItemsSource, so the tree reloads the project with its
		    // replaced children, and it is then expanded again.
		    this.PosTreeView.ItemsSource = new List<ProjectToReport>(this.projects);
		    this.PosTreeView.ExpandAll();
	    }

	    private void CheckSort_Unchecked(object sender, RoutedEventArgs e)
	    {
		    // Restores the view model's original order in a new collection.
		    this.projects[0].PostionsToUse = new ObservableCollection<ReportPos>(this.mrViewModel.PostionsToUse);
		    this.PosTreeView.ItemsSource = new List<ProjectToReport>(this.projects);
		    this.PosTreeView.ExpandAll();
	    }

	    private void PosTreeView_Unchecked(object sender, Telerik.Windows.RadRoutedEventArgs e)
	    {


		    var radTvItem = e.OriginalSource as RadTreeViewItem;
		    if (radTvItem.IsNotNull())
		    {
			    // Only leaf items (positions) trigger a recount; toggling the project node itself
			    // goes through its CheckState setter.
			    if (radTvItem.HasItems == false)
			    {
				    this.projects[0].DetermineCheckState();
			    }
		    }
        }

	    private void PosTreeView_Checked(object sender, Telerik.Windows.RadRoutedEventArgs e)
	    {

		    var radTvItem = e.OriginalSource as RadTreeViewItem;
		    if (radTvItem.IsNotNull())
		    {
			    if (radTvItem.HasItems == false)
			    {
				    this.projects[0].DetermineCheckState();
			   }
		   }
        }
	}

    /// <summary>
    /// A tree node for one project whose check box mirrors the states of its positions.
    /// </summary>
    public class ProjectToReport : ViewModelBase
    {
        private bool _isChecked = true;
        public string ProjectName { get; set; }
        public IEnumerable<ReportPos> PostionsToUse { get; set; }
        /// <summary>
        /// Set while UpdateCheckState runs. The CheckState setter and DetermineCheckState both
        /// return early while it is set, so child updates made during that time cannot re-enter
        /// them.
        /// </summary>
        bool reentrancyCheck = false;


        #region CheckState

        /// <summary>
        /// Gets or sets the check state of the project. Setting it applies
        /// the state to all positions with valid input.
        /// </summary>
        public System.Windows.Automation.ToggleState CheckState
        {
            get
            {
                return _isChecked ? System.Windows.Automation.ToggleState.On : System.Windows.Automation.ToggleState.Off;
            }
            set
            {
                var currentState = (_isChecked ? System.Windows.Automation.ToggleState.On : System.Windows.Automation.ToggleState.Off);
                if (currentState != value)
                {
                    if (reentrancyCheck)
                    {
                        return;
                    }

                    reentrancyCheck = true;
                    _isChecked = (value == System.Windows.Automation.ToggleState.On ? true : false);
                    UpdateCheckState();
                    this.OnPropertyChanged("CheckState");
                    reentrancyCheck = false;
                }
            }
        }


        /// <summary>
        /// Positions without valid input are forced off, so checking the project never includes
        /// them. For example, checking a project with three positions, one of them invalid, leaves
        /// two checked.
        /// </summary>
        private void UpdateCheckState()
        {
            foreach(ReportPos rp in this.PostionsToUse)
            {
                if(rp.ValidInput)
                {
                    rp.CheckState = this.CheckState;
                }
                else
                {
                    rp.CheckState = System.Windows.Automation.ToggleState.Off;
                }
            }
        }

        public void DetermineCheckState()
        {
            if (reentrancyCheck)
            {
                return;
            }

            // The project counts as checked when at least one position is on, so a partial
            // selection shows it checked. The field is set directly rather than through the
            // setter, so the children are not rewritten.
            if (this.PostionsToUse.Count(x => x.CheckState == System.Windows.Automation.ToggleState.On) == 0)
            {
                this._isChecked = false;
            }
            else
            {
                this._isChecked = true;
            }

            this.OnPropertyChanged("CheckState");
        }

        #endregion CheckState

    }

}
