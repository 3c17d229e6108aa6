// Stand-in for WPF's UIAutomationTypes at run time under Mono, which has none: the merged report's
// positions keep their check state in a field of this type, so the type must load for the positions
// to be listed. Builds compile against the real reference assemblies.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows.Automation
{
    /// <summary>The state of a check box.</summary>
    public enum ToggleState
    {
        Off,
        On,
        Indeterminate
    }
}
