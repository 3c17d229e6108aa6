' Edits the limit settings of a UserDataEx in a draggable dialog: whether the check limit is
' automatic, the user-defined days, and whether to prompt before a check. The constructor stores
' the object and attaches a digit-only key filter to the limit box. Load copies the settings into
' the controls and then sets the flag that lets the checkbox handler toggle the dependent
' controls. OK writes the controls back into the stored object; Cancel closes without writing.
' Leaving the limit box flags values outside 3 to 30 and disables OK.
#Region " Imports "

Imports System.Security
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design


#End Region

Public Class frmLimitRequest
    ''' <summary>
    ''' Stays False until Load has filled the controls, so the checkbox handler ignores changes made
    ''' during loading.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' OK writes into this object; Cancel leaves it untouched.
    ''' </summary>
    Private _UserDataEx As UserDataEx

#Region "New"

    Public Sub New(ByVal UserDataEx_ As UserDataEx)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _UserDataEx = UserDataEx_
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        lblInfo.Text = My.Resources.Info_Maturity
        AllowNumeric(txtLimit, True)

        Me.BringToFront()

    End Sub

#End Region

#Region "Method"

    Private Sub frmLimitRequest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centers on the primary screen with integer division: a 1920-wide screen and 400-wide
        ' form give X = 760.
        Me.Location = New Point((Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2, (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2)
        If _UserDataEx IsNot Nothing Then
            ' The checkbox means automatic, so it shows the inverse of IsLimitUserDefined.
            chkAutoLimit.Checked = Not _UserDataEx.IsLimitUserDefined
            chkPrompt.Checked = _UserDataEx.PromtUserBeforeCheck
            txtLimit.Text = _UserDataEx.LimitDaysUserDefined.ToString
            txtLimit.Enabled = _UserDataEx.IsLimitUserDefined
            lblDaysBetweenCheck.Enabled = _UserDataEx.IsLimitUserDefined
            chkPrompt.Enabled = _UserDataEx.IsLimitUserDefined
        End If
        _isInitialized = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If _UserDataEx IsNot Nothing Then
            Dim value As Integer
            ' Only parsable text replaces the stored days; empty text keeps the previous value
            ' while the checkbox settings below are still saved.
            If Integer.TryParse(txtLimit.Text, value) Then
                _UserDataEx.LimitDaysUserDefined = CInt(value.ToString)
            Else
                ' unsuccessful
            End If
            _UserDataEx.IsLimitUserDefined = Not chkAutoLimit.Checked
            _UserDataEx.PromtUserBeforeCheck = chkPrompt.Checked
        End If
        Me.Close()
    End Sub

#Region " Mouse down,move,up Handle"

    Private _CurrentPosition As New Point
    Private _MouseButton As MouseButtons = MouseButtons.None

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub OnMouseDown(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown, lblTop.MouseDown
        ' Remembers which button started the gesture, since MouseMove drags only for the left
        ' button.
        _MouseButton = e.Button
        Me.Update()
        ' Stores the cursor's offset inside the form: cursor at (500,300) with the form at
        ' (450,280) gives (50,20).
        _CurrentPosition.X = Cursor.Position.X - Me.Left
        _CurrentPosition.Y = Cursor.Position.Y - Me.Top
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub OnMouseMove(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove, lblTop.MouseMove
        Select Case _MouseButton
            Case MouseButtons.Left
                ' Subtracting the stored offset keeps the same point of the form under the cursor
                ' while dragging.
                Me.Top = Cursor.Position.Y - _CurrentPosition.Y
                Me.Left = Cursor.Position.X - _CurrentPosition.X
                Me.Update()
            Case MouseButtons.None
                Me.Update()
            Case Else
        End Select
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub OnMouseUp(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp, lblTop.MouseUp
        ' Releasing any button ends the drag.
        _MouseButton = MouseButtons.None
    End Sub

#End Region

    Private Sub chkAutoLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoLimit.CheckedChanged
        ' Load sets chkAutoLimit.Checked, which raises this event; the guard skips it, so Load
        ' sets the enabled state of the dependent controls itself.
        If Not _isInitialized Then Return
        Select Case chkAutoLimit.Checked
            Case False
                txtLimit.Enabled = True
                lblDaysBetweenCheck.Enabled = True
                chkPrompt.Enabled = True
            Case True
                txtLimit.Enabled = False
                lblDaysBetweenCheck.Enabled = False
                chkPrompt.Enabled = False
            Case Else
        End Select
    End Sub

    Sub AllowNumeric(ByVal T As System.Windows.Forms.TextBox, ByVal allow As Boolean)
        If T IsNot Nothing Then
            If allow Then
                ' Each call with True attaches another handler, so repeated calls would filter
                ' each key more than once.
                AddHandler T.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf CheckKeyPress)
            Else
                RemoveHandler T.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf CheckKeyPress)
            End If
        End If
    End Sub

    ' global event handler for textboxes
    Private Sub CheckKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' if key is a tab or backspace then return
        Select Case e.KeyChar
            ' Tab and backspace pass through so navigation and deletion keep working.
            Case Microsoft.VisualBasic.ChrW(Keys.Tab), ControlChars.Back
                '' do nothing
            Case ControlChars.Cr
                ' Enter is swallowed and replaced by Tab then Enter, so focus leaves the box,
                ' running the LostFocus validation, before Enter reaches the next control.
                e.Handled = True
                SendKeys.Send("{TAB}")
                SendKeys.Send("{ENTER}")
            ' Keys.D0 to Keys.D9 have the same codes as the characters "0" to "9", so this range
            ' accepts exactly the digits.
            Case Microsoft.VisualBasic.ChrW(Keys.D0) To Microsoft.VisualBasic.ChrW(Keys.D9)
                '' do nothing
            Case Else
                ''not tab,not backspace,not digit
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Runs on LostFocus and MouseLeave, not on the Validated event.
    ''' </summary>
    Private Sub txtLimit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLimit.LostFocus, txtLimit.MouseLeave
        Dim value As Integer
        If Not Integer.TryParse(txtLimit.Text, value) Then
            ' Text that does not parse, such as an empty box, clears the error and leaves OK
            ' enabled.
            ErrorProvider.SetError(Me.txtLimit, String.Empty)
        ElseIf value < 3 Or value > 30 Then
            ErrorProvider.SetError(Me.txtLimit, My.Resources.ToolTip_AllowedRange)
        Else
            ErrorProvider.SetError(Me.txtLimit, String.Empty)
        End If
        ' OK is enabled exactly when no error text is set on the box.
        If ErrorProvider.GetError(Me.txtLimit) <> String.Empty Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If
    End Sub

#End Region

End Class
