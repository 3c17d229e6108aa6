''' <summary>
''' The registration dialog (frmRegistration) as a WPF element, for a WPF window such as the
''' splash screen. InitializeComponent places the dialog in the element; OkStart is raised when the
''' dialog's Start is, Canceling when the registration is cancelled.
''' </summary>
Public Class RegistrationControl
    Inherits System.Windows.Controls.UserControl

    Public Event OkStart As EventHandler
    Public Event Canceling As EventHandler

    Private ReadOnly _Registration As frmRegistration

    Public Sub New(SoftReg As IHDSoftReg, CallingFromSplash As Boolean, UseTestServer As Boolean, SystemHasEmailClient As Boolean, NoGracePeriod As Boolean, ProgramName3rdParty As String)
        _Registration = New frmRegistration(SoftReg, CallingFromSplash, UseTestServer, SystemHasEmailClient, NoGracePeriod, ProgramName3rdParty)
        AddHandler _Registration.Start, Sub(sender, e) RaiseEvent OkStart(Me, e)
        AddHandler _Registration.OnRegistrationCancelled, Sub(sender, e) RaiseEvent Canceling(Me, e)
    End Sub

    ''' <summary>Docks the dialog in a panel that a WindowsFormsHost holds, sized as the dialog, and shows it.</summary>
    Public Sub InitializeComponent()
        Dim panel As New System.Windows.Forms.Panel With {.Size = _Registration.Size}
        frmRegistration.DockWinInControl(_Registration, panel)
        Width = panel.Width
        Height = panel.Height
        Content = New System.Windows.Forms.Integration.WindowsFormsHost With {.Child = panel}
        _Registration.Show()
    End Sub
End Class
