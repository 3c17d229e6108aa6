''' <summary>
''' Dies ist die Behavior-Schnittstelle des eigenen Registrierungs-Formulars
''' Copy it in your application and do not change.
''' </summary>
Public Interface ISoftRegAuto_frmRegistration
    Event UnLock(sender As Object, e As EventArgs)

    ''' <remarks>Update the CultureInfo</remarks>
    Event OnLanguageChanged(e As EventArgs_String)

    Event Start As EventHandler

    ''' <summary>
    ''' This receives a full CultureInfo, not a two-letter code, and implementations update their
    ''' visible texts from it.
    ''' </summary>
    Sub RefreshText(culture As Globalization.CultureInfo)


End Interface
