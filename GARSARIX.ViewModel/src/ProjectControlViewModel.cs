using System.ComponentModel;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The project pane: the common data of the current position (design code, count, remark),
    /// bound through Position, which is told anew with each new position.
    /// </summary>
    public class ProjectControlViewModel : ViewModelBase
    {
        public ProjectControlViewModel()
        {
            PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == "IModel")
                    firePropertyChangedEvent("Position");
            };
        }
    }
}
