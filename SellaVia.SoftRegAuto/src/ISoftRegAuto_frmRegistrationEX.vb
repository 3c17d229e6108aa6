''' <summary>
''' Dies ist die Behavior-Schnittstelle des eigenen Registrierungs-Formulars
''' Copy it in your application and do not change.
''' </summary>
Public Interface ISoftRegAuto_frmRegistrationEx
    Inherits ISoftRegAuto_frmRegistration
    ''' <summary>
    ''' This adds a cancel notification. Forms that implement only the base interface cannot report
    ''' a cancel.
    ''' </summary>
    Event OnRegistrationCancelled(sender As Object, e As EventArgs)




End Interface
