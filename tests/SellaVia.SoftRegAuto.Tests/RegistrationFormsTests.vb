Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports SellaVia.SoftReg
Imports Xunit

''' <summary>
''' The registration forms, opened under Xvfb and driven through their controls as a user would.
''' </summary>
<Collection("web service")>
Public Class RegistrationFormsTests

    ''' <summary>Does the host's part, with the web service stand-in as the server, and shows the
    ''' registration dialog.</summary>
    Friend Shared Function OpenRegistration(Driver As DialogDriver, SoftReg As IHDSoftReg, FromSplash As Boolean) As frmRegistration
        ' The empty Using block only runs the constructor, with the same arguments as the example
        ' host program, and disposes the object at once. The form is created after it.
        Using New InitAutoSoftReg(SoftReg, "GARSARIX", New List(Of String), True, True)
        End Using
        Dim form As New frmRegistration(SoftReg, FromSplash, True)
        Driver.Leave(form)
        form.Show()
        ' Shown forms are waited for until they are visible, so later control lookups see a
        ' finished layout.
        Assert.True(Driver.WaitUntil(Function() form.Visible))
        Return form
    End Function

    <Fact>
    Public Sub Registration_ShowsTheLicenceState()
        OnUiThread(
            Sub()
                PrepareUser()
                Dim softReg = SRFactory.SoftReg("E2A", "test")
                Using driver As New DialogDriver(), form = OpenRegistration(driver, softReg, False)
                    Assert.Equal(Text("Info_IsExpiredNeedOfActivation"), Find(Of Label)(form, "lblHeader_1").Text)
                    Assert.Equal(String.Format(Text("Term_RemainingDays"), 0), Find(Of Label)(form, "RemainingDaysValue").Text)
                    Assert.Equal(softReg.Requestkey, Find(Of TextBox)(form, "txtRequestKey_").Text)
                    Assert.False(Find(Of Button)(form, "btnOk").Enabled)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Registration_OpensUserDataConsentPrivacyWarningSettingsAndLanguages()
        OnUiThread(
            Sub()
                PrepareUser()
                Using driver As New DialogDriver(), form = OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), False)
                    ' Registered before the clicks: when frmDSGVO opens, the handler presses its
                    ' accept button, so that the dialog closes and the loop goes on.
                    driver.Handle(Of frmDSGVO)(Sub(dialog) Find(Of Button)(dialog, "btnReadAndUnderstood").PerformClick())
                    For Each name In {"btnDSVGO", "btnDataPrivacy", "btnSettings"}
                        Find(Of Button)(form, name).PerformClick()
                    Next
                    Dim tabs = Find(Of TabControl)(form, "TabControl1")
                    tabs.SelectedTab = Find(Of TabPage)(form, "TabPage3")
                    Find(Of Button)(form, "btnEditUserData").PerformClick()
                    tabs.SelectedTab = Find(Of TabPage)(form, "TabPage4")
                    Find(Of Button)(form, "btnLanguage").PerformClick()
                    ' The order follows the clicks: privacy consent, data privacy, settings
                    ' (frmLimitRequest) and user data. btnLanguage opens no form; it shows the
                    ' panel checked below.
                    Assert.Equal({GetType(frmDSGVO), GetType(frmDataPrivacy), GetType(frmLimitRequest), GetType(frmUserData)}, driver.Opened)
                    Dim languages = Find(Of Panel)(form, "Panel_Language")
                    Assert.True(languages.Visible)
                    Assert.Single(languages.Controls.OfType(Of frmLanguageSelector)())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Registration_OnlineRequestReachesTheStandInServerAndShowsItsRefusal()
        OnUiThread(
            Sub()
                PrepareUser()
                Using driver As New DialogDriver(), form = OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), False)
                    Find(Of Button)(form, "btnRequestOnline").PerformClick()
                    ' Any message starting with the not-in-database text counts, since it carries
                    ' the program id from positions 10 to 12 of the request key.
                    Assert.True(driver.WaitUntil(Function() driver.Messages.Any(Function(m) m.StartsWith(Text("Msg_Error_ProgramNotInDB_0"))), 30))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Registration_CancelFromTheSplashWhenTheLicenceRanOutEndsTheProgram()
        OnUiThread(
            Sub()
                PrepareUser()
                Dim cancelled As Boolean
                Using driver As New DialogDriver()
                    Dim form = OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), True)
                    ' The handler is added after the form opens; the cancel click must still raise
                    ' the event.
                    AddHandler form.OnRegistrationCancelled, Sub() cancelled = True
                    ' Opened from the splash, the Ok button is labelled Start.
                    Assert.Equal(Text("Term_Start"), Find(Of Button)(form, "btnOk").Text)
                    Find(Of Button)(form, "btnCancel").PerformClick()
                    Assert.True(cancelled)
                    Assert.True(form.IsDisposed)
                    ' No open forms are left, so a message loop started with this form would end
                    ' and the program with it.
                    Assert.Empty(Application.OpenForms)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub UserData_RefusesAnEmptyOrMalformedEmailAndSavesValidData()
        OnUiThread(
            Sub()
                PrepareUser()
                Using driver As New DialogDriver(),
                      form As New frmUserData(New UserData With {.GUID = CommonData.Generate_GUID(Logging.GetInstance()), .Country = "DE"}, New UserDataEx, New List(Of String))
                    driver.Leave(form)
                    form.Show()
                    Dim email = Find(Of TextBox)(form, "txtval_Email"), apply = Find(Of Button)(form, "btnApply"), ok = Find(Of Button)(form, "btnOk")
                    ' Both an empty address and one without a top-level domain must leave Ok
                    ' disabled. The second argument of Assert.False names the input that failed.
                    For Each wrong In {"", "user@example"}
                        email.Text = wrong
                        apply.PerformClick()
                        Assert.False(ok.Enabled, wrong)
                    Next
                    email.Text = "new@example.com"
                    Find(Of TextBox)(form, "txtval_Town").Text = "Linz"
                    apply.PerformClick()
                    Assert.True(ok.Enabled)
                    ok.PerformClick()
                    Dim saved = CType(HandleUserData.XMLDeSerialize(Of UserData)(HandleUserData.GetFileName_UserReg_Dat()), UserData)
                    ' The country is not edited, so "DE" from the UserData passed in must be
                    ' saved.
                    Assert.Equal({"new@example.com", "Linz", "DE"}, {saved.Email, saved.Town, saved.Country})
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub DSGVO_ClosesOnlyThroughItsButtonAndSavesTheConsent()
        OnUiThread(
            Sub()
                PrepareUser(Consent:=False)
                Using driver As New DialogDriver(), form As New frmDSGVO(New DSGVO_Data)
                    driver.Leave(form)
                    form.Show()
                    ' A condition that is never true makes WaitUntil a pause of the given limit,
                    ' with messages still handled.
                    driver.WaitUntil(Function() False, 1)
                    form.Close()
                    ' Close alone must not hide the form; only the accept button may close it.
                    Assert.True(form.Visible)
                    Find(Of CheckBox)(form, "chkConsentRegistration").Checked = True
                    Find(Of Button)(form, "btnReadAndUnderstood").PerformClick()
                    Assert.True(driver.WaitUntil(Function() Not form.Visible))
                End Using
                ' Clearing the held data makes Read_DSGVO_Data load the saved consent from
                ' storage.
                HandleDSGVO.GetInstance().DataDSGVO = Nothing
                HandleDSGVO.GetInstance().Read_DSGVO_Data()
                Assert.True(HandleDSGVO.GetInstance().DataDSGVO.IsConsentRegistration)
                Assert.True(HandleDSGVO.GetInstance().DataDSGVO.IsDSGVOFormClosedViaAcceptedButton)
            End Sub)
    End Sub

    <Fact>
    Public Sub LimitRequest_AcceptsThreeToThirtyDaysAndRefusesOthers()
        OnUiThread(
            Sub()
                PrepareUser()
                Dim settings As New UserDataEx
                Using driver As New DialogDriver(), form As New frmLimitRequest(settings)
                    driver.Leave(form)
                    form.Show()
                    ' Right after opening, chkPrompt is disabled. Unticking chkAutoLimit then
                    ' enables the day box that is tested below.
                    Assert.False(Find(Of CheckBox)(form, "chkPrompt").Enabled)
                    Find(Of CheckBox)(form, "chkAutoLimit").Checked = False
                    Dim days = Find(Of TextBox)(form, "txtLimit"), ok = Find(Of Button)(form, "btnOK")
                    ' OnMouseLeave is protected, so it is reached by reflection to raise the
                    ' mouse-leave event on the day box. The test expects the form to check the
                    ' value there.
                    Dim leave = GetType(Control).GetMethod("OnMouseLeave", BindingFlags.Instance Or BindingFlags.NonPublic)
                    ' The bounds 3 and 30 are accepted and the values 2 and 31 just outside them
                    ' are refused. The last entry, 12, is the value that Ok saves.
                    For Each entry In {("2", False), ("31", False), ("3", True), ("30", True), ("12", True)}
                        days.Text = entry.Item1
                        leave.Invoke(days, {EventArgs.Empty})
                        Assert.Equal(entry.Item2, ok.Enabled)
                    Next
                    ok.PerformClick()
                End Using
                Assert.Equal(12, settings.LimitDaysUserDefined)
                Assert.True(settings.IsLimitUserDefined)
            End Sub)
    End Sub

    <Fact>
    Public Sub LanguageSelector_SwitchesTheCulture()
        OnUiThread(
            Sub()
                PrepareUser()
                Dim changed As String = Nothing
                AddHandler GlobalEnvironment.GetInstance().OnLanguageChanged, Sub(e) changed = e.String_Value
                Using form As New frmLanguageSelector(New List(Of String) From {"de-DE"})
                    form.Show()
                    ' Only "de-DE" is offered, so the French button is disabled.
                    Assert.False(Find(Of Button)(form, "btnFR").Enabled)
                    Find(Of Button)(form, "btnDe").PerformClick()
                End Using
                Assert.Equal("de-DE", Thread.CurrentThread.CurrentUICulture.Name)
                Assert.Equal("de-DE", changed)
            End Sub)
    End Sub

    <Fact>
    Public Sub DataPrivacy_ShowsTheStatement()
        OnUiThread(
            Sub()
                Using form As New frmDataPrivacy()
                    form.Show()
                    Assert.Equal(String.Format(Text("DataPrivacyStatement"), Environment.NewLine), Find(Of TextBox)(form, "lblDataPrivacyContent").Text)
                    Find(Of Button)(form, "btnOK").PerformClick()
                    Assert.False(form.Visible)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub LanguageSelector_EnablesTheLanguageWhoseSatelliteFolderStandsBesideTheLibrary()
        OnUiThread(
            Sub()
                PrepareUser()
                ' FindLanguage must find the German satellite folder beside the library.
                Dim found = New FindLanguage().Result
                Assert.Contains("de-DE", found)
                Using form As New frmLanguageSelector(found)
                    form.Show()
                    Assert.True(Find(Of Button)(form, "btnDe").Enabled)
                    Assert.False(Find(Of Button)(form, "btnFR").Enabled)
                    Find(Of Button)(form, "btnDe").PerformClick()
                End Using
                ' The invariant culture reads the neutral English text directly, as a reference
                ' that is independent of the current UI culture.
                Dim english = New System.Resources.ResourceManager("SellaVia.SoftRegAuto.Resources", GetType(UserData).Assembly) _
                    .GetString("Term_RemainingDays", Globalization.CultureInfo.InvariantCulture)
                ' After the switch to German, the same resource reads differently, so the
                ' satellite resources were loaded.
                Assert.NotEqual(english, Text("Term_RemainingDays"))
                ' After German, English is offered again (each opening of the language panel makes a new
                ' selector) and shows the neutral English texts.
                Using form As New frmLanguageSelector(found)
                    form.Show()
                    Find(Of Button)(form, "btnGb").PerformClick()
                End Using
                Assert.Equal("en-GB", Thread.CurrentThread.CurrentUICulture.Name)
                Assert.Equal(english, Text("Term_RemainingDays"))
            End Sub)
    End Sub

End Class
