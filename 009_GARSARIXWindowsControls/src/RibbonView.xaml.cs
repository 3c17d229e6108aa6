using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GARSARIX.ViewModel;
using GARSARIX.ViewModel.Resources;
using GARSARIX.Windows.Commands;
using SellaVia.Globalization;
using Telerik.Windows.Controls;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// The main window's menu: project file, position, report output, view and help. The file and
    /// help items are routed commands that the main window binds; the report items put out the
    /// current position's report through the result view model. Its texts follow the language.
    /// </summary>
    public partial class RibbonView : InputControlBase<ResultViewModel>
    {
        public RibbonView()
        {
            InitializeComponent();
            int selected;
            foreach (CultureInfoDisplayItem language in new LanguageCollector().GetLanguages(LanguageCollector.LanguageNameDisplay.CultureInfoNativeName, out selected))
                LanguageMenu.Items.Add(new MenuItem { Header = language.DisplayName, Command = CommandProvider.cmdCultureChange, CommandParameter = language.CultureInfo });
        }

        protected override void OnUpdate(object sender, EventArgs e)
        {
            FileMenu.Header = MenuResource.FileMenuFile;
            NewItem.Header = MenuResource.FileMenuNew;
            OpenItem.Header = MenuResource.FileMenuOpen;
            SaveItem.Header = MenuResource.FileMenuSave;
            SaveAsItem.Header = MenuResource.FileMenuSaveAs;
            PositionMenu.Header = MenuResource.GrpNamePos;
            ApplyItem.Header = MenuResource.ToolTipApply;
            CalculateItem.Header = MenuResource.ToolTipCalculate;
            ResultMenu.Header = MenuResource.TabNameResult;
            PreviewItem.Header = MenuResource.FileMenuPreview;
            PrintItem.Header = MenuResource.FileMenuPrint;
            PdfItem.Header = MenuResource.BtNamePDFOutput;
            XpsItem.Header = MenuResource.BtNameXPSOutput;
            MergedReportItem.Header = MenuResource.MultiPosReport;
            ViewMenu.Header = MenuResource.ViewMenuView;
            LanguageMenu.Header = MenuResource.ViewMenuLanguage;
            ResetLayoutItem.Header = MenuResource.ViewMenuReset;
            HelpMenu.Header = MenuResource.Help;
            RegistrationItem.Header = MenuResource.ToolsMenuRegistration;
            ContactsItem.Header = MenuResource.HelpMenuContacts;
            HomeItem.Header = MenuResource.MoreDalnono;
            TenderTextItem.Header = MenuResource.TenderText;
            ApprovalsMenu.Header = MenuResource.Approvals;
            TFIXXItem.Header = MenuResource.ApprovalsDesc_TFIXX;
            BAItem.Header = MenuResource.ApprovalsDesc_BA;
            UpdateAnchorMenu();
        }

        /// <summary>Applies the pending input of the current position and tells what it finds.</summary>
        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            ((PositionApplyCommand)CommandProvider.cmdApply).SetSilence(false);
            CommandProvider.cmdApply.Execute(ViewModel.Position);
        }

        private void Preview_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.Preview();
        }

        private void Print_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.Print();
        }

        private void Pdf_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.PdfOutput();
        }

        private void Xps_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.XpsOutput();
        }

        /// <summary>The client page binds the command, and it is beside the menu, not above it: it is the command's target.</summary>
        private void ResetLayout_Click(object sender, RoutedEventArgs e)
        {
            CommandProvider.cmdResetLayout.Execute(null, Window.GetWindow(this).ChildrenOfType<ClientPage>().FirstOrDefault());
        }
    }
}
