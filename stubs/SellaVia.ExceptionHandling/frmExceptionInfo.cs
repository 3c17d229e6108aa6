// Stand-in for the maker's SellaVia.ExceptionHandling library (not available): the dialog that
// shows an exception's details, offering to restart the program and to start the debugger.
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;

namespace SellaVia.ExceptionHandling
{
    public class frmExceptionInfo : Form
    {
        private readonly Label reportLabel = new Label { Dock = DockStyle.Top, Height = 40, Text = "Please send these details to the maker of the program." };
        private readonly CheckBox restartCheckBox = new CheckBox { Text = "Restart the program", AutoSize = true };
        private readonly Button debugButton = new Button { Text = "Debug" };
        private readonly Button okButton = new Button { Text = "OK", DialogResult = DialogResult.OK };

        public frmExceptionInfo(ExceptionInfo info)
        {
            Width = 640;
            Height = 480;
            StartPosition = FormStartPosition.CenterScreen;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.AddRange(new Control[] { okButton, debugButton, restartCheckBox });
            Controls.Add(new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Text = info.ToString() });
            Controls.Add(reportLabel);
            Controls.Add(buttons);
            AcceptButton = okButton;
            debugButton.Click += (sender, e) => Debugger.Launch();
        }

        /// <summary>The exception was not handled, so the program ends after the dialog.</summary>
        public bool UnhandledException { get; set; }

        public bool ShowAppRestartCheckBox { get; set; }

        public bool ShowReportErrorLabel { get; set; }

        public bool ShowDebugButton { get; set; }

        /// <summary>The command line arguments the restarted program gets; none when null.</summary>
        public string RestartArguments { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            Text = UnhandledException ? "Unhandled error: the program ends" : "Error";
            restartCheckBox.Visible = ShowAppRestartCheckBox;
            reportLabel.Visible = ShowReportErrorLabel;
            debugButton.Visible = ShowDebugButton;
            base.OnLoad(e);
        }

        /// <summary>A checked restart starts the program anew when the dialog closes.</summary>
        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            if (restartCheckBox.Checked)
                Process.Start(Assembly.GetEntryAssembly().Location, RestartArguments);
        }
    }
}
