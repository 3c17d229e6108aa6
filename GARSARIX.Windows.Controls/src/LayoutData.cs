using System;
using System.IO;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// The docking layout of the client page, as the XML the docking writes. It is read from the
    /// user's application data folder when made, and written there by SaveLayoutToFile; without a
    /// saved layout Xmllayout is empty.
    /// </summary>
    public class LayoutData
    {
        private static readonly string fileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GARSARIX", "Layout.xml");

        public LayoutData()
        {
            Xmllayout = File.Exists(fileName) ? File.ReadAllText(fileName) : "";
        }

        public string Xmllayout { get; set; }

        public void SaveLayoutToFile()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            File.WriteAllText(fileName, Xmllayout);
        }
    }
}
