namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The status bar at the foot of the client page.
    /// </summary>
    public class StatusBarViewModel : ViewModelBase
    {
    }
}
