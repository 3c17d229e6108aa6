// Stand-in for WPF's PresentationFramework at run time under Mono, which has none: the calculation
// cores ask Application.Current for a dispatcher to pump while they wait; outside a WPF program
// there is no application, so Current is null. Builds compile against the real reference assemblies.
using System.Reflection;
using System.Windows.Threading;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    /// <summary>The WPF application; none runs here.</summary>
    public class Application : DispatcherObject
    {
        public static Application Current
        {
            get { return null; }
        }
    }
}
