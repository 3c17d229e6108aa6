<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataPrivacy
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataPrivacy))
        Me.PanelHeaderText = New System.Windows.Forms.Panel()
        Me.lblDataPrivacy = New System.Windows.Forms.Label()
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.HeaderText = New System.Windows.Forms.Label()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.PanelBorderRight = New System.Windows.Forms.Panel()
        Me.panelBorderLeft = New System.Windows.Forms.Panel()
        Me.panelBorderBottom = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblDataPrivacyContent = New System.Windows.Forms.TextBox()
        Me.PanelHeaderText.SuspendLayout()
        Me.PanelHeader.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelHeaderText
        '
        Me.PanelHeaderText.Controls.Add(Me.lblDataPrivacy)
        resources.ApplyResources(Me.PanelHeaderText, "PanelHeaderText")
        Me.PanelHeaderText.Name = "PanelHeaderText"
        '
        'lblDataPrivacy
        '
        resources.ApplyResources(Me.lblDataPrivacy, "lblDataPrivacy")
        Me.lblDataPrivacy.BackColor = System.Drawing.Color.Transparent
        Me.lblDataPrivacy.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblDataPrivacy.Name = "lblDataPrivacy"
        '
        'PanelHeader
        '
        Me.PanelHeader.BackgroundImage = My.Resources.Resources.HeaderSteel_DALNONO_Logo_816x104x96__dpi
        resources.ApplyResources(Me.PanelHeader, "PanelHeader")
        Me.PanelHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelHeader.Controls.Add(Me.HeaderText)
        Me.PanelHeader.Name = "PanelHeader"
        '
        'HeaderText
        '
        resources.ApplyResources(Me.HeaderText, "HeaderText")
        Me.HeaderText.BackColor = System.Drawing.Color.Transparent
        Me.HeaderText.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.HeaderText.Name = "HeaderText"
        '
        'PanelBottom
        '
        resources.ApplyResources(Me.PanelBottom, "PanelBottom")
        Me.PanelBottom.BackColor = System.Drawing.SystemColors.Control
        Me.PanelBottom.Controls.Add(Me.btnOK)
        Me.PanelBottom.Name = "PanelBottom"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'PanelBorderRight
        '
        resources.ApplyResources(Me.PanelBorderRight, "PanelBorderRight")
        Me.PanelBorderRight.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelBorderRight.Name = "PanelBorderRight"
        '
        'panelBorderLeft
        '
        Me.panelBorderLeft.BackColor = System.Drawing.SystemColors.ControlDark
        resources.ApplyResources(Me.panelBorderLeft, "panelBorderLeft")
        Me.panelBorderLeft.Name = "panelBorderLeft"
        '
        'panelBorderBottom
        '
        resources.ApplyResources(Me.panelBorderBottom, "panelBorderBottom")
        Me.panelBorderBottom.BackColor = System.Drawing.SystemColors.ControlDark
        Me.panelBorderBottom.Name = "panelBorderBottom"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Panel1.Name = "Panel1"
        '
        'lblDataPrivacyContent
        '
        resources.ApplyResources(Me.lblDataPrivacyContent, "lblDataPrivacyContent")
        Me.lblDataPrivacyContent.Name = "lblDataPrivacyContent"
        '
        'frmDataPrivacy
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ControlBox = False
        Me.Controls.Add(Me.lblDataPrivacyContent)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panelBorderBottom)
        Me.Controls.Add(Me.panelBorderLeft)
        Me.Controls.Add(Me.PanelBorderRight)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelHeader)
        Me.Controls.Add(Me.PanelHeaderText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmDataPrivacy"
        Me.TopMost = True
        Me.PanelHeaderText.ResumeLayout(False)
        Me.PanelHeaderText.PerformLayout()
        Me.PanelHeader.ResumeLayout(False)
        Me.PanelHeader.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PanelHeaderText As System.Windows.Forms.Panel
    Friend WithEvents PanelHeader As System.Windows.Forms.Panel
    Friend WithEvents HeaderText As System.Windows.Forms.Label
    Friend WithEvents lblDataPrivacy As System.Windows.Forms.Label
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents PanelBorderRight As System.Windows.Forms.Panel
    Friend WithEvents panelBorderLeft As System.Windows.Forms.Panel
    Friend WithEvents panelBorderBottom As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblDataPrivacyContent As System.Windows.Forms.TextBox
End Class
