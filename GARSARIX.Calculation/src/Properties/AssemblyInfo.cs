using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("GARSARIX.Tests")]
