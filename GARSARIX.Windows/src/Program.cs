/*
 * Starts the application. It hooks both unhandled exception events, loads the default settings,
 * builds the main window and then shows the splash screen modally. Only when the splash was not
 * aborted is the main window shown and the WPF message loop run. Crashes on the UI thread open an
 * exception dialog that can restart the program with a saved restoration. Crashes elsewhere are
 * written to an XML file. Both paths first attach the call stack and current positions to the
 * exception.
 */
using GARSARIX.Contracts;
using GARSARIX.Services;
using GARSARIX.ViewModel;
using GARSARIX.Windows.Commands;
using SellaVia;
using SellaVia.ExceptionHandling;
using SellaVia.Kernel;
using SellaVia.Log;
using Microsoft.Win32;
using System;
using System.Windows;
using System.Xml.Linq;

namespace GARSARIX.Windows
{
    class Program : Application, IMain
    {
        [STAThread]
        public void Main(string[] args)
        {
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler
                (CurrentDomain_UnhandledException);
            Current.DispatcherUnhandledException += Current_DispatcherUnhandledException;
            Setting.Load(string.Empty, "Default");

            // Built before the splash is shown, but it stays hidden unless the splash reports that
            // it was not aborted.
            MainWindow mainWindow = new MainWindow();
            SplashScreenWindow splashScreenWindow = new SplashScreenWindow();

            splashScreenWindow.ShowDialog();


            if (!splashScreenWindow.Aborted)
            {
                mainWindow.Show();
                // A restart after a crash gets the restoration the crash saved as its argument. It
                // is loaded only now that the splash has let the program start.
                if (args.Length > 0)
                    ((MainWindowViewModel)mainWindow.DataContext).LoadFile(args[0]);
                this.Run();
            }
            // Reached after Run returns, or at once when the splash was aborted, so settings are
            // saved in both cases.
            Setting.Save();
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // A class handler covers every TextBox in the application, so any text box selects all
            // of its text when it gets focus.
            EventManager.RegisterClassHandler(typeof(System.Windows.Controls.TextBox), UIElement.GotFocusEvent,new RoutedEventHandler(TextBox_GotFocus));
            base.OnStartup(e);
        }

        private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            AddDataToException(e.ExceptionObject as Exception);
            // If the exception object is not an Exception, the cast gives null. AddDataToException
            // then fails inside its own catch and adds nothing.
            ExceptionInfo newException = new ExceptionInfo(e.ExceptionObject as Exception);
            // The file name is fixed: "GARSARIX - ExceptionInfo.xml" in the user's Personal folder.
            string filepath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\" +
                string.Format(@"{0} - ExceptionInfo.xml", "GARSARIX");
            newException.Save(filepath);
        }


        private void TextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            ((System.Windows.Controls.TextBox)sender).SelectAll();
        }

        private void Current_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            // Stays null if building the restoration throws, so no restoration is passed on to the
            // restart.
            string restoration = null;
            // The surrounding quotes keep the restoration a single command line argument even if
            // it contains spaces.
            try
            {
                // The restart hands the restoration on as its argument; the main window loads it.
                restoration = "\"" + ApplicationServices.getService<IDataElementService>().Root.SaveRestoration() + "\"";
            }
            catch
            {
            }
            AddDataToException(e.Exception);
            ExceptionInfo newException = new ExceptionInfo(e.Exception);
            SellaVia.ExceptionHandling.frmExceptionInfo frmExceptionInfo = new SellaVia.ExceptionHandling.frmExceptionInfo(newException);
            // Restart app
            frmExceptionInfo.UnhandledException = true;
            frmExceptionInfo.ShowAppRestartCheckBox = true;
            frmExceptionInfo.RestartArguments = restoration;
            frmExceptionInfo.ShowReportErrorLabel = true;
            // Debug app
            frmExceptionInfo.ShowDebugButton = true;
            frmExceptionInfo.ShowDialog();
        }

        private void AddDataToException(Exception ex)
        {
            try
            {
                // Exception.Data rejects a duplicate key, so an exception that already carries
                // Stack data ends in the empty catch. So do a null exception and any failing
                // service lookup.
                ex.Data.Add("Stack", Logger.CurrentStackCustomizedLog());
                string positions = ApplicationServices.getService<IDataElementService>().Root.GetDataXML(
                    (ApplicationServices.getService<IViewController>() as SellaVia.Common.IController).Model as SellaVia.Data.IDataXMLValues);
                XDocument xdocpositions = new XDocument();
                // Parsing and reserializing without formatting puts the positions XML on one line.
                // Malformed XML throws and is swallowed, leaving only the Stack entry added.
                xdocpositions.Add(XElement.Parse(positions));
                ex.Data.Add("Position", xdocpositions.ToString(SaveOptions.DisableFormatting));
            }
            catch
            {
            }
        }
    }
}
