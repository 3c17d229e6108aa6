/*
 * Holds the application's shared command objects in one static class so views can use the same
 * instances. Four are command objects built in the static constructor, one fed a merged-report
 * service. The other nine are routed commands, which carry no logic and run only where a command
 * binding handles them.
 */
using System.Windows.Input;
using SellaVia.WPF.Controlls;
using GARSARIX.Contracts;
using GARSARIX.Services;

namespace GARSARIX.Windows.Commands
{
    public static class CommandProvider
    {
        public static readonly ILanguageChangeCommand cmdCultureChange;

        public static readonly ICommand cmdCalculation;

        public static readonly ICommand cmdApply;

        public static readonly ICommand cmdMergedReport;

        /// <summary>
        /// Arguments are display text, command name and owner type, and every routed command here
        /// uses this class as its owner.
        /// </summary>
        public static readonly RoutedUICommand cmdResetLayout = new RoutedUICommand("Reset Window Layout", "cmdResetLayout", typeof(CommandProvider));

        /// <summary>Show the panes of the project explorer and of the project; the client page binds them.</summary>
        public static readonly RoutedUICommand cmdShowProjectExplorer = new RoutedUICommand("Project Explorer", "cmdShowProjectExplorer", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdShowProject = new RoutedUICommand("Project", "cmdShowProject", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdContacts = new RoutedUICommand("Contacts", "cmdContacts", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdDalnonoHome = new RoutedUICommand("DALNONO-Home", "cmdDalnonoHome", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdTenderText = new RoutedUICommand("Tender Text", "cmdTenderText", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdTFIXXApproval = new RoutedUICommand("T-FIXX Approval", "cmdTFIXXApproval", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdBAApproval = new RoutedUICommand("BA Approval", "cmdBAApproval", typeof(CommandProvider));

        public static readonly RoutedUICommand cmdRegistration = new RoutedUICommand("Registration", "cmdRegistration", typeof(CommandProvider));

        /// <summary>
        /// All fields are set before any member is first read.
        /// </summary>
        static CommandProvider()
        {
            cmdCultureChange = new LanguageChangeCommand();
            cmdCalculation = new CalculationCommand();
            cmdApply = new PositionApplyCommand();
            // The service is looked up once, at first use of the class, and this instance keeps it
            // for the whole run.
            cmdMergedReport = new MergeReportCommand(ApplicationServices.getService<IMergedReportService>());
        }
    }
}
