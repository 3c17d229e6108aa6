/*
 * Code-behind for a project input control; it only loads its XAML, and its behaviour comes from
 * InputControlBase typed to ProjectControlViewModel.
 */
using System.Windows;
using System.Windows.Controls;
using SellaVia.Data;
using GARSARIX.Contracts;
using GARSARIX.ViewModel;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Interaction logic for ProjectControl.xaml
    /// </summary>
    public partial class ProjectControl
         : InputControlBase<ProjectControlViewModel>
    {
        public ProjectControl()
        {
            InitializeComponent();
        }
    }
}
