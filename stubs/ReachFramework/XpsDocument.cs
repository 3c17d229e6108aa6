// Stand-in for WPF's ReachFramework at run time under Mono, which has none: the report generator
// keeps the XPS document it writes in a field of this type, so the type must load for the report
// to be written as text; writing XPS itself needs WPF. Builds compile against the real reference
// assemblies.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows.Xps.Packaging
{
    /// <summary>An XPS package; none is written here.</summary>
    public class XpsDocument
    {
    }
}
