' Example: the host program's part of the registration, as the splash screen does it. It makes the
' licence engine (the stand-in of stubs/SellaVia.SoftReg), starts the registration library with
' InitAutoSoftReg (test server on this machine), then shows frmRegistration as called from the
' splash. The program ends when the form closes.
Imports System.Windows.Forms
Imports SellaVia.SoftReg
Imports SellaVia.SoftRegAuto

Module Program

    <STAThread>
    Sub Main()
        Dim softReg As IHDSoftReg = SRFactory.SoftReg("E2A", "<SOFTREG_KEY>")
        Console.WriteLine($"Licence valid: {softReg.CheckFromSettings()}, request key {softReg.Requestkey}")
        Using autoReg As New InitAutoSoftReg(softReg, "GARSARIX", New List(Of String), True, True)
            Dim registration As New frmRegistration(softReg, True, True)
            AddHandler registration.Start, Sub() Console.WriteLine("Start")
            AddHandler registration.OnRegistrationCancelled, Sub() Console.WriteLine("Registration cancelled: the program ends")
            Application.Run(registration)
        End Using
    End Sub

End Module
