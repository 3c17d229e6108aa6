/*
 * Hosts the main ribbon window. It builds its view model around itself, makes that the data
 * context and applies the Telerik theme. On closing it saves the client page layout before handing
 * the close to the view model. Once the window has closed it deletes the temporary project folder,
 * and after the first render it zooms the 3D graphic.
 */
using GARSARIX.Windows.Commands;
using SellaVia.Log;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media.Media3D;
using Telerik.Windows.Controls;

namespace GARSARIX.Windows
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : RadRibbonWindow
    {
        static MainWindow()
        {
            // Set in the static constructor, so it is already in place before any instance of the
            // window is created.
            RadRibbonWindow.IsWindowsThemeEnabled = false;
        }

        private MainWindowViewModel viewModel = null;
        public MainWindow()
        {
            viewModel = new MainWindowViewModel(this);
            DataContext = viewModel;

            // The theme is set before InitializeComponent, so it is already in place when the
            // controls declared in XAML are built.
            Telerik.Windows.Controls.StyleManager.ApplicationTheme = new Windows8Theme();
            InitializeComponent();

        }
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            ClientPage.SavelayoutToFile();
            viewModel.Window_Closing(sender, e);
        }

        private void RadRibbonWindow_Closed(object sender, EventArgs e)
        {
            try
            {
                // The whole folder tree is removed. Any failure, such as a file still in use, is
                // swallowed so the close goes on.
                string path = Path.GetTempPath();
                path += "\\GARSARIXProject";
                if (Directory.Exists(path))
                {
                    Directory.Delete(path, true);
                }
            }
            catch (Exception)
            {
                // ignored
            }
        }

        protected override void OnContentRendered(EventArgs e)
        {
            ClientPage.ZoomGraphic3d();
            base.OnContentRendered(e);
        }

        private void RadRibbonWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Searches the window's visual children for the image named PART_Icon and pins it to
            // 16 by 16 pixels.
            var foundElement =
            this.ChildrenOfType<System.Windows.Controls.Image>().FirstOrDefault(x => x.Name == "PART_Icon");
            if (foundElement != null)
            {
                foundElement.Width = 16;
                foundElement.Height = 16;
            }
        }
    }


}
