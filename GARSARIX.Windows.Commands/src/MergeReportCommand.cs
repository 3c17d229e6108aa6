using System;
using System.Windows.Input;
using GARSARIX.Contracts;

namespace GARSARIX.Windows.Commands
{
    /// <summary>
    /// Shows the report over several positions through the merged report service; a parameter of
    /// false shows it without preview.
    /// </summary>
    public class MergeReportCommand : ICommand
    {
        private readonly IMergedReportService mergedReportService;

        public MergeReportCommand(IMergedReportService mergedReportService)
        {
            this.mergedReportService = mergedReportService;
        }

        public event EventHandler CanExecuteChanged
        {
            add { }
            remove { }
        }

        public bool CanExecute(object parameter)
        {
            return mergedReportService != null;
        }

        public void Execute(object parameter)
        {
            mergedReportService.Show(!(parameter is bool) || (bool)parameter);
        }
    }
}
