using System.Collections.Generic;
using GARSARIX.MergedReport;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The merged report's rules that need no WPF.
    /// </summary>
    public class MergedReportTests
    {
        [Fact]
        public void SortedPositionsComeInNaturalOrder()
        {
            var names = new List<string> { "Pos 10", "pos 2", "Pos 1a", "Pos 01", "A" };
            names.Sort((a, b) => new StringNum(a).CompareTo(new StringNum(b)));
            Assert.Equal(new[] { "A", "Pos 01", "Pos 1a", "pos 2", "Pos 10" }, names);
        }
    }
}
