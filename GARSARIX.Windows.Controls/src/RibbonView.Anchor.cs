/*
 * UpdateAnchorTab sets the Anchor tab's texts from the resource classes; OnUpdate in the main
 * RibbonView file calls it, so it runs on load and after each language change. MultiDesign_Click
 * builds a small modal window in code with the view model's suggestions and an apply button, and
 * hands the chosen one to the view model's Choose only after the dialog returns true.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using GARSARIX.ViewModel;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// The Anchor tab of the ribbon, bound to its own view model: the anchor of the current position,
    /// its screw class, the layout, the plate and the multi design.
    /// </summary>
    public partial class RibbonView
    {
        private void UpdateAnchorTab()
        {
            AnchorTab.Header = MenuResource.TabNameAnchor;
            AnchorGroup.Header = GeneralResource.RSAnchor;
            AnchorTypeLabel.Text = GeneralResource.AnchorTyp;
            ThreadLabel.Text = GeneralResource.RSDimension;
            // The unit suffixes are appended outside the resources, so they read the same in every
            // language.
            LengthLabel.Text = GeneralResource.RSLength + " [mm]";
            ScrewClassLabel.Text = GeneralResource.ScrewStrengthClass;
            LayoutGroup.Header = MenuResource.GrpNameAnchorLayout;
            PlateGroup.Header = MenuResource.GrpNameAnchorPlate;
            NoLeverButton.Content = MenuResource.BtNameNoLever;
            LeverButton.Content = MenuResource.BtNameLever;
            LeverArmLabel.Text = MenuResource.Leverarm + " [mm]";
            FreeRotateButton.Content = MenuResource.FreeRoate;
            NoFreeRotateButton.Content = MenuResource.NoFreeRoate;
            MultiDesignButton.Content = MenuResource.BtNameMultiDesign;
        }

        /// <summary>
        /// Lists the anchors that the multi design finds suitable; the one chosen and applied becomes
        /// the position's anchor, with its screw class.
        /// </summary>
        private void MultiDesign_Click(object sender, RoutedEventArgs e)
        {
            // The cast holds only while the tab's data context is an AnchorViewModel. MultiDesign
            // is called once, when the window is built; the list does not refresh while it is
            // open.
            var model = (AnchorViewModel)AnchorTab.DataContext;
            var list = new ListView
            {
                ItemsSource = model.MultiDesign(),
                View = new GridView
                {
                    Columns =
                    {
                        new GridViewColumn { Header = GeneralResource.RSAnchor, DisplayMemberBinding = new Binding("Name") },
                        new GridViewColumn { Header = GeneralResource.ScrewStrengthClass, DisplayMemberBinding = new Binding("ScrewClass") },
                        new GridViewColumn { Header = GeneralResource.RSUtilisation, DisplayMemberBinding = new Binding("Utilisation") }
                    }
                }
            };
            var apply = new Button { Content = GeneralResource.Label_Apply, IsDefault = true };
            var panel = new DockPanel();
            // The apply button is added first and docked to the bottom; the list, as the last
            // child, fills the rest of the panel.
            DockPanel.SetDock(apply, Dock.Bottom);
            panel.Children.Add(apply);
            panel.Children.Add(list);
            var window = new Window { Title = MenuResource.BtNameMultiDesign, Content = panel, Width = 420, Height = 360, Owner = Window.GetWindow(this), WindowStartupLocation = WindowStartupLocation.CenterOwner };
            apply.Click += (s, a) =>
            {
                // Setting DialogResult closes the dialog. With nothing selected the click does
                // nothing, so a true result always comes with a selected item.
                if (list.SelectedItem != null)
                    window.DialogResult = true;
            };
            // Closing the window any other way gives false or null, and the anchor stays
            // unchanged.
            if (window.ShowDialog() == true)
                model.Choose((SuitableAnchor)list.SelectedItem);
        }
    }
}
