''' <summary>
''' Shows a data privacy statement in a dialog that the user can drag by the form body, bottom panel
''' or header panels. OnLoad centres the form on the primary screen and fills the label, and OK
''' closes it. The mouse handlers share _MouseButton and _CurrentPosition: MouseDown records the
''' button and the cursor's offset from the form's corner, MouseMove repositions the form while the
''' left button is held, and MouseUp clears the button to end the drag.
''' </summary>
Public Class frmDataPrivacy

    Private _CurrentPosition As New Point
    Private _MouseButton As New MouseButtons
    Private _dr As DialogResult

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Integer division centres the form on the primary screen's full bounds; for example, a
        ' 1920-wide screen and a 600-wide form give Left = 660.
        Me.Location = New Point((Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2, (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2)
        Me.lblDataPrivacyContent.Text = String.Format(My.Resources.DataPrivacyStatement, System.Environment.NewLine)

        ' Clicking OK therefore hands DialogResult.OK to a caller that opened the form modally.
        Me.btnOK.DialogResult = DialogResult.OK

    End Sub

#Region "Mover"
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseDown(ByVal Sender As Object,
                ByVal e As MouseEventArgs) Handles Me.MouseDown, PanelBottom.MouseDown,
                PanelBottom.MouseDown, PanelHeader.MouseDown, PanelHeaderText.MouseDown
        _MouseButton = e.Button
        Update()
        ' Stores the offset of the cursor from the form's corner so the same point stays under the
        ' cursor while dragging; for example, cursor (500,300) and form (400,250) give (100,50).
        With _CurrentPosition
            .X = Cursor.Position.X - Me.Left
            .Y = Cursor.Position.Y - Me.Top
        End With
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseMove(ByVal Sender As Object,
                            ByVal e As MouseEventArgs) Handles Me.MouseMove, PanelBottom.MouseMove,
                            PanelBottom.MouseMove, PanelHeader.MouseMove, PanelHeaderText.MouseMove
        Select Case _MouseButton
            Case MouseButtons.Left
                ' With that offset, a cursor moved to (520,310) places the form at (420,260).
                Me.Top = Cursor.Position.Y - _CurrentPosition.Y
                Me.Left = Cursor.Position.X - _CurrentPosition.X
                Update()
            Case MouseButtons.None
                Update()
        End Select
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseUp(ByVal Sender As Object,
                    ByVal e As MouseEventArgs) Handles Me.MouseUp, PanelBottom.MouseUp,
                    PanelBottom.MouseUp, PanelHeader.MouseUp, PanelHeaderText.MouseUp

        ' Resetting to None stops later MouseMove events from moving the form.
        _MouseButton = MouseButtons.None
    End Sub
#End Region

    Private Sub PanelHeaderText_Paint(sender As Object, e As PaintEventArgs) Handles PanelHeaderText.Paint

    End Sub
End Class
