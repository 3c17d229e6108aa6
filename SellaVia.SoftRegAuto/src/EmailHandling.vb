' Builds registration-request and alert e-mails and hands them to the system's mail program as
' mailto URIs. When that fails, or when an offline request is wanted, the request is shown as
' plain text so it can be saved to a file. SendEmailWithRequestForRegistration is the entry point.
' It builds the body with BuildMailBody, encodes subject and body through EncodeMailtoPart, and
' launches the mail program through SendEmailWithRequestForRegistrationExtracted; on any failure
' it rebuilds the body in offline format for TrySaveRegistrationRequestToFile. Every method is
' Shared, and the Shared fields _EmailWasSend, _Error and STR_newLine carry state across those
' steps.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports SellaVia.SoftReg

Public Class EmailHandling

    ''' <summary>
    ''' Read once when the type is first used; every mailto URI built here, including
    ''' Alert_Dalnono's, is addressed to it.
    ''' </summary>
    Private Shared _TargetAdress As String = GlobalEnvironment.emailDalnonoSoftwareRegistration
    ''' <summary>
    ''' "%0d%0a" is a percent-encoded CR LF, which keeps line breaks inside a mailto URI.
    ''' BuildMailBody reassigns this Shared field on every call. Alert_Dalnono writes the
    ''' "%0d%0a" token directly.
    ''' </summary>
    Private Shared STR_newLine As String = "%0d%0a"
    ''' <summary>
    ''' Thirty underscores; the body always writes it twice through "{0}{0}", giving a 60-character
    ''' separator line.
    ''' </summary>
    Private Shared STR_line As String = New String("_"c, 30)

    ''' <summary>
    ''' Together with _Error, holds the outcome of the latest SendEmailWithRequestForRegistration
    ''' call; being Shared, both keep their values until that method resets them at its start.
    ''' </summary>
    Private Shared _EmailWasSend As Boolean
    Private Shared _Error As Boolean
    Private _log As Logging = Logging.GetInstance

    ''' <summary>
    ''' Supplies the Agent text written into the body, and receives the OnUserInfoSubmittedViaEmail_
    ''' call after a successful launch with a pending marketing change.
    ''' </summary>
    Private Shared WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance

    ''' <summary>
    ''' Plain-text contact summary with real CRLF breaks and no mailto encoding, passed to
    ''' MsgNoEmailClient on the no-mail-program path. Company, street and e-mail appear only when
    ''' filled, and the name only when Lastname is set, so a Firstname alone is dropped. The town
    ''' line needs both postcode and town, while country, request code, user ID and OS are always
    ''' written.
    ''' </summary>
    Private Shared Function BuildContentForTelephonRequest(_UserData As UserData) As String

        Dim sb As New Text.StringBuilder

        With sb
            If Not String.IsNullOrEmpty(_UserData.Company) Then
                .AppendLine(String.Format("{0} : {1}", My.Resources.Resources.Term_Email_Company, _UserData.Company))
            End If
            If Not String.IsNullOrEmpty(_UserData.Lastname) Then
                .AppendLine(String.Format("{0}    : {1} {2}", My.Resources.Resources.Term_Email_Name,
                                                                                                    _UserData.Firstname, _UserData.Lastname))
            End If
            If Not String.IsNullOrEmpty(_UserData.Street) Then
                .AppendLine(String.Format("{0}  : {1} ", My.Resources.Resources.Term_Email_Street,
                                                     _UserData.Street))
            End If
            If Not String.IsNullOrEmpty(_UserData.Postcode) AndAlso Not String.IsNullOrEmpty(_UserData.Town) Then
                .AppendLine(String.Format("{0}    : {1} {2}", My.Resources.Resources.Term_Email_Town, _UserData.Postcode, _UserData.Town))
            End If
            .AppendLine()

            If Not String.IsNullOrEmpty(_UserData.Email) Then
                .AppendLine(String.Format("{0}  : {1}", My.Resources.Resources.Term_Email_Email, _UserData.Email))
            End If

            .AppendLine(String.Format("{0} : {1}", My.Resources.Resources.Term_Email_Country, _UserData.Country))
            .AppendLine()

            .AppendLine(String.Format("{0}: {1}", My.Resources.Resources.Term_Email_RequestCode, _UserData.RequestCode))
            .AppendLine()

            .AppendLine(String.Format("{0}: {1}", My.Resources.Resources.Term_Email_UserID, _UserData.GUID))
            .AppendLine(String.Format("{0}      : {1}", "OS", CommonData.OperatingSystem))

        End With

        Return sb.ToString

    End Function

    ''' <summary>
    ''' A Win32Exception, raised when no mail program is registered, is passed on to the caller.
    ''' Any other exception becomes a False return.
    ''' </summary>
    Private Shared Function SendEmailWithRequestForRegistrationExtracted(_mailBody As String,
                                                                         _mailSubject As String,
                                                                         aMailApp As Process) As Boolean

        Try

            With aMailApp
                ' Example: subject "?subject=Request X" becomes "?subject=Request%20X" inside
                ' mailto:<address>?subject=...&body=...; a subject or body lacking its "?subject="
                ' or "&body=" prefix is inserted unencoded.
                .StartInfo.FileName = String.Format("mailto:{0}{1}{2}", _TargetAdress,
                                                    EncodeMailtoPart("?subject=", _mailSubject),
                                                    EncodeMailtoPart("&body=", _mailBody))
                ' Shell execution lets the operating system pass the mailto URI to the registered
                ' mail program; output redirection is only allowed without shell execution, so it
                ' stays False.
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
            End With

            Return True

        Catch ex As Win32Exception
            ' Rethrown so the caller can tell a missing mail program apart from other failures and
            ' show the alternative-request dialog.
            Throw
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Percent-encodes the text after the given prefix. Raw line breaks are dropped and the
    ''' "%0d%0a" line-break tokens are kept.
    ''' </summary>
    Private Shared Function EncodeMailtoPart(prefix As String, part As String) As String

        ' Null or empty text, or text without the expected prefix, comes back exactly as given.
        If String.IsNullOrEmpty(part) OrElse Not part.StartsWith(prefix, StringComparison.Ordinal) Then
            Return part
        End If

        ' The raw CR and LF from AppendLine are dropped so that only the "%0d%0a" tokens create
        ' line breaks in the composed mail.
        Dim text As String = part.Substring(prefix.Length).Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)

        ' EscapeDataString turns the "%" of each token into "%25", so tokens are restored
        ' afterwards. Example: "Hi%0d%0aYou" becomes "Hi%250d%250aYou", then "Hi%0d%0aYou"; a
        ' space becomes "%20".
        Return prefix & Uri.EscapeDataString(text).Replace("%250d%250a", "%0d%0a")

    End Function

    Private Shared Function InstalledOsCulture() As String

        ' Culture the operating system was installed with, e.g. "de-DE"; it can differ from the
        ' thread's current UI culture written beside it in the body.
        Return System.Globalization.CultureInfo.InstalledUICulture.ToString

    End Function

    ''' <summary>
    ''' Builds the request in one of two formats. For the URI (FormatAsOfflineRequest False) the
    ''' text starts with "&amp;body=" and breaks come from "%0d%0a" tokens, whose surrounding CRLFs
    ''' EncodeMailtoPart later strips. For the offline file it starts with a "mailto:" header,
    ''' STR_newLine is empty, and the CRLFs from AppendLine are the real breaks, so each
    ''' AppendLine(STR_newLine) becomes a blank line.
    ''' </summary>
    Private Shared Function BuildMailBody(_UserData As UserData,
                                          UserDataEx_ As UserDataEx,
                                          _SoftReg As IHDSoftReg,
                                          FlagEmailOnlineStatus As Boolean,
                                          FormatAsOfflineRequest As Boolean) As String

        If FormatAsOfflineRequest = True Then
            STR_newLine = String.Empty
        Else
            STR_newLine = "%0d%0a"
        End If

        Dim sb As New Text.StringBuilder

        With sb

            If FormatAsOfflineRequest = True Then
                .AppendLine(String.Format("mailto: {0}", GlobalEnvironment.emailDalnonoSoftwareRegistration))
                .AppendLine(" ")
            End If

            If FormatAsOfflineRequest = False Then
                ' This prefix is what lets EncodeMailtoPart recognise and encode the body.
                .Append("&body=")
            End If
            .AppendLine(My.Resources.Email_Body)
            .AppendLine(STR_newLine)
            .AppendLine(String.Format("{0}: {1} ", My.Resources.Term_Email_Email, _UserData.Email))
            .AppendLine(STR_newLine)

            If Not String.IsNullOrEmpty(_UserData.Lastname) Then
                .AppendLine(String.Format("{0}: {1} {2}", My.Resources.Term_Email_Name, _UserData.Firstname, _UserData.Lastname))
                .AppendLine(STR_newLine)
            End If
            .AppendLine(STR_newLine)

            .AppendLine(My.Resources.Email_DoNotChangeText)
            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
                .AppendLine(String.Format("{0}{0}", STR_line))
                .AppendLine(STR_newLine)
            Else
                .AppendLine(String.Format("{0}{0}", STR_line))
            End If

            .AppendLine(String.Format("{0}: {1}", My.Resources.Term_Email_RequestCode, _SoftReg.Requestkey.Trim))

            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
            End If

            ' Placeholders are filled out of order: {3} UI-Culture is _UserData.Language, {4}
            ' Current Culture is the thread's UI culture name, {2} OS Culture is the installed
            ' culture, and {5} Info is the marketing flag.
            .AppendLine(String.Format("{0}: {1} " &
                                        " UI-Culture: {3} " &
                                        "Current Culture: {4} " &
                                        " OS Culture: {2} " &
                                        "  Info [{5}]",
                                        My.Resources.Term_Email_Country,
                                        _UserData.Country,
                                        InstalledOsCulture(),
                                        _UserData.Language,
                                        System.Threading.Thread.CurrentThread.CurrentUICulture.Name,
                                        _UserData.Marketing))
            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
            End If

            .AppendLine(String.Format("{0}: {1}", My.Resources.Term_Email_UserID, _UserData.GUID.Trim))
            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
            End If

            .AppendLine(String.Format("{0}: {1}", "OS", CommonData.OperatingSystem()))
            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
            End If

            .AppendLine(String.Format("{0} Status Webservice: {1}", String.Format("{0}", _GlobalEnvironment.Agent), FlagEmailOnlineStatus))
            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
            End If

            If FormatAsOfflineRequest = False Then
                .AppendLine(STR_newLine)
                .AppendLine(String.Format("{0}{0}", STR_line))
                .AppendLine(STR_newLine)
            Else
                .AppendLine(String.Format("{0}{0}", STR_line))
            End If

            ' The newsletter choice is reported only while a changed marketing flag is still
            ' unsubmitted, the same condition under which SendEmailWithRequestForRegistration
            ' raises the submitted notification after a launch.
            If UserDataEx_.UserHasChangedMarketingFlag = True AndAlso
                UserDataEx_.ChangedMarketingInfoWasSubmittedToDalnono = False Then
                ' Only "1" and "0" produce a newsletter line; any other value writes nothing here,
                ' but the separator below is still added.
                Select Case _UserData.Marketing
                    Case "1"
                        .AppendLine(String.Format("{0}", My.Resources.Email_Yes_Newsletter))
                    Case "0"
                        .AppendLine(String.Format("{0}", My.Resources.Email_No_Newsletter))
                End Select
                If FormatAsOfflineRequest = False Then
                    .AppendLine(STR_newLine)
                    .AppendLine(String.Format("{0}{0}", STR_line))
                    .AppendLine(STR_newLine)
                Else
                    .AppendLine(String.Format("{0}{0}", STR_line))
                End If
            End If

        End With

        Return sb.ToString

    End Function

    ''' <summary>
    ''' With OfflineRequest False, builds the URI body and starts the mail program. With it True,
    ''' builds the plain-text body and offers to save it to a file. True when the mail program
    ''' started or the request was saved.
    ''' </summary>
    Public Shared Function SendEmailWithRequestForRegistration(_UserData As UserData,
                                                          UserDataEx_ As UserDataEx,
                                                          requestForProgramName As String,
                                                          _SoftReg As IHDSoftReg,
                                                          FlagEmailOnlineStatus As Boolean,
                                                          Optional NoEmailClient As Boolean = False,
                                                          Optional OfflineRequest As Boolean = False) As Boolean

        Dim MailBody As String = String.Empty

        ' _EmailWasSend and _Error are reset on every call, so only a failure in this call
        ' blocks the submission event.
        _EmailWasSend = False
        _Error = False

        Dim _mailSubject As String = String.Format("?subject={0} {1}", My.Resources.Email_Subject, requestForProgramName)

        If OfflineRequest = False Then

            Try

                MailBody = BuildMailBody(_UserData, UserDataEx_, _SoftReg, FlagEmailOnlineStatus, False)

                ' build a new email instance
                Using anEmailApp As New Process
                    ' A False result here (a non-Win32 failure during launch) sets _Error below,
                    ' which routes the request to the offline save.
                    _EmailWasSend = SendEmailWithRequestForRegistrationExtracted(MailBody, _mailSubject, anEmailApp)
                End Using
                If _EmailWasSend = True AndAlso
                    _Error = False Then
                    ' The notification is raised only after a successful launch and only for a
                    ' pending marketing change, matching the newsletter text BuildMailBody put in
                    ' the body.
                    If UserDataEx_.UserHasChangedMarketingFlag = True AndAlso
                        UserDataEx_.ChangedMarketingInfoWasSubmittedToDalnono = False Then
                        _GlobalEnvironment.OnUserInfoSubmittedViaEmail_()
                    End If
                Else
                    _Error = True
                End If


            Catch ex As Win32Exception

                ' Offers the alternative request with the contact summary; setting _Error then
                ' leads to the offline save below as well.
                MsgNoEmailClient(requestForProgramName,
                                 BuildContentForTelephonRequest(_UserData),
                                 _UserData.RequestCode, _SoftReg)
                _Error = True

            Catch ex As Exception

                ' Any other failure, for example inside BuildMailBody, is shown with the exception
                ' text and also routes to the offline save.
                MessageBox.Show(ex.Message,
                                 String.Format(My.Resources.MsgCaption_ErrorWhileSendingEmailForRegRequest, requestForProgramName),
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Error)
                _Error = True

            End Try

        End If
        ' A failed mail start (no mail program) also ends here, so the request is then built in
        ' offline format and offered for saving.
            If _Error = True Or
                OfflineRequest = True Then
                MailBody = String.Empty
                ' Rebuilt because the online body carries "&body=" and "%0d%0a" tokens that belong
                ' only in the URI.
                MailBody = BuildMailBody(_UserData, UserDataEx_, _SoftReg, FlagEmailOnlineStatus, True)
                ' The save runs first, so its dialog always appears on this path; if the user does
                ' not save, an earlier True from a launched mail program is kept.
                _EmailWasSend = TrySaveRegistrationRequestToFile(MailBody) OrElse _EmailWasSend
            End If
        Return _EmailWasSend
    End Function

    ''' <summary>
    ''' A null or empty body shows nothing. The confirmation and Explorer only follow when the
    ''' dialog reports a save, and only then is True returned.
    ''' </summary>
    Public Shared Function TrySaveRegistrationRequestToFile(_mailBody As String) As Boolean

        If Not String.IsNullOrEmpty(_mailBody) Then

            ' The form is shown modally; after ShowDialog returns, its Saved and FilePath values
            ' decide the confirmation, the Explorer call and the return value.
            Dim dlg As New frmDataTextRequest(_mailBody)

            dlg.ShowDialog()

            If dlg.Saved = True Then
                ' Message: Datei wurde gespeichert
                MessageBox.Show(
                        String.Format(My.Resources.Msg_OfflineRequestFileSaved, System.Environment.NewLine, dlg.FilePath),
                        My.Resources.Msg_OfflineRegistrationRequestTitle,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)

                Try
                    ' Any failure to open Explorer is ignored, so the return value still reflects
                    ' only the save.
                    Process.Start("explorer.exe", dlg.FilePath)
                Catch ex As Exception
                End Try

            End If
            Return dlg.Saved
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the "%0d%0a" line-break token directly, so the line breaks in this body do not
    ''' depend on the last BuildMailBody call.
    ''' </summary>
    Public Shared Sub Alert_Dalnono(AnswerFromWebservice As String,
                                   _ProgramName As String,
                                   _ProgramVersion As String)
        Dim _mailSubject As String = String.Format("?subject=Webservice Alert: {0} {1}", _ProgramName, _ProgramVersion)
        Dim _mailBody As String = String.Empty


        Dim sb As New Text.StringBuilder

        With sb
            ' The "&body=" prefix lets EncodeMailtoPart encode the body, where the AppendLine
            ' CRLFs are stripped, leaving the two "%0d%0a" breaks.
            .Append("&body=")
            .AppendLine(My.Resources.Email_TheAnswerCouldNotBeProcessed)
            .AppendLine("%0d%0a")
            .AppendLine(String.Format("{0} {1} {2}",
                                      _ProgramName, _ProgramVersion, AnswerFromWebservice))
            .AppendLine("%0d%0a")

            _mailBody = .ToString
        End With

        ' Unlike the registration request, there is no offline fallback here; a failure ends in a
        ' message box and nothing is reported back.
        Try

            ' build a new email instance
            Using anEmailApp As New Process
                With anEmailApp
                    .StartInfo.FileName = String.Format("mailto:{0}{1}{2}", _TargetAdress,
                                                        EncodeMailtoPart("?subject=", _mailSubject),
                                                        EncodeMailtoPart("&body=", _mailBody))
                    .StartInfo.UseShellExecute = True
                    .StartInfo.RedirectStandardOutput = False
                    .Start()
                End With
            End Using

        Catch ex As Win32Exception

            ' A Win32Exception from Start gets the same mail-creation-failed text MsgNoEmailClient
            ' uses, but without the Yes/No question.
            MessageBox.Show(My.Resources.CreatingEMailFailed,
                           My.Resources.MsgBox_Caption,
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Error)

        Catch ex As Exception

            MessageBox.Show(ex.Message,
                String.Format("{0} - Problem with sending an e-mail to Dalnono", _ProgramName),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the mail-creation error together with a Yes/No question about requesting another way,
    ''' and reads the answer into dlgResult.
    ''' </summary>
    Private Shared Sub MsgNoEmailClient(_ProgramName As String,
                                        _telephonRequest As String,
                                        _RequestCode As String,
                                        _softReg As IHDSoftReg)

        Dim dlgResult As DialogResult =
                MessageBox.Show(
                        String.Format("{0}{1}{2}{3}",
                                      My.Resources.CreatingEMailFailed,
                                      Environment.NewLine, Environment.NewLine,
                                      My.Resources.DoYouWantToAlternativelyRequest),
                      String.Format(My.Resources.MsgBoxCaption_CreatingEMailFailed, _ProgramName),
                      MessageBoxButtons.YesNo,
                      MessageBoxIcon.Error)

        If dlgResult = DialogResult.Yes Then

        End If

    End Sub

End Class
