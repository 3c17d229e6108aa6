Imports System.Net
Imports System.Windows.Forms
Imports SellaVia.SoftReg
Imports Xunit

''' <summary>
''' Rules of the registration library that were seen broken in use, driven through its forms and
''' classes as the splash joins them.
''' </summary>
<Collection("web service")>
Public Class RegistrationFaultsTests

    ''' <summary>
    ''' The wrong check character must lead to the expired message, not the check-digit refusal. The
    ''' valid key must lead to the refusal alone, and IsOk must stay False. A later online request
    ''' must not claim that the program was activated with the plus key.
    ''' </summary>
    <Fact>
    Public Sub Registration_APlusKeyCountsOnlyWithItsOwnCheckCharacterAndAnActivationThatSucceeded()
        OnUiThread(
            Sub()
                PrepareUser()
                Dim softReg = SRFactory.SoftReg("E2A", "test")
                Dim plusKey = New PlusKey("E2A", New Date(2027, 3, 31)).GetPlusKey
                ' The refusal is one message: the two resource texts joined by a newline, so a
                ' match needs both parts in this order.
                Dim refusal = Text("Msg_SoftReg_Check_CheckDigit_0") & Environment.NewLine & Text("Msg_SoftReg_Check_CheckDigit_1")
                Using driver As New DialogDriver(), form = RegistrationFormsTests.OpenRegistration(driver, softReg, False)
                    Dim code = Find(Of TextBox)(form, "txtAuthoristaionCode"), activate = Find(Of Button)(form, "btnActivate")
                    ' Keeps the first eight characters and replaces the last with one that surely
                    ' differs: "Y" if the key ends in "Z", else "Z". Only the check character is
                    ' then wrong.
                    code.Text = plusKey.Substring(0, 8) & If(plusKey.EndsWith("Z"), "Y", "Z")
                    activate.PerformClick()
                    Assert.Contains(Text("Msg_SoftReg_Check_Expired_0"), driver.Messages)
                    Assert.DoesNotContain(refusal, driver.Messages)

                    driver.Messages.Clear()
                    code.Text = plusKey
                    activate.PerformClick()
                    Assert.Equal({refusal}, driver.Messages)
                    Assert.False(softReg.IsOk)

                    Find(Of Button)(form, "btnRequestOnline").PerformClick()
                    Assert.True(driver.WaitUntil(Function() driver.Messages.Any(Function(m) m.StartsWith(Text("Msg_Error_ProgramNotInDB_0"))), 30))
                    ' The refused plus key must not be reported as an activation when the online
                    ' request follows.
                    Assert.DoesNotContain(String.Format(Text("Msg_Info_ProgramWasActivatedWithPlusKey"), Environment.NewLine, Text("Msg_Question_WantRequestNewCodeOnline")), driver.Messages)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Registration_FromTheSplashRequestsOnlyWhenAllowedAndOnlyOnce()
        OnUiThread(
            Sub()
                PrepareUser(UseWebservice:=False)
                Using driver As New DialogDriver(), form = RegistrationFormsTests.OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), True)
                    ' With the web service not allowed, no server answer may arrive within the
                    ' limit, so the dialog opened from the splash sent no request.
                    Assert.False(driver.WaitUntil(Function() driver.Messages.Any(Function(m) m.StartsWith(Text("Msg_Error_ProgramNotInDB_0"))), 8))
                End Using

                ' Asked before each check, with 3 days or fewer left the request runs unasked, and
                ' without consent it is refused once.
                PrepareUser(Consent:=False)
                ' Written to the extended user data file before the dialog opens, so the dialog
                ' finds the setting when it starts.
                HandleUserData.XMLSerialize(New UserDataEx With {.PromtUserBeforeCheck = True}, HandleUserData.GetFileName_UserRegDatEx())
                Using driver As New DialogDriver(), form = RegistrationFormsTests.OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), True)
                    Dim noConsent = String.Format(Text("Msg_NoRegistrationWithoutConsent"), Environment.NewLine)
                    Assert.Single(driver.Messages.Where(Function(m) m = noConsent))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub UserData_AChangeAfterApplyHandsOkBackToApply()
        OnUiThread(
            Sub()
                PrepareUser()
                Using driver As New DialogDriver(),
                      form As New frmUserData(New UserData With {.GUID = CommonData.Generate_GUID(Logging.GetInstance()), .Country = "DE"}, New UserDataEx, New List(Of String))
                    driver.Leave(form)
                    form.Show()
                    Dim email = Find(Of TextBox)(form, "txtval_Email"), country = Find(Of ComboBox)(form, "cboCountry")
                    Dim apply = Find(Of Button)(form, "btnApply"), ok = Find(Of Button)(form, "btnOk")
                    email.Text = "first@example.com"
                    apply.PerformClick()
                    ' "first@example" has no dot and top-level domain, so TestEmail rejects it. Ok
                    ' must be off and Apply on until valid data is applied.
                    email.Text = "first@example"
                    Assert.Equal({False, True}, {ok.Enabled, apply.Enabled})

                    email.Text = "second@example.com"
                    apply.PerformClick()
                    ' Any edit after Apply, here of the country, takes Ok away again until Apply
                    ' is pressed once more.
                    country.SelectedIndex = country.Items.IndexOf("Austria")
                    Assert.Equal({False, True}, {ok.Enabled, apply.Enabled})
                    apply.PerformClick()
                    ok.PerformClick()
                    Dim saved = CType(HandleUserData.XMLDeSerialize(Of UserData)(HandleUserData.GetFileName_UserReg_Dat()), UserData)
                    ' The combo shows "Austria" but the saved record holds the code "AT".
                    Assert.Equal({"second@example.com", "AT"}, {saved.Email, saved.Country})
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub BuildWebRequest_PostsEachValueSoThatItReadsBackAsTyped()
        Dim data As New UserData With {.GUID = "0D6F5C1A-2B3C-4D5E-8F90-A1B2C3D4E5F6", .Email = "anna@example.com",
            .Company = "Berger & Soehne GmbH", .Phone = "+43 732 123456", .Street = "Hauptplatz 1"}
        ' Pairs are split at every "=" and at every "&". A raw "&" in "Berger & Soehne" would cut
        ' the company name short, and a raw "+" would decode as a space. Reading each value back
        ' unchanged therefore proves that it was URL-encoded.
        Dim fields = New BuildWebRequest(data).RequestData.Split("&"c).Select(Function(pair) pair.Split("="c)).
            Where(Function(pair) pair.Length = 2).ToDictionary(Function(pair) pair(0), Function(pair) WebUtility.UrlDecode(pair(1)))
        Assert.Equal({"Berger & Soehne GmbH", "+43 732 123456", "Hauptplatz 1"}, {fields("company"), fields("telephone"), fields("street")})
    End Sub

    <Fact>
    Public Sub Registration_ACancelledOfflineRequestIsNotRecordedAsSent()
        OnUiThread(
            Sub()
                PrepareUser()
                Try
                    Using driver As New DialogDriver(), form = RegistrationFormsTests.OpenRegistration(driver, SRFactory.SoftReg("E2A", "test"), False)
                        Find(Of TabControl)(form, "TabControl1").SelectedTab = Find(Of TabPage)(form, "TabPage2")
                        Find(Of CheckBox)(form, "chkRegisterOffline").Checked = True
                        Find(Of Button)(form, "btnEmail").PerformClick()
                        Assert.Contains(GetType(frmDataTextRequest), driver.Opened)
                    End Using
                Finally
                    ' Resets the shared setting even if an assertion fails, so later tests do not
                    ' start in offline mode.
                    GlobalEnvironment.GetInstance().UserWantOfflineRequest = False
                End Try
                ' Reads the privacy data again from storage, so the assertion sees what was saved
                ' rather than the copy in memory.
                HandleDSGVO.GetInstance().Read_DSGVO_Data()
                Assert.False(HandleDSGVO.GetInstance().DataDSGVO.HasBeenSentToDalnono)
            End Sub)
    End Sub

End Class
