// Stand-in for the maker's SellaVia library (not available): opening and saving the program's
// project file through the file dialogs, with the question about unsaved changes.
using System.IO;
using System.Windows.Forms;

namespace SellaVia
{
    /// <summary>The program's side of LoadSave: it tells whether its data changed and reads or writes the file LoadSave names.</summary>
    public interface ILoadSave
    {
        bool DataChanged();

        bool LoadFile();

        bool SaveFile();
    }

    /// <summary>
    /// Asks for the file to open or save, then calls the program back to do it. The folder last
    /// used is kept in the settings under the given section ("LoadSave" when none is given).
    /// </summary>
    public class LoadSave
    {
        private readonly ILoadSave host;
        private readonly string section;
        private string folder;

        public LoadSave(ILoadSave host, string settingsSection)
        {
            this.host = host;
            section = settingsSection ?? "LoadSave";
            folder = Setting.GetValue(section, "Folder", "");
        }

        /// <summary>The file types of the dialogs, as in "Name (*.ext)|*.ext".</summary>
        public string Filter { get; set; } = "";

        /// <summary>The current file; empty while the data has no file.</summary>
        public string FileName { get; set; } = "";

        /// <summary>
        /// Whether the current data may be replaced: when it changed, the user is asked to save it
        /// first; Yes saves it (true when saved), No discards it, Cancel keeps it (false).
        /// </summary>
        public bool SecurityQuestion()
        {
            if (!host.DataChanged())
                return true;
            switch (MessageBox.Show("The data has been changed. Save the changes?", "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
            {
                case DialogResult.Yes:
                    return Save();
                case DialogResult.No:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>Asks for a file and has the program load it; a file that fails to load leaves the previous name.</summary>
        public bool Load()
        {
            if (!SecurityQuestion())
                return false;
            using (var dialog = new OpenFileDialog { Filter = Filter, InitialDirectory = folder })
            {
                if (dialog.ShowDialog() != DialogResult.OK)
                    return false;
                return Use(dialog.FileName, host.LoadFile);
            }
        }

        /// <summary>Has the program save to the current file, asking for one if there is none.</summary>
        public bool Save()
        {
            return FileName.Length == 0 ? SaveAs() : host.SaveFile();
        }

        /// <summary>Asks for a file and has the program save to it.</summary>
        public bool SaveAs()
        {
            using (var dialog = new SaveFileDialog { Filter = Filter, InitialDirectory = folder, FileName = Path.GetFileName(FileName) })
            {
                if (dialog.ShowDialog() != DialogResult.OK)
                    return false;
                return Use(dialog.FileName, host.SaveFile);
            }
        }

        /// <summary>Keeps the folder last used in the settings.</summary>
        public void SaveSettings()
        {
            Setting.SetValue(section, "Folder", folder);
        }

        private bool Use(string fileName, System.Func<bool> work)
        {
            string previous = FileName;
            FileName = fileName;
            if (!work())
            {
                FileName = previous;
                return false;
            }
            folder = Path.GetDirectoryName(fileName);
            return true;
        }
    }
}
