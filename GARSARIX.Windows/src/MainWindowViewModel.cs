/*
 * Handles the main window's file, help and registration commands and implements the ILoadSave
 * members that report the data's changed flag and load or save the data root under LoadSave's
 * FileName. New and load follow one pattern: the view controller is disabled and its model
 * detached while the data root is replaced, then the model is restored, the controller re-enabled
 * and the views refreshed. Save, Save As and window closing first run the apply command silently
 * on the current Position, so pending edits reach the data before it is written or the
 * unsaved-changes question is asked. The window title is rebuilt from FileName in the constructor,
 * after a new project and after each successful load or save.
 */
using GARSARIX.Services;
using System;
using System.ComponentModel;
using System.IO;
using System.Diagnostics;
using GARSARIX.ViewModel;
using System.Windows.Input;
using System.Reflection;
using GARSARIX.Contracts;
using SellaVia;
using SellaVia.Common;
using Telerik.Windows.Controls;
using System.Windows;
using System.Threading;
using System.Globalization;
using IViewController = GARSARIX.Contracts.IViewController;

namespace GARSARIX.Windows
{
	/// <summary>
	/// Main window view model. It binds the application and GARSARIX commands to the window in its
	/// constructor and passes itself to LoadSave as the ILoadSave host.
	/// </summary>
	class MainWindowViewModel : GARSARIX.ViewModel.ViewModelBase, ICommand, ILoadSave
    {
		/// <summary>
		/// Its FileName is the path LoadFile and SaveFile use and TitleText shows.
		/// </summary>
		LoadSave m_loadSave=null;
        /// <summary>
        /// Kept to set the title and the wait cursor and to own the registration dialog.
        /// </summary>
        Window window = null;
		public MainWindowViewModel(RadRibbonWindow window)
		{
            this.window = window;
			// Created before SetWindowText runs at the end of the constructor, since TitleText
			// reads its FileName.
			m_loadSave = new LoadSave(this,null);
			m_loadSave.Filter = "GARSARIX (*.dmu)|*.dmu";

            // Each binding on the window handles its command when it is raised from an element
            // inside the window; only New has its own CanExecute handler.
            CommandBinding cbNew = new CommandBinding(
               ApplicationCommands.New,
               NewCmd_Executed, NewCmd_CanExecute);
            window.CommandBindings.Add(cbNew);

            CommandBinding cbOpen = new CommandBinding(
                ApplicationCommands.Open,
                OpenCmd_Executed);
            window.CommandBindings.Add(cbOpen);

            CommandBinding cbSave = new CommandBinding(
                ApplicationCommands.Save,
                SaveCmd_Executed);
            window.CommandBindings.Add(cbSave);

            CommandBinding cbSaveAs = new CommandBinding(
                ApplicationCommands.SaveAs,
                SaveAsCmd_Executed);
            window.CommandBindings.Add(cbSaveAs);

            CommandBinding cbContacts = new CommandBinding(
                Commands.CommandProvider.cmdContacts,
                Contacts_Executed);
            window.CommandBindings.Add(cbContacts);

            CommandBinding cbHomepage = new CommandBinding(
                Commands.CommandProvider.cmdDalnonoHome,
                DalnonoHome_Executed);
            window.CommandBindings.Add(cbHomepage);

            CommandBinding cbTenderText = new CommandBinding(
                Commands.CommandProvider.cmdTenderText,
                TenderText_Executed);
            window.CommandBindings.Add(cbTenderText);

            CommandBinding cbTFIXXOpen = new CommandBinding(
               Commands.CommandProvider.cmdTFIXXApproval,
               ApprovalTFIXX_Executed);
            window.CommandBindings.Add(cbTFIXXOpen);

            CommandBinding cbBAOpen = new CommandBinding(
               Commands.CommandProvider.cmdBAApproval,
               ApprovalBA_Executed);
            window.CommandBindings.Add(cbBAOpen);

            CommandBinding cbRegistration = new CommandBinding(
               Commands.CommandProvider.cmdRegistration,
               Registration_Executed);
            window.CommandBindings.Add(cbRegistration);
            
            SetWindowText();
        }
        private void NewCmd_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			// When SecurityQuestion returns false, nothing is cleared and the current project
			// stays.
			if(m_loadSave.SecurityQuestion())
			{
				// As while loading, the views are told of no model until the new project has its
				// first position: they show a position and take none of null.
				IViewController vc = ApplicationServices.getService<IViewController>();
				vc.Enabled = false;
				ApplicationServices.getService<IDataElementService>().Root.Clear();
				// FileName is emptied before SetWindowText, so the title ends in "new.dmu".
				m_loadSave.FileName="";
				SetWindowText();
				ApplicationServices.getService<IViewController>().Clear();
				// The new project starts, as the program does, with one new position.
				IDataElementService data = ApplicationServices.getService<IDataElementService>();
				data.Add(data.Root.CreateElement());
				// The flag is reset after the position is added, so DataChanged reports false for
				// the untouched new project.
				data.Root.Changed = false;
				vc.Enabled = true;
				vc.Refresh();
			}
		}
        private void NewCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        private void OpenCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            m_loadSave.Load();
        }
        public void SaveCmd_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			// The cast requires cmdApply to be a PositionApplyCommand. Applying the current
			// Position with silence switched on brings pending edits into the data before Save
			// writes it.
			Commands.PositionApplyCommand cmd=(Commands.PositionApplyCommand)Commands.CommandProvider.cmdApply;
			cmd.SetSilence(true);
			Commands.CommandProvider.cmdApply.Execute(Position);
			m_loadSave.Save();
		}
        private void SaveAsCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
			// Same silent apply as Save, so Save As also writes the current edits.
			Commands.PositionApplyCommand cmd=(Commands.PositionApplyCommand)Commands.CommandProvider.cmdApply;
			cmd.SetSilence(true);
			Commands.CommandProvider.cmdApply.Execute(Position);
			m_loadSave.SaveAs();
        }
		private void Contacts_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			SellaVia.Contact.DalnonoContact.Show();
		}
		private void DalnonoHome_Executed(object sender, ExecutedRoutedEventArgs e)
		{
            // The address is placed in a Run inside a Hyperlink, read back from its first inline,
            // and that text is passed to Process.Start.
            var hyperLink = new System.Windows.Documents.Hyperlink(new System.Windows.Documents.Run("www.dalnono.example"));
            string goTo = ((System.Windows.Documents.Run)hyperLink.Inlines.FirstInline).Text;
            System.Diagnostics.Process.Start(goTo);

        }
        private void TenderText_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Same pattern as the homepage command, with a fixed catalog address.
            var hyperLink = new System.Windows.Documents.Hyperlink(new System.Windows.Documents.Run("www.ausschreiben.de/catalog/dalnono_befestigungssysteme_12_2022/catalogItem/0abea675-5897-4f76-8f96-94b68b70dc7f"));
            string goTo = ((System.Windows.Documents.Run)hyperLink.Inlines.FirstInline).Text;
            Process.Start(goTo);
		}

        public string TFIXXPdfSource 
        {
           get 
            {
                // Example: an entry assembly at C:\app\x.exe gives C:\app, and culture de-DE then
                // yields C:\app\Help\ followed by the DE file name.
                string pdfSource = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location);
                // The choice follows the thread's CurrentCulture, not CurrentUICulture.
                System.Globalization.CultureInfo ci = System.Threading.Thread.CurrentThread.CurrentCulture;
 
                // Only the exact name "de-DE" selects the German file; "de-AT", "en-US" and every
                // other culture fall through to the EN file.
                switch (ci.Name)
                {
                    case "de-DE":
                        pdfSource += "\\Help\\ETA_DALNONO_T-FIXX_04-22-DE.pdf";
                        break;
                    case "en-GB":
                        pdfSource += "\\Help\\ETA_DALNONO_T-FIXX_04-22-EN.pdf";
                        break;
                    default:
                        pdfSource += "\\Help\\ETA_DALNONO_T-FIXX_04-22-EN.pdf";
                        break;
                }

                return pdfSource;
            }     
        }

        /// <summary>
        /// Built the same way as TFIXXPdfSource, for the BA document.
        /// </summary>
        public string BAPdfSource
        {
            get
            {
                string pdfSource = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location);
                System.Globalization.CultureInfo ci = System.Threading.Thread.CurrentThread.CurrentCulture;

                switch (ci.Name)
                {
                    case "de-DE":
                        pdfSource += "\\Help\\ETA_DALNONO_GARSARIX_BA_06-22-DE.pdf";
                        break;
                    case "en-GB":
                        pdfSource += "\\Help\\ETA_DALNONO_GARSARIX_BA_06-22-EN.pdf";
                        break;
                    default:
                        pdfSource += "\\Help\\ETA_DALNONO_GARSARIX_BA_06-22-EN.pdf";
                        break;
                }

                return pdfSource;
            }
        }

        private void ApprovalTFIXX_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            string pdfSource = "file:///";
            pdfSource += TFIXXPdfSource;

            var hyperLink = new System.Windows.Documents.Hyperlink(new System.Windows.Documents.Run(pdfSource));
            string goTo = ((System.Windows.Documents.Run)hyperLink.Inlines.FirstInline).Text;
            Process.Start(goTo);
        }

        private void ApprovalBA_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            string pdfSource = "file:///";
            pdfSource += BAPdfSource;

            var hyperLink = new System.Windows.Documents.Hyperlink(new System.Windows.Documents.Run(pdfSource));
            string goTo = ((System.Windows.Documents.Run)hyperLink.Inlines.FirstInline).Text;
            Process.Start(goTo);
        }

        private void Registration_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // ShowDialog blocks until the registration window closes; Owner keeps it above the
            // main window.
            new RegistrationPage { Owner = window }.ShowDialog();
        }

        public bool DataChanged()
		{
			// Answers ILoadSave from the data root's Changed flag, which NewCmd_Executed resets.
			return ApplicationServices.getService<IDataElementService>().Root.Changed;
		}
		public bool LoadFile()
		{
			// An empty name selects the normal load from m_loadSave.FileName.
			return LoadFile(string.Empty);
		}
        /// <summary>
        /// A non-empty restorationFileName loads through LoadRestoration and then clears FileName,
        /// so the title shows "new.dmu" and the restored data is not tied to the restoration file's
        /// path.
        /// </summary>
        internal bool LoadFile(string restorationFileName)
        {
            window.Cursor = System.Windows.Input.Cursors.Wait;
            IViewController vc = null;
            SellaVia.Common.IModel model = null;
            try
            {
                vc = ApplicationServices.getService<IViewController>();
                vc.Enabled = false;
                // The current model is kept and detached so the views see no model while the root
                // is replaced.
                model = vc.Model;
                vc.Model = null;

                if (restorationFileName.Length > 0)
                {
                    ApplicationServices.getService<IDataElementService>().Root.LoadRestoration(restorationFileName);
                    m_loadSave.FileName = string.Empty;
                }
                else
                    ApplicationServices.getService<IDataElementService>().Root.Load(m_loadSave.FileName);

                // The old model is put back only if nothing set a new one during the load.
                if (vc.Model == null)
                    vc.Model = model;
                vc.Enabled = true;
                vc.Refresh();
                // When the loaded selection is a position whose input is valid, the calculation
                // starts at once; a missing calculation service skips this.
                if (ApplicationServices.getService<IDataElementService>().Root.SelectedElement is IPosition)
                {
                    ICalculationService svc = ApplicationServices.getService<ICalculationService>();
                    if (svc != null)
                    {
                        if (svc.Position.Results.IsInputValid)
                        {
                            svc.Start();
                        }
                    }
				}
                SetWindowText();
                // There is no finally block, so each exit path resets the cursor itself.
                window.Cursor = System.Windows.Input.Cursors.Arrow;
                return true;
            }
            catch (Exception ex)
            {
                // On failure the view controller, if it was obtained, gets its model back and is
                // re-enabled but not refreshed; the exception message is shown and false returned.
                if (vc != null)
                {
                    if (vc.Model == null)
                        vc.Model = model;
                    vc.Enabled = true;
                }
                System.Windows.MessageBox.Show(ex.Message);
                window.Cursor = System.Windows.Input.Cursors.Arrow;
                return false;
            }
        }
        public bool SaveFile()
		{
            window.Cursor = System.Windows.Input.Cursors.Wait;
            try
            {
                // Writes to the current FileName; the title is rebuilt only when the save
                // succeeds, and on failure the message is shown and false returned.
                ApplicationServices.getService<IDataElementService>().Root.Save(m_loadSave.FileName);
                SetWindowText();
                window.Cursor = System.Windows.Input.Cursors.Arrow;
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message);
                window.Cursor = System.Windows.Input.Cursors.Arrow;
                return false;
            }
        }
		public bool CanExecute(object parameter)
		{
            return true;
        }
		void fireCanExecuteChanged()
		{
			if (CanExecuteChanged != null)
				CanExecuteChanged(this, EventArgs.Empty);
		}
		public event EventHandler CanExecuteChanged;
		public void Execute(object parameter)
		{

		}
		/// <summary>
		/// Pending edits are applied silently before SecurityQuestion runs, and closing is
		/// cancelled when it returns false.
		/// </summary>
		public void Window_Closing(object sender, CancelEventArgs e)
		{
			Commands.PositionApplyCommand cmd=(Commands.PositionApplyCommand)Commands.CommandProvider.cmdApply;
			cmd.SetSilence(true);
			Commands.CommandProvider.cmdApply.Execute(Position);
            e.Cancel = !m_loadSave.SecurityQuestion();
            if( !e.Cancel )
            {
                // Only when closing proceeds are services destroyed and then LoadSave's and the
                // global settings saved, in that order.
                ApplicationServices.Destroy();
                m_loadSave.SaveSettings();

                SellaVia.Setting.Save();
            }
        }
        public string TitleText
        {
            get 
            {
                // Requires the entry assembly to carry an AssemblyDescriptionAttribute, since the
                // first element of the returned array is read.
                string  title = ((AssemblyDescriptionAttribute)Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0]).Description;
                // Example: description "X" and file "C:\p\a.dmu" give "GARSARIX X - a.dmu".
                string titleText = "GARSARIX " + title + " - ";
			    if(m_loadSave != null && m_loadSave.FileName.Length>0)
			    {
					    // A set FileName whose file does not exist adds no name, so with
					    // description "X" the title stays "GARSARIX X - ".
					    FileInfo info = new FileInfo(m_loadSave.FileName);
					    if(info.Exists)
					    titleText += info.Name;
			    }
			    else
				    titleText += "new.dmu";
                return titleText;
            }
        }
        private void SetWindowText()
        {
            // Every title update goes through TitleText here.
            window.Title = TitleText;
        }
    }
}
