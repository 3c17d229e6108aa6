Imports System.IO
Imports System.Windows.Forms
Imports SellaVia.SoftReg
Imports Xunit

''' <summary>
''' The jobs of the registration library that run without its main dialog, and the rules they rest
''' on.
''' </summary>
<Collection("web service")>
Public Class RegistrationLibraryTests

    ''' <summary>
    ''' Passed as the country list to each InitAutoSoftReg here; the tests add no entries to it.
    ''' </summary>
    Private Shared ReadOnly Countries As New List(Of String)

    <Fact>
    Public Sub InitAutoSoftReg_CreatesUserRegDatOnFirstUseAndRepairsADamagedOne()
        ' Runs on the single STA forms thread, because the constructor opens frmUserData and
        ' DialogDriver's Windows Forms timer only ticks on that thread's message loop.
        OnUiThread(
            Sub()
                PrepareUser()
                Dim file = HandleUserData.GetFileName_UserReg_Dat()
                ' With UserReg.dat gone, the constructor meets the first-use case; File.Delete
                ' does not throw when the file is already missing.
                IO.File.Delete(file)
                Using driver As New DialogDriver()
                    ' The empty Using block is deliberate: constructing and disposing the object
                    ' is the whole call under test.
                    Using New InitAutoSoftReg(Engine, "GARSARIX", Countries)
                    End Using
                    ' Opened gets a form's type the first time a tick sees that form, so this
                    ' proves the dialog appeared before the driver closed it.
                    Assert.Contains(GetType(frmUserData), driver.Opened)
                End Using
                Dim created = CType(HandleUserData.XMLDeSerialize(Of UserData)(file), UserData)
                Assert.True(ValidatingRegEx.TestGUID(created.GUID))
                Assert.Equal(Engine.Requestkey, created.RequestCode)

                ' The XML elements are left unclosed, so deserialising fails; the second
                ' construction must replace the file, and a new GUID (checked below) shows it was
                ' regenerated rather than kept.
                IO.File.WriteAllText(file, "<UserData><GUID>")
                Using driver As New DialogDriver()
                    Using New InitAutoSoftReg(Engine, "GARSARIX", Countries)
                    End Using
                End Using
                Dim repaired = CType(HandleUserData.XMLDeSerialize(Of UserData)(file), UserData)
                Assert.True(ValidatingRegEx.TestGUID(repaired.GUID))
                Assert.NotEqual(created.GUID, repaired.GUID)
            End Sub)
    End Sub

    <Fact>
    Public Sub InitAutoSoftReg_ReplacesAnInvalidUserIdAndKeepsTheUserData()
        OnUiThread(
            Sub()
                Dim data = PrepareUser("keep@example.com")
                ' A GUID that TestGUID rejects, so the constructor must replace it while keeping
                ' the e-mail address written by PrepareUser.
                data.GUID = "not-a-guid"
                HandleUserData.XMLSerialize(data, HandleUserData.GetFileName_UserReg_Dat())
                ' Variables in one Using are disposed in reverse order, so autoReg is disposed
                ' while the driver's timer still answers any dialog.
                Using driver As New DialogDriver(), autoReg As New InitAutoSoftReg(Engine, "GARSARIX", Countries)
                    Assert.True(ValidatingRegEx.TestGUID(autoReg.UserData.GUID))
                    Assert.Equal("keep@example.com", autoReg.UserData.Email)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub HandleUserData_SavesUserDataAndReadsThemBack()
        ' No forms are involved, so this test runs on the test thread.
        Dim file = Path.GetTempFileName()
        Dim data As New UserData With {.GUID = "0D6F5C1A-2B3C-4D5E-8F90-A1B2C3D4E5F6", .Email = "anna@example.com",
            .Firstname = "Anna", .Country = "AT", .Marketing = EnumAllowMarketing.No, .PlusKeyID = New List(Of String) From {"E2A"}}
        HandleUserData.XMLSerialize(data, file)
        Dim read = CType(HandleUserData.XMLDeSerialize(Of UserData)(file), UserData)
        ' Assert.Equal compares the two arrays element by element, so one call checks all four
        ' strings.
        Assert.Equal({data.GUID, "anna@example.com", "Anna", "AT"}, {read.GUID, read.Email, read.Firstname, read.Country})
        ' Marketing is read back through CType before comparison, which checks that the value No
        ' survives serialisation.
        Assert.Equal(EnumAllowMarketing.No, CType(read.Marketing, EnumAllowMarketing))
        Assert.Equal({"E2A"}, read.PlusKeyID)
    End Sub

    <Fact>
    Public Sub HandleUserData_ReadingADamagedFileGivesNothingAndReportsTheException()
        Dim file = Path.GetTempFileName()
        ' The root element is never closed, which makes the XML invalid.
        IO.File.WriteAllText(file, "<UserData>")
        Dim isException As Boolean
        ' isException starts False, so True proves the reader itself reported the failure while
        ' returning Nothing.
        Assert.Null(HandleUserData.XMLDeSerialize(Of UserData)(file, isException))
        Assert.True(isException)
    End Sub

    <Fact>
    Public Sub HandleDSGVO_WritesTheConsentAndReadsItBack()
        ' A singleton shared with PrepareUser and every other test; the assembly turns off
        ' parallel runs so that they do not overlap.
        Dim dsgvo = HandleDSGVO.GetInstance()
        dsgvo.DataDSGVO = New DSGVO_Data With {.IsConsentRegistration = True, .IsConsentMarketing = True, .IsDSGVOFormClosedViaAcceptedButton = True}
        Assert.True(dsgvo.Write_DSGVO_Data())
        ' The in-memory data is replaced before the read, so the asserted values can only come
        ' from the file.
        dsgvo.DataDSGVO = New DSGVO_Data
        dsgvo.Read_DSGVO_Data()
        Assert.True(dsgvo.DataDSGVO.IsConsentRegistration)
        Assert.True(dsgvo.DataDSGVO.IsConsentMarketing)
        ' IsConsentInformation was never set above, so it must round-trip as False.
        Assert.False(dsgvo.DataDSGVO.IsConsentInformation)
    End Sub

    <Fact>
    Public Sub HandleDSGVO_ADamagedFileIsRewrittenWithoutAnyConsent()
        Dim dsgvo = HandleDSGVO.GetInstance()
        ' This unclosed XML claims registration consent, but a damaged file must not be honoured.
        IO.File.WriteAllText(HandleDSGVO.GetFileName_DataDSGVO(), "<DSGVO_Data><IsConsentRegistration>true")
        dsgvo.Read_DSGVO_Data()
        Assert.False(dsgvo.DataDSGVO.IsConsentRegistration)
        ' Starting from Nothing, the next read must also end without consent, so the file left by
        ' the first read grants none.
        dsgvo.DataDSGVO = Nothing
        dsgvo.Read_DSGVO_Data()
        Assert.False(dsgvo.DataDSGVO.IsConsentRegistration)
    End Sub

    <Fact>
    Public Sub PlusKey_DecodesToItsProgramIdAndDaysAndHandlePlusKeyRecordsIt()
        Dim expires As New Date(2027, 3, 31)
        Dim requestKey = "ABCD-1234-1237"
        ' The inner PlusKey encodes program id "123" and the expiry into a plus key; the outer one
        ' decodes it against the request key.
        Dim plus As IPlusKeyPortable = New PlusKey(requestKey, New PlusKey("123", expires).GetPlusKey)
        Assert.True(plus.ProgramIdCheckOk)
        Assert.True(plus.CheckDigitOk)
        Dim authorisation = plus.Get_AuthorisationKeyFromPlusKey
        Assert.True(ValidatingRegEx.TestAnswerKey(authorisation))
        ' The hex digits are taken from index 3 and from indexes 5 to 7, with index 4 skipped. For
        ' 31 March 2027 there are 20908 days since 1970-01-01; minus 1 gives 20907, which is
        ' 0x51AB.
        Dim days = Convert.ToInt32(authorisation.Substring(3, 1) & authorisation.Substring(5, 3), 16)
        Assert.Equal((expires - New Date(1970, 1, 1)).Days - 1, days)

        ' A fresh UserData has no key, so HasKey is False until AddKey runs.
        Dim handler As IHandlePlusKey = New HandlePlusKey(New UserData, requestKey)
        Assert.True(handler.DataOk)
        Assert.False(handler.HasKey())
        handler.AddKey()
        ' AddKey writes UserReg.dat; a new handler built over the file's contents proves the key
        ' was recorded.
        Dim saved = CType(HandleUserData.XMLDeSerialize(Of UserData)(HandleUserData.GetFileName_UserReg_Dat()), UserData)
        Assert.True(New HandlePlusKey(saved, requestKey).HasKey())
    End Sub

    <Fact>
    Public Sub PlusKey_ForAnotherProgramOrMalformedIsRefused()
        ' Same request key, but the key is encoded for program id "124", so the program check
        ' fails and no authorisation key is produced.
        Dim otherProgram As IPlusKeyPortable = New PlusKey("ABCD-1234-1237", New PlusKey("124", New Date(2027, 3, 31)).GetPlusKey)
        Assert.False(otherProgram.ProgramIdCheckOk)
        Assert.Null(otherProgram.Get_AuthorisationKeyFromPlusKey)
        Dim malformed As IPlusKeyPortable = New PlusKey("ABCD-1234-1237", "XYZ+")
        Assert.False(malformed.ProgramIdCheckOk OrElse malformed.CheckDigitOk)
        ' A request key one character shorter than the valid one above makes DataOk False.
        Assert.False(New HandlePlusKey(New UserData, "ABCD-1234-123").DataOk)
    End Sub

    <Theory>
    <InlineData("<serial>3b14-e20k</serial>", True, "3B14-E20K")>
    <InlineData("<serial>3B14+E20K</serial>", False, "3B14+E20K")>
    <InlineData("<error>isNotValidchooseProgramGARSARIX 2</error>", False, "GARSARIX 2")>
    <InlineData("<error>something else</error>", False, "something else")>
    <InlineData("", False, "")>
    Public Sub ErrorHandling_TrustsOnlyASerialInTheAnswerKeyLayout(Answer As String, Success As Boolean, ResultContains As String)
        ' Result is checked with Contains, so the empty-answer case only constrains Success. The
        ' first case shows that a lowercase serial is accepted and reported in upper case.
        Dim evaluation As New ErrorHandling(Answer, "GARSARIX", "1.0")
        Assert.Equal(Success, evaluation.Success)
        Assert.Contains(ResultContains, evaluation.Result)
    End Sub

    <Fact>
    Public Sub EmailRequest_WithoutAMailProgramSavesTheOfflineRequestText()
        OnUiThread(
            Sub()
                Dim data = PrepareUser()
                Dim file = Path.Combine(Path.GetTempPath(), "RegistrationRequest.txt")
                IO.File.Delete(file)
                Dim searchPath = Environment.GetEnvironmentVariable("PATH")
                ' An empty PATH leaves no mail program to start, which drives the library to its
                ' offline text-file path.
                Environment.SetEnvironmentVariable("PATH", "")
                Try
                    Using driver As New DialogDriver()
                        ' The timer calls this handler when the dialog opens; it types the target
                        ' path and accepts.
                        driver.Handle(Of frmDataTextRequest)(
                            Sub(dialog)
                                Find(Of TextBox)(dialog, "txtFilePath").Text = file
                                dialog.AcceptButton.PerformClick()
                            End Sub)
                        EmailHandling.SendEmailWithRequestForRegistration(data, New UserDataEx, "GARSARIX", Engine, False)
                        ' StartsWith is used because the failure message goes on past the resource
                        ' text.
                        Assert.Contains(driver.Messages, Function(m) m.StartsWith(Text("CreatingEMailFailed")))
                        Assert.Contains(String.Format(Text("Msg_OfflineRequestFileSaved"), Environment.NewLine, file), driver.Messages)
                    End Using
                Finally
                    ' Restored in Finally so that a failed assertion cannot leave later tests in
                    ' the process without a PATH.
                    Environment.SetEnvironmentVariable("PATH", searchPath)
                End Try
                Dim request = IO.File.ReadAllText(file)
                Assert.Contains(Engine.Requestkey, request)
                Assert.Contains(data.GUID, request)
            End Sub)
    End Sub

    <Fact>
    Public Sub Verify_RefusesATypedAnswerKey()
        OnUiThread(
            Sub()
                Using driver As New DialogDriver()
                    Dim check As New Verify(Engine)
                    ' A well-formed answer key typed in is refused, and the driver records exactly
                    ' one message box, built from the two check-digit texts.
                    Assert.False(check.Verify("3b14-e20k"))
                    Assert.Equal({Text("Msg_SoftReg_Check_CheckDigit_0") & Environment.NewLine & Text("Msg_SoftReg_Check_CheckDigit_1")}, driver.Messages)
                    Assert.False(check.Verify("GeneralKey"))
                    Assert.False(check.IsClassicGeneralKey)
                End Using
            End Sub)
    End Sub

End Class
