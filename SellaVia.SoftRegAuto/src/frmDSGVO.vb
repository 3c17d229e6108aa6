' Shows a consent dialog with three checkboxes for registration, information and marketing, bound
' to a DSGVO_Data object that the caller passes in and that the form changes in place. The
' constructor loads the checkboxes from that object, and checkbox edits are copied back only after
' the form has first been shown. The accept button may ask for any missing registration consent,
' writes the data through the HandleDSGVO singleton, builds the agent string and notifies
' listeners, and then closes. OnClosing cancels every close that did not come through that button.
' Mouse handlers on several labels and panels let the user drag the whole form.
Imports System.ComponentModel
Imports System.Threading
Imports SellaVia.SoftReg

Public Class frmDSGVO
    ''' <summary>
    ''' These are shared singletons, so the agent string, the consent writer and the log are the
    ''' same objects that the rest of the program sees.
    ''' </summary>
    Private WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance()
    Private WithEvents _HandelDSGVO As HandleDSGVO = HandleDSGVO.GetInstance()
    Private WithEvents _log As Logging = Logging.GetInstance()

    ''' <summary>
    ''' The handlers below use this without a null check, so the caller must pass a non-null object.
    ''' Only the constructor and RestoreSettingsFromDSGVOData tolerate Nothing.
    ''' </summary>
    Private _Data As DSGVO_Data
    ''' <summary>
    ''' This stays False until OnShown. The CheckedChanged events raised while the constructor sets
    ''' the checkboxes therefore do not write back into _Data.
    ''' </summary>
    Private _IsInizialized As Boolean
    ''' <summary>
    ''' CreateControlTag appends entries to this list, and RestoreTag looks entries up by control
    ''' name.
    ''' </summary>
    Private _list As List(Of ControlTagInfo) = _GlobalEnvironment.ListTagsFrmDSGVO   'mit dieser Liste kann dann die alte Einstellung wieder hergestellt werden. 
    Private _Connection As New Connection

    Private Const STR_Mailto As String = "mailto:"
    Private _MouseButton As MouseButtons = MouseButtons.None
    ''' <summary>
    ''' Holds the cursor's offset from the form's top-left corner, captured on mouse down and used
    ''' to keep that offset constant while dragging.
    ''' </summary>
    Private _CurrentPosition As Point = Nothing
    Private Shared _messageBoxTitleDSGVO As String = "DALNONO Software Registration DSGVO"

    Sub New(Data_ As DSGVO_Data)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _Data = Data_
        If _Data Is Nothing Then
            If Debugger.IsAttached Then Debugger.Break()
        Else

        End If

        ' This runs before _IsInizialized is set, so the CheckedChanged events it causes are
        ' ignored by the handlers.
        RestoreSettingsFromDSGVOData()

    End Sub

    Private Enum ScrollBarDirection As Integer
        SB_HORZ = &H0
        SB_VERT
        SB_CTL
        SB_BOTH
    End Enum

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        picLogo.Location = New Point(40, 20)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        _IsInizialized = True
    End Sub

    ''' <summary>
    ''' The base handler runs first. The close is then allowed only if btnReadAndUnderstood set the
    ''' flag, and in that case the data is written again here after the button already wrote it.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.OnClosing(e)

        If _Data.IsDSGVOFormClosedViaAcceptedButton Then
            SerializeDSVGOData()
        Else
            e.Cancel = True
        End If

    End Sub

    Private Sub RestoreSettingsFromDSGVOData()

        If _Data IsNot Nothing Then
            chkAcceptInformation.Checked = _Data.IsConsentInformation
            chkAcceptMarketing.Checked = _Data.IsConsentMarketing
            chkConsentRegistration.Checked = _Data.IsConsentRegistration
        End If

    End Sub

    ''' <summary>
    ''' Hands the current object to the handler and returns the handler's own success flag from the
    ''' write.
    ''' </summary>
    Private Function SerializeDSVGOData() As Boolean
        _HandelDSGVO.DataDSGVO = _Data

        Return _HandelDSGVO.Write_DSGVO_Data()

    End Function

    Private Function MessageConsentRequiered() As DialogResult

        ' The resource text's {0} placeholder receives a line break.
        Return MessageBox.Show(String.Format(My.Resources.Msg_DSGVO_QuestionRegistraton, Environment.NewLine), _messageBoxTitleDSGVO, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

    End Function

    ''' <summary>
    ''' Returns True when the user answers Yes or No and False on Cancel. It also returns False when
    ''' consent already exists, because no question is asked then. For example, if consent is
    ''' missing and the user picks No, the result is True with consent left False.
    ''' </summary>
    Private Function CheckConsentRegistrationOnCloseing() As Boolean

        If Not _Data.IsConsentRegistration Then
            Select Case MessageConsentRequiered()
                Case System.Windows.Forms.DialogResult.No
                    _Data.IsConsentRegistration = False
                    Return True
                Case System.Windows.Forms.DialogResult.Yes
                    _Data.IsConsentRegistration = True
                    ConsentAfterDemandBeforeClosing()
                    Return True
                Case System.Windows.Forms.DialogResult.Cancel
                    Return False
                Case Else
                    ' Any other dialog result falls through to the final Return False.
                    If Debugger.IsAttached Then Debugger.Break()
            End Select

        Else
            'do nothing
        End If

        Return False

    End Function

    ''' <summary>
    ''' Setting Checked also raises CheckedChanged, which stores the same True in _Data once the
    ''' form is initialized.
    ''' </summary>
    Private Sub ConsentAfterDemandBeforeClosing()

        'hier habe ich einige Zeit herumgespielt, um eine Lösung zu finden, damit die Anwender merken, dass 
        'die Checkbox aktiviert wurde. Durch die Update Anweisung kann selbst bei IO-intensiven Opperationen auf Datenbanken 
        'das Aktivieren der Checkbox erzwungen werden. 
        'Leider gehen die user Interface Veröderungen bei pure sleep nicht. Aber dieser Kombination läuft stabil. 

        chkConsentRegistration.Checked = True
        ' Update forces the checkbox to repaint before the UI thread blocks for one second, so the
        ' user sees the tick before the form closes.
        Me.Update()
        Thread.Sleep(1000)

    End Sub

    Private Sub chkConsentRegistration_CheckedChanged(sender As Object, e As EventArgs) Handles chkConsentRegistration.CheckedChanged
        If _IsInizialized Then
            _Data.IsConsentRegistration = chkConsentRegistration.Checked
        End If
    End Sub

    Private Sub chkAcceptInformation_CheckedChanged(sender As Object, e As EventArgs) Handles chkAcceptInformation.CheckedChanged
        If _IsInizialized Then
            _Data.IsConsentInformation = chkAcceptInformation.Checked
        End If
    End Sub

    Private Sub chkAcceptMarketing_CheckedChanged(sender As Object, e As EventArgs) Handles chkAcceptMarketing.CheckedChanged
        If _IsInizialized Then
            _Data.IsConsentMarketing = chkAcceptMarketing.Checked
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and restores each named control from the saved list. A
    ''' container's children are handled before the container itself, and unnamed controls are
    ''' skipped.
    ''' </summary>
    Private Sub ReAssignTagContentToControl(control As Control)

        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then
                ReAssignTagContentToControl(ctl)
            End If

            If (Not ctl Is Nothing) Then
                If Not String.IsNullOrEmpty(ctl.Name) Then
                    RestoreTag(ctl, ctl.Name)
                End If
            End If
        Next

        Me.Update()

    End Sub

    ''' <summary>
    ''' Only the first entry with a matching name is applied. The size was stored as a Point and is
    ''' converted back to a Size here.
    ''' </summary>
    Private Sub RestoreTag(ctl_ As Control, Ctl_Name As String)

        'alle control im Tag hinzufügen
        For Each ctl As ControlTagInfo In _list
            If (ctl.Name.Equals(Ctl_Name)) Then
                If (Not ctl Is Nothing) Then
                    ctl_.Location = ctl.Location
                    ctl_.Size = CType(ctl.Size, Size)
                    ctl_.Update()
                    Me.Update()
                End If

                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Records the location and size of every named control in the tree. Calling it twice adds
    ''' duplicate entries, and RestoreTag then uses the earliest one.
    ''' </summary>
    Private Sub CreateControlTag(control As Control)

        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then
                CreateControlTag(ctl)
            End If

            If (Not ctl Is Nothing) Then
                If Not String.IsNullOrEmpty(ctl.Name) Then
                    AssignLocationInfoToControlTag(ctl, ctl.Name)
                End If
            End If
        Next

    End Sub

    Private Sub AssignLocationInfoToControlTag(ctl_ As Control, Ctl_Name As String)

        _list.Add(New ControlTagInfo() With {
                    .Name = Ctl_Name,
                    .Location = ctl_.Location,
                    .Size = CType(ctl_.Size, Point)
                })

    End Sub

    ''' <summary>
    ''' Order matters: the close flag is set first so that OnClosing lets Close through, and the
    ''' consent question comes before the write so that the answer is saved.
    ''' </summary>
    Private Sub btnReadAndUnderstood_Click(sender As Object, e As EventArgs) Handles btnReadAndUnderstood.Click

        Dim ret As Boolean = True

        _Data.IsDSGVOFormClosedViaAcceptedButton = True
        ' The current time is formatted to text with four fractional digits and an offset, and
        ' CDate parses that text back.
        _Data.TimeStampLastModified = CDate(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now))

        Dim consentAnswered As Boolean = CheckConsentRegistrationOnCloseing()
        Dim isWritten As Boolean = SerializeDSVGOData()

        Get_AgentVersion()
        _GlobalEnvironment.OnUserDataChanged_()

        ' If the write fails, the form stays open. With a debugger attached, execution also breaks
        ' here.
        If isWritten = False Then
            If Debugger.IsAttached Then Debugger.Break()
        Else
            If isWritten = ret Then
                ' The dialog stays open only when registration consent is missing and the user
                ' chose Cancel. When consent was already given, consentAnswered is False, so the
                ' consent check is what lets it close.
                If (_Data.IsConsentRegistration = True) OrElse consentAnswered Then
                    Close()
                Else
                    'do nothing
                End If
            Else

            End If
        End If
    End Sub

    Private Sub btnDataPrivacy_Click(sender As Object, e As EventArgs) Handles btnDataPrivacy.Click
        ' The Using block is empty, so creating and disposing the helper is the only effect.
        Using privacy As New ShowPrivacyHelper()
        End Using

    End Sub

    Private Sub btnEmail_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub LinkLabelDalnonoSoftware_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelDalnonoSoftware.LinkClicked

        Try
            ' Prefixes the label text with mailto: and opens it through the shell. A
            ' Win32Exception shows the resource message, and any other error shows its own
            ' message.
            System.Diagnostics.Process.Start(STR_Mailto & CType(sender, LinkLabel).Text)
        Catch win_ As System.ComponentModel.Win32Exception
            _log.WriteLogEntry($"DSGVO  LinkLabelDalnonoSoftware.LinkClicked  {win_.Message}", Logging.LogEntryType.Exception_, "")
            MessageBox.Show(My.Resources.CreatingEMailFailed, _messageBoxTitleDSGVO, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As System.Exception
            _log.WriteLogEntry($"DSGVO  LinkLabelDalnonoSoftware.LinkClicked  {ex.Message}", Logging.LogEntryType.Exception_, "")
            MessageBox.Show(ex.Message, _messageBoxTitleDSGVO, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the agent string from the assembly version and one flag per consent. For example,
    ''' registration and marketing given without information gives "Agent &lt;version&gt; R(x) I(-)
    ''' M(x)". The Finally block sets the string and logs it even if reading the flags throws.
    ''' </summary>
    Private Sub Get_AgentVersion()
        Dim R As String = String.Empty
        Dim I As String = String.Empty
        Dim M As String = String.Empty

        Try

            R = If(_Data.IsConsentRegistration, "R(x)", "R(-)")
            I = If(_Data.IsConsentInformation, "I(x)", "I(-)")
            M = If(_Data.IsConsentMarketing, "M(x)", "M(-)")
        Catch ex As Exception
            _log.WriteLogEntry($"DSGVO Get_AgentVersion = {ex.Message}", Logging.LogEntryType.Exception_, "")
        Finally
            _GlobalEnvironment.Agent = $"Agent {System.Reflection.Assembly.GetExecutingAssembly().GetName().Version} {R} {I} {M}"
            _log.WriteLogEntry($"DSGVO Closed Agent = {_GlobalEnvironment.Agent}", Logging.LogEntryType.Info_, "")
        End Try

    End Sub


    Private Sub LinkLabel_Web_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_Web.LinkClicked

        Try
            ' The label text is passed to the shell as-is, so it must be something the shell can
            ' open.
            System.Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
        Catch ex As Exception
            _log.WriteLogEntry($"DSGVO  LinkLabel_Web.LinkClicked  {ex.Message}", Logging.LogEntryType.Exception_, "")
            MessageBox.Show(ex.Message, My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub

    <DebuggerStepThrough()>
    Private Sub OnMouseDown(Sender As Object, e As MouseEventArgs) Handles LabelHeaderRegistration.MouseDown, LabelRevokeConsent.MouseDown, LabelTextRegistration.MouseDown, LabelIntro.MouseDown, PanelTop.MouseDown, Me.MouseDown, Panel1.MouseDown

        _MouseButton = e.Button
        Me.Update()

        ' The press point is taken from the form's top-left corner, whichever control was clicked.
        With _CurrentPosition
            .X = Cursor.Position.X - Me.Left
            .Y = Cursor.Position.Y - Me.Top
        End With
    End Sub

    ''' <summary>
    ''' While the left button is held, the form moves so that the saved offset stays under the
    ''' cursor. For example, a press at screen (500,300) with the form at (400,250) stores (100,50).
    ''' When the cursor moves to (520,310), the form moves to (420,260).
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub OnMouseMove(Sender As Object, e As MouseEventArgs) Handles LabelHeaderRegistration.MouseMove, LabelRevokeConsent.MouseMove, LabelTextRegistration.MouseMove, LabelIntro.MouseMove, PanelTop.MouseMove, Me.MouseMove, Panel1.MouseMove

        Select Case _MouseButton

            Case MouseButtons.Left

                Me.Top = Cursor.Position.Y - _CurrentPosition.Y
                Me.Left = Cursor.Position.X - _CurrentPosition.X
                Me.Update()

            Case MouseButtons.None

                Me.Update()

            Case Else
                'do nothing
        End Select


    End Sub

    ''' <summary>
    ''' Clearing the button ends the drag, so later moves only repaint.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub OnMouseUp(Sender As Object, e As MouseEventArgs) Handles LabelHeaderRegistration.MouseUp, LabelRevokeConsent.MouseUp, LabelTextRegistration.MouseUp, LabelIntro.MouseUp, PanelTop.MouseUp, Me.MouseUp, Panel1.MouseUp

        _MouseButton = MouseButtons.None

    End Sub

    ''' <summary>
    ''' Brings the top panel above overlapping controls and repaints it and the form at once.
    ''' </summary>
    Private Sub picLogo_Click(sender As Object, e As EventArgs) Handles picLogo.Click

        PanelTop.Invalidate()
        PanelTop.BringToFront()
        PanelTop.Update()
        Me.Invalidate()
        Me.Update()

    End Sub

End Class
