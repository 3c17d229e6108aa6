/*
 * Code-behind of the ribbon, shared with its Anchor tab part. The base constructor gives it a
 * ResultViewModel as its data context and hooks OnUpdate to Loaded and to the language command's
 * CanExecuteChanged. OnUpdate assigns every header, label and tooltip from the resource classes,
 * then calls UpdateInputTexts and UpdateAnchorTab, so all three run together on load and after
 * each language change. The click handlers keep no state: they pass the current position to the
 * apply command, call the view model's output methods, or execute a routed command on the client
 * page.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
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
    /// current position's report through the result view model. Below it, tabs of the selected
    /// position's inputs and the report choices, bound to the result view model, which writes them
    /// to the position. Its texts follow the language.
    /// </summary>
    public partial class RibbonView : InputControlBase<ResultViewModel>
    {
        /// <summary>
        /// The base constructor runs before this body, so the view model and data context are
        /// already set when InitializeComponent loads the XAML. The language list is built only
        /// here, not in OnUpdate, so a language change does not add its items again.
        /// </summary>
        public RibbonView()
        {
            InitializeComponent();
            int selected;
            // Each item sends its CultureInfo to cmdCultureChange; the change then reaches this
            // control through the base class's handler on that command's CanExecuteChanged, which
            // runs OnUpdate.
            foreach (CultureInfoDisplayItem language in new LanguageCollector().GetLanguages(LanguageCollector.LanguageNameDisplay.CultureInfoNativeName, out selected))
                LanguageMenu.Items.Add(new MenuItem { Header = language.DisplayName, Command = CommandProvider.cmdCultureChange, CommandParameter = language.CultureInfo });
        }

        /// <summary>
        /// Texts are assigned rather than bound, so each call reads every resource again; a later
        /// Loaded or another language change only reassigns them. A new element on the tabs needs
        /// its text set in UpdateInputTexts or UpdateAnchorTab, or it keeps its earlier text when
        /// the language changes.
        /// </summary>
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
            UpdateInputTexts();
            UpdateAnchorTab();
        }

        /// <summary>Applies the pending input of the current position and tells what it finds.</summary>
        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            ((PositionApplyCommand)CommandProvider.cmdApply).SetSilence(false);
            // SetSilence(false) comes first because the command keeps its silence as last set, and
            // another caller may have silenced it. The cast holds only while cmdApply is a
            // PositionApplyCommand; a null Position is ignored by Execute.
            CommandProvider.cmdApply.Execute(ViewModel.Position);
        }

        /// <summary>
        /// Preview, Print, Pdf and Xps forward to the view model with no check made here.
        /// </summary>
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
            // GetWindow returns null when the ribbon is not in a window, and this line then
            // throws. Without a ClientPage in the window, the target is null and the routed
            // command starts its search at the element with keyboard focus.
            CommandProvider.cmdResetLayout.Execute(null, Window.GetWindow(this).ChildrenOfType<ClientPage>().FirstOrDefault());
        }

        #region The position's inputs, the design and the report choices: texts, and the panes of the view menu

        /// <summary>
        /// Runs only from OnUpdate, after the menu texts. Units such as [mm], [%] and [N/mm²] are
        /// appended outside the resources, so they stay the same in every language.
        /// </summary>
        private void UpdateInputTexts()
        {
            PageSettingsMenu.Header = MenuResource.FileMenuPageSettings;
            PageNrStartWithLabel.Text = MenuResource.PageNrStartWith;
            PageNrPrefixLabel.Text = MenuResource.PageNrPrefix;
            PageNrSuffixLabel.Text = MenuResource.PageNrSuffix;
            ShowFailedWatermakerItem.Header = MenuResource.ShowFailedWatermaker;
            ProjectExplorerItem.Header = MenuResource.ViewMenuProjectExplorer;
            ProjectItem.Header = MenuResource.ViewMenuProject;
            HomeTab.Header = MenuResource.TabNameHome;
            DesignGroup.Header = MenuResource.GrpNameDesign;
            PermittedMaxUtilisationLabel.Text = MenuResource.PermittedMaxUtilisation + " [%]";
            ResultsGroup.Header = MenuResource.GrpNameResults;
            ShortReportButton.Content = MenuResource.BtNameShortReport;
            LongReportButton.Content = MenuResource.BtNameLongReport;
            LongReportButton.ToolTip = MenuResource.ToolTipShowLongReport;
            BaseTab.Header = MenuResource.TabNameBase;
            ConcreteGroup.Header = MenuResource.GrpNameConcrete;
            ConcreteBox.ToolTip = MenuResource.ToolTipConcrete;
            CrackedPanel.ToolTip = MenuResource.ToolTipCracked;
            CrackedButton.Content = MenuResource.CrackedConcrete;
            UncrackedButton.Content = MenuResource.UncrackedConcrete;
            ThicknessLabel.Text = MenuResource.Thickness + " [mm]";
            ConcreteCoverLabel.Text = MenuResource.ConcreteCover + " [mm]";
            ReinforcementGroup.Header = MenuResource.GrpNameReinforcement;
            ReinforcementGroup.ToolTip = MenuResource.ToolTipInforcement;
            DenseButton.Content = MenuResource.DenseReinforcement;
            WideButton.Content = MenuResource.WideReinforcement;
            SplittingBox.Content = MenuResource.SpiltReinforcement;
            EdgesGroup.Header = MenuResource.GrpNameEdges;
            EdgesGroup.ToolTip = MenuResource.ToolTipEdgeInforcement;
            NoEdgeButton.Content = MenuResource.NoEdgeReinforcement;
            StraightEdgeButton.Content = MenuResource.StraightEdgeReinforcement;
            StirrupsEdgeButton.Content = MenuResource.StraightEdgeReinforcementAndStirrups;
            SupReGroup.Header = MenuResource.GrpNameSupReinforcement;
            SupReNoButton.Content = MenuResource.BtNameSupReNo;
            SupReTButton.Content = MenuResource.BtNameSupReT;
            // Chained assignments give a button and its panel, or the matching T and S controls,
            // one shared text. The T group's leg choices and the S group's stirrup choices are set
            // separately below.
            SupReTButton.ToolTip = SupReTPanel.ToolTip = MenuResource.SupReTipTitleT;
            SupReSButton.Content = MenuResource.BtNameSupReS;
            SupReSButton.ToolTip = SupReSPanel.ToolTip = MenuResource.SupReTipTitleS;
            SupReTDsLabel.Text = SupReSDsLabel.Text = GeneralResource.RSSupReTDs + " [mm]";
            SupReTFykLabel.Text = SupReSFykLabel.Text = GeneralResource.RSSupReTFyk + " [N/mm²]";
            SupReTHookedButton.Content = SupReSHookedButton.Content = MenuResource.SupReHooked;
            SupReTStraightButton.Content = SupReSStraightButton.Content = MenuResource.SupReStraight;
            SupReTBondLabel.Text = SupReSBondLabel.Text = MenuResource.SupReBondCondition;
            SupReTBond1Button.Content = SupReSBond1Button.Content = MenuResource.SupReBond1;
            SupReTBond2Button.Content = SupReSBond2Button.Content = MenuResource.SupReBond2;
            SupReTLeg1Button.Content = MenuResource.SupReLeg1;
            SupReTLeg2Button.Content = MenuResource.SupReLeg2;
            SupReSStirrup1Button.Content = MenuResource.SupReStirrup1;
            SupReSStirrup2Button.Content = MenuResource.SupReStirrup2;
            LoadTab.Header = MenuResource.TabNameLoad;
            FireGroup.Header = MenuResource.GrpNameFire;
            FireDurationLabel.Text = MenuResource.FireDuration_label;
            FiR30Button.Content = MenuResource.FiR30;
            FiR60Button.Content = MenuResource.FiR60;
            FiR90Button.Content = MenuResource.FiR90;
            FiR120Button.Content = MenuResource.FiR120;
            OneSideButton.Content = MenuResource.OneSide;
            MoreThanOneSideButton.Content = MenuResource.MoreThanOneSide;
        }

        /// <summary>Shows the pane of the item's command (its Tag) through the client page, as ResetLayout_Click does.</summary>
        private void ShowPane_Click(object sender, RoutedEventArgs e)
        {
            ((RoutedCommand)((FrameworkElement)sender).Tag).Execute(null, Window.GetWindow(this).ChildrenOfType<ClientPage>().FirstOrDefault());
        }

        #endregion
    }
}
