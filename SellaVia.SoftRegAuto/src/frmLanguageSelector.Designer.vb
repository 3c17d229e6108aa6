<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLanguageSelector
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
        Me.components = New System.ComponentModel.Container()
        Me.btnRu = New System.Windows.Forms.Button()
        Me.btnCHS = New System.Windows.Forms.Button()
        Me.btnFR = New System.Windows.Forms.Button()
        Me.btnNL = New System.Windows.Forms.Button()
        Me.btnIT = New System.Windows.Forms.Button()
        Me.btnCs = New System.Windows.Forms.Button()
        Me.btnPl = New System.Windows.Forms.Button()
        Me.btnGb = New System.Windows.Forms.Button()
        Me.btnDe = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnNO = New System.Windows.Forms.Button()
        Me.btnUs = New System.Windows.Forms.Button()
        Me.btnEs = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnRu
        '
        Me.btnRu.Enabled = False
        Me.btnRu.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRu.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.RU
        Me.btnRu.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnRu.Location = New System.Drawing.Point(74, 34)
        Me.btnRu.Name = "btnRu"
        Me.btnRu.Size = New System.Drawing.Size(24, 20)
        Me.btnRu.TabIndex = 31
        Me.btnRu.Tag = "ru-RU"
        Me.ToolTip.SetToolTip(Me.btnRu, "Россия (Русский)")
        Me.btnRu.UseVisualStyleBackColor = True
        '
        'btnCHS
        '
        Me.btnCHS.Enabled = False
        Me.btnCHS.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCHS.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.CN
        Me.btnCHS.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCHS.Location = New System.Drawing.Point(110, 34)
        Me.btnCHS.Name = "btnCHS"
        Me.btnCHS.Size = New System.Drawing.Size(24, 20)
        Me.btnCHS.TabIndex = 30
        Me.btnCHS.Tag = "zh-CHS"
        Me.ToolTip.SetToolTip(Me.btnCHS, "中文(简体) 旧版")
        Me.btnCHS.UseVisualStyleBackColor = True
        '
        'btnFR
        '
        Me.btnFR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnFR.Enabled = False
        Me.btnFR.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnFR.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.FR
        Me.btnFR.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnFR.Location = New System.Drawing.Point(142, 5)
        Me.btnFR.Name = "btnFR"
        Me.btnFR.Size = New System.Drawing.Size(24, 20)
        Me.btnFR.TabIndex = 29
        Me.btnFR.Tag = "fr-FR"
        Me.ToolTip.SetToolTip(Me.btnFR, "français(France)")
        Me.btnFR.UseVisualStyleBackColor = True
        '
        'btnNL
        '
        Me.btnNL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnNL.Enabled = False
        Me.btnNL.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNL.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.NL
        Me.btnNL.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnNL.Location = New System.Drawing.Point(5, 34)
        Me.btnNL.Name = "btnNL"
        Me.btnNL.Size = New System.Drawing.Size(24, 20)
        Me.btnNL.TabIndex = 28
        Me.btnNL.Tag = "nl-NL"
        Me.ToolTip.SetToolTip(Me.btnNL, "Nederlands(Nederland)")
        Me.btnNL.UseVisualStyleBackColor = True
        '
        'btnIT
        '
        Me.btnIT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnIT.Enabled = False
        Me.btnIT.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnIT.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.IT
        Me.btnIT.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnIT.Location = New System.Drawing.Point(41, 34)
        Me.btnIT.Name = "btnIT"
        Me.btnIT.Size = New System.Drawing.Size(24, 20)
        Me.btnIT.TabIndex = 27
        Me.btnIT.Tag = "it-IT"
        Me.ToolTip.SetToolTip(Me.btnIT, "italiano(Italia)")
        Me.btnIT.UseVisualStyleBackColor = True
        '
        'btnCs
        '
        Me.btnCs.Enabled = False
        Me.btnCs.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCs.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.CZ
        Me.btnCs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCs.Location = New System.Drawing.Point(110, 5)
        Me.btnCs.Name = "btnCs"
        Me.btnCs.Size = New System.Drawing.Size(24, 20)
        Me.btnCs.TabIndex = 26
        Me.btnCs.Tag = "cs-CZ"
        Me.ToolTip.SetToolTip(Me.btnCs, "čeština (Česká" & ChrW(160) & "republika)")
        Me.btnCs.UseVisualStyleBackColor = True
        '
        'btnPl
        '
        Me.btnPl.Enabled = False
        Me.btnPl.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPl.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.PL
        Me.btnPl.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnPl.Location = New System.Drawing.Point(74, 5)
        Me.btnPl.Name = "btnPl"
        Me.btnPl.Size = New System.Drawing.Size(24, 20)
        Me.btnPl.TabIndex = 25
        Me.btnPl.Tag = "pl-PL"
        Me.ToolTip.SetToolTip(Me.btnPl, "polski(Polska)")
        Me.btnPl.UseVisualStyleBackColor = True
        '
        'btnGb
        '
        Me.btnGb.Enabled = False
        Me.btnGb.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnGb.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.GB
        Me.btnGb.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnGb.Location = New System.Drawing.Point(41, 5)
        Me.btnGb.Name = "btnGb"
        Me.btnGb.Size = New System.Drawing.Size(24, 20)
        Me.btnGb.TabIndex = 24
        Me.btnGb.Tag = "en-GB"
        Me.ToolTip.SetToolTip(Me.btnGb, "English (United Kingdom)")
        Me.btnGb.UseVisualStyleBackColor = True
        '
        'btnDe
        '
        Me.btnDe.BackColor = System.Drawing.SystemColors.Control
        Me.btnDe.Enabled = False
        Me.btnDe.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDe.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.DE
        Me.btnDe.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDe.Location = New System.Drawing.Point(5, 5)
        Me.btnDe.Name = "btnDe"
        Me.btnDe.Size = New System.Drawing.Size(24, 20)
        Me.btnDe.TabIndex = 23
        Me.btnDe.Tag = "de-DE"
        Me.ToolTip.SetToolTip(Me.btnDe, "Deutsch(Deutschland)")
        Me.btnDe.UseVisualStyleBackColor = False
        '
        'ToolTip
        '
        Me.ToolTip.BackColor = System.Drawing.SystemColors.Window
        '
        'btnNO
        '
        Me.btnNO.Enabled = False
        Me.btnNO.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNO.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.[NO]
        Me.btnNO.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnNO.Location = New System.Drawing.Point(142, 34)
        Me.btnNO.Name = "btnNO"
        Me.btnNO.Size = New System.Drawing.Size(24, 20)
        Me.btnNO.TabIndex = 32
        Me.btnNO.Tag = "nb-NO"
        Me.ToolTip.SetToolTip(Me.btnNO, "norsk, bokmål(Norge)")
        Me.btnNO.UseVisualStyleBackColor = True
        '
        'btnUs
        '
        Me.btnUs.BackColor = System.Drawing.SystemColors.Control
        Me.btnUs.Enabled = False
        Me.btnUs.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnUs.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.US
        Me.btnUs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnUs.Location = New System.Drawing.Point(174, 5)
        Me.btnUs.Name = "btnUs"
        Me.btnUs.Size = New System.Drawing.Size(24, 20)
        Me.btnUs.TabIndex = 33
        Me.btnUs.Tag = "en-US"
        Me.ToolTip.SetToolTip(Me.btnUs, "English (United States of America)")
        Me.btnUs.UseVisualStyleBackColor = False
        '
        'btnEs
        '
        Me.btnEs.BackColor = System.Drawing.SystemColors.Control
        Me.btnEs.Enabled = False
        Me.btnEs.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEs.Image = Global.SellaVia.SoftRegAuto.My.Resources.Resources.ES
        Me.btnEs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEs.Location = New System.Drawing.Point(174, 34)
        Me.btnEs.Name = "btnEs"
        Me.btnEs.Size = New System.Drawing.Size(24, 20)
        Me.btnEs.TabIndex = 34
        Me.btnEs.Tag = "es-ES"
        Me.ToolTip.SetToolTip(Me.btnEs, "Spain")
        Me.btnEs.UseVisualStyleBackColor = False
        '
        'frmLanguageSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(233, 79)
        Me.Controls.Add(Me.btnEs)
        Me.Controls.Add(Me.btnUs)
        Me.Controls.Add(Me.btnNO)
        Me.Controls.Add(Me.btnRu)
        Me.Controls.Add(Me.btnCHS)
        Me.Controls.Add(Me.btnFR)
        Me.Controls.Add(Me.btnNL)
        Me.Controls.Add(Me.btnIT)
        Me.Controls.Add(Me.btnCs)
        Me.Controls.Add(Me.btnPl)
        Me.Controls.Add(Me.btnGb)
        Me.Controls.Add(Me.btnDe)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmLanguageSelector"
        Me.ShowIcon = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRu As Button
    Friend WithEvents btnCHS As Button
    Friend WithEvents btnFR As Button
    Friend WithEvents btnNL As Button
    Friend WithEvents btnIT As Button
    Friend WithEvents btnCs As Button
    Friend WithEvents btnPl As Button
    Friend WithEvents btnGb As Button
    Friend WithEvents btnDe As Button
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents btnNO As Button
    Friend WithEvents btnUs As Button
    Friend WithEvents btnEs As Button
End Class
