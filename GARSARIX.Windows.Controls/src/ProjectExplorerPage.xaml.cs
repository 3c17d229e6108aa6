/*
 * A page that hosts a ProjectExplorer built from the root StructureData of the application's
 * IDataElementService, created once when the page is constructed.
 */
using GARSARIX.Services;
using SellaVia.Data;
using SellaVia.Data.WPF;
using System.Windows.Controls;
using GARSARIX.Contracts;
using GARSARIX.Windows.Commands;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Interaction logic for ProjectExplorerPage.xaml
    /// </summary>
    public partial class ProjectExplorerPage : UserControl
    {
        ProjectExplorer m_projectExplorer = null;

        public ProjectExplorerPage()
        {
            InitializeComponent();
            TryCreateProjectExplorer();
        }

        /// <summary>
        /// Any explorer already in MainGrid is removed first, so a repeated call replaces it rather
        /// than adding a second one. If the service or its root is missing, no new explorer is
        /// added.
        /// </summary>
        void TryCreateProjectExplorer()
        {
            if (m_projectExplorer != null && this.MainGrid.Children.Contains(m_projectExplorer))
                this.MainGrid.Children.Remove(m_projectExplorer);

            IDataElementService dataElementService = ApplicationServices
                                                     .getService<IDataElementService>();

            if (dataElementService != null)
            {
                StructureData el = dataElementService.Root;
                if (el != null)
                {
                    m_projectExplorer = new ProjectExplorer(el);
                    this.MainGrid.Children.Add(m_projectExplorer);
                }
            }
            // The culture-change command is attached after creation; it is also set on an earlier
            // explorer still held in the field when no new one was built.
            if (m_projectExplorer != null)
                m_projectExplorer.LanguageChangeCommand = CommandProvider.cmdCultureChange;
        }
    }
}
