' Registration dialog that shows a program's licence state and activates it, either with a code
' typed by the user or with one fetched from a web service on a background worker. The constructor
' loads the extended user data, the user data and the DSGVO consent data in that order, then fills
' the form from _SoftReg. The online request can start on the first paint, from the
' warning-threshold check in OnLoad or from the request button. Every activation path goes through
' ProcessActivation, which classifies the key, verifies it and on success calls
' SuccessfullyActivated to save and confirm. Control layout is captured once into a shared list
' and restored after each language change.
Imports System.ComponentModel
Imports System.Xml
Imports SellaVia.SoftReg
Imports System.Reflection
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports SellaVia.SoftRegAuto.Logging

''' <summary>
''' The host subscribes to UnLock, Start, OnLanguageChanged and OnRegistrationCancelled. This form
''' raises them after a successful online activation, on the OK button, on a language choice, and on
''' a cancel close to expiry.
''' </summary>
Public Class frmRegistration
    Inherits System.Windows.Forms.Form
    Implements ISoftRegAuto_frmRegistration, ISoftRegAuto_frmRegistrationEx

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses further down can react to the shared
    ''' environment's events. These are the online-request trigger, the language change, the
    ''' user-info submission and the two status flags.
    ''' </summary>
    Private WithEvents _GlobalEnvironment As GlobalEnvironment
    Private WithEvents _HandelDSGVO As HandleDSGVO

    Private Const STR_Mailto As String = "mailto:"
    Private _UseTestServer As Boolean
    ''' <summary>
    ''' Taken from _GlobalEnvironment.ListTagsFrmRegistration in the constructor. CreateControlTag
    ''' adds one entry per named control, and RestoreTag reads the entries back.
    ''' </summary>
    Private _listContrlTagInfo As List(Of ControlTagInfo)

    ''' <summary>
    ''' Definition des Object soft_reg muss dim sein, damit vor datei in typeof SoftReg
    ''' erkannt werden kann.
    ''' </summary>
    Dim _FormIsInitialized As Boolean
    ''' <summary>
    ''' Registration object passed in by the caller. Almost every method reads RemainingTerm,
    ''' Requestkey, Answerkey or ExpirationDate from it, so everything after the constructor's
    ''' Nothing check dereferences it.
    ''' </summary>
    Dim _SoftReg As SellaVia.SoftReg.IHDSoftReg
    ''' <summary>
    ''' Assigned only when a third-party program name is passed, by casting SoftReg. If the cast
    ''' throws, the exception is logged and this field stays Nothing.
    ''' </summary>
    Dim _SoftRegEx As SellaVia.SoftReg.IHDSoftReg3rdParty
    Dim _AutoReg As InitAutoSoftReg
    ''' <summary>
    ''' Holds the web request from the last RequestWebservice run.
    ''' BackgroundWorker_Request_RunWorkerCompleted reads its WebServiceAnswer once the worker has
    ''' finished.
    ''' </summary>
    Dim _req As Webrequest
    ''' <summary>
    ''' Day limit used with different comparisons. OnPaint starts the automatic request at 30 days
    ''' or fewer. Set_HeaderText shows the limited-time text only below 30.
    ''' DrawRegistrationInfo_RemainingTerm colours values up to and including 30 red.
    ''' </summary>
    Private Const _WarningLimitRemainingPeriod As Integer = 30
    ''' <summary>
    ''' Starts as the stored Answerkey (set in the constructor) and is replaced by the trimmed input
    ''' on each ProcessActivation call. DetermineTypeOfKey may rewrite it, and the Closing handler
    ''' compares Answerkey against it.
    ''' </summary>
    Dim AuthorisationCode As String = String.Empty
    ''' <summary>
    ''' Keeps the upper-cased plus key as typed, because DetermineTypeOfKey overwrites the text box
    ''' with the derived authorisation key. SuccessfullyActivated puts this value back into the text
    ''' box after a plus-key activation.
    ''' </summary>
    Dim _PlusKey_Portable As String = String.Empty
    Dim _ProgramRegFileName As String
    Dim _UserData As UserData
    Dim _UserDataEx As UserDataEx
    Dim _DataDSVGO As DSGVO_Data
    Dim _RegInfoFileAdmin As String = String.Empty
    ''' <summary>
    ''' True when an online request was triggered by edited user data. SuccessfullyActivated uses it
    ''' to choose the "modified data transmitted" message and then resets it to False.
    ''' </summary>
    Dim _RequestInitiatedByChangedUserData As Boolean
    Dim _FileName_UserRegData As String
    Dim _FileName_UserRegDataEx As String
    Dim _SystemHasEmailClient As Boolean
    ''' <summary>
    ''' Counter advanced by Timer1_Tick1. It is reset to 0 by PrepareInternalSettingsForUI and again
    ''' after it reaches 100.
    ''' </summary>
    Dim _ticks As Integer
    Dim _isEmailOk As Boolean
    ''' <summary>
    ''' Cursor offset inside the form, recorded on mouse down and used by OnMouseMove to drag the
    ''' form. _MouseButton holds the pressed button until mouse up.
    ''' </summary>
    Private _CurrentPosition As Point = New Point()
    Private _MouseButton As MouseButtons = MouseButtons.None
    Dim _log As Logging
    Dim _ActivationHasChanged As Boolean
    ''' <summary>
    ''' Remaining term captured at construction, or 0 when there is no grace period. The OK button
    ''' uses it to log whether the activation shortened or extended the term.
    ''' </summary>
    Dim _PreviousRemainingDays As Integer
    Dim _CalledFromSplash As Boolean
    Dim _Connection As Connection
    Private _ActivatedWithPluskey As Boolean
    ''' <summary>
    ''' Set when OnLoad finds a stored plus key. OnPaint then skips the automatic online request.
    ''' </summary>
    Dim _PlusKeyFound As Boolean
    ''' <summary>
    ''' True only after DisplayOnlineStatus_Result has seen an online connection. btnEmail_Click
    ''' passes it to the email routine.
    ''' </summary>
    Dim _FlagEmailOnlineStatus As Boolean
    Dim _ListOfSatelliteAssemlies As List(Of String)
    Dim _IsWithoutGracePeriod As Boolean
    Private _UseTransparent As Boolean = True ' Set to False if you don't want this form to be transparent
    Private _WindowTransparent As Boolean = True

    ''' <summary>
    ''' Caption of btnEmail taken by SetFormTitel and Setlanguage, so that unchecking the offline
    ''' option can put it back.
    ''' </summary>
    Dim _btnEmailText As String = String.Empty
    ''' <summary>
    ''' Empty for the program itself. When set, it replaces the program name in messages and in the
    ''' web-service evaluation, and the registration is saved to a .dat file named after it under
    ''' c:\ProgramData.
    ''' </summary>
    Dim _3rdPartySoftwareName As String = String.Empty

    Event UnLock As ISoftRegAuto_frmRegistration.UnLockEventHandler Implements ISoftRegAuto_frmRegistration.UnLock
    Event Start As EventHandler Implements ISoftRegAuto_frmRegistration.Start
    Event OnLanguageChanged As ISoftRegAuto_frmRegistration.OnLanguageChangedEventHandler Implements ISoftRegAuto_frmRegistration.OnLanguageChanged
    ''' <inheritdoc/>
    Event OnRegistrationCancelled As ISoftRegAuto_frmRegistrationEx.OnRegistrationCancelledEventHandler Implements ISoftRegAuto_frmRegistrationEx.OnRegistrationCancelled


    ''' <summary>
    ''' Runs from the constructor and again on every paint, so the title follows the current UI
    ''' culture. The build date shown is the last write time of the executing assembly's file.
    ''' </summary>
    Private Sub SetFormTitel()
        Me.Text = $" {My.Resources.MsgBox_Caption} - {CultureInfo.CurrentUICulture.NativeName} "
        lblVersion.Text = Assembly.GetExecutingAssembly().GetName().Version.ToString()
        lblBuildDateValue.Text = System.IO.File.GetLastWriteTime(Assembly.GetExecutingAssembly.Location).Date.ToString("yyyy-MM-dd")
        _btnEmailText = btnEmail.Text
    End Sub

    Public Property WindowTransparent() As Boolean
        Get
            Return _WindowTransparent
        End Get
        Set(ByVal Value As Boolean)
            _WindowTransparent = Value
        End Set
    End Property

    ''' <summary>
    ''' Select Case takes the first matching branch, so with a grace period the ranges are: 0 or
    ''' less is expired; 1 to 3 is the grace warning (0 in "Case 0 To 3" is already caught above); 4
    ''' to 29 is limited; 30 and above is unrestricted. For example, 12 days shows the limited text
    ''' with 12 filled in. Without a grace period the days are ignored and a bold red notice naming
    ''' the installation package is shown instead.
    ''' </summary>
    Private Sub Set_HeaderText()

        Dim _remainingDays As Integer
        _remainingDays = _SoftReg.RemainingTerm
        _log.WriteLogEntry($"Remaing days {_SoftReg.RemainingTerm}", LogEntryType.Info_, "")

        If Me.IsWithoutGracePeriod Then
            lblHeader_1.Text = String.Format(My.Resources.PleaseNoteX0InstallationProcedureWithNoGracePeriod,
                                             Environment.NewLine,
                                             CommonData.PackageNameForInstallation)
            lblHeader_1.ForeColor = Color.Red
            lblHeader_1.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        Else
            Select Case _remainingDays
                Case Is <= 0
                    lblHeader_1.Text = My.Resources.Info_IsExpiredNeedOfActivation
                    lblHeader_1.ForeColor = System.Drawing.Color.Red
                Case 0 To 3
                    lblHeader_1.Text = String.Format(My.Resources.Info_RuningWithGracePeriod, _SoftReg.RemainingTerm)
                    lblHeader_1.ForeColor = System.Drawing.Color.FromArgb(204, 0, 51)
                Case Is < _WarningLimitRemainingPeriod
                    lblHeader_1.Text = String.Format(My.Resources.Info_RuningLimitedTimePeriod, _remainingDays)
                    lblHeader_1.ForeColor = Color.DimGray
                Case Else
                    lblHeader_1.Text = My.Resources.Info_RuningWithoutLimitations
                    lblHeader_1.ForeColor = SystemColors.WindowText
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the agent string from the assembly version and three consent markers (registration,
    ''' information, marketing). Each marker reads (x) when consent is given and (-) when not, e.g.
    ''' "R(x) I(-) M(x)". If reading the consent data throws, the markers stay empty. The Finally
    ''' block writes the string to both the user data and the shared environment in every case.
    ''' </summary>
    Private Sub Get_AgentVersion(_userData As UserData)

        Dim sRegitrationDSGVO As String = String.Empty
        Dim sInfoDSGVO As String = String.Empty
        Dim sMarketingDSGVO As String = String.Empty

        Try
            _HandelDSGVO.Read_DSGVO_Data()
            sRegitrationDSGVO = If(_HandelDSGVO.DataDSGVO.IsConsentRegistration, "R(x)", "R(-)")
            sInfoDSGVO = If(_HandelDSGVO.DataDSGVO.IsConsentInformation, "I(x)", "I(-)")
            sMarketingDSGVO = If(_HandelDSGVO.DataDSGVO.IsConsentMarketing, "M(x)", "M(-)")
        Catch ex As Exception
            'Received error "FileNotExist" Allow not to break this method
        Finally
            _userData.Agent = $"Agent {Assembly.GetExecutingAssembly().GetName().Version} {sRegitrationDSGVO} {sInfoDSGVO} {sMarketingDSGVO}"
            _GlobalEnvironment.Agent = _userData.Agent
        End Try

    End Sub

    ''' <summary>
    ''' Logs whether the form was opened from the splash screen or the menu, the current UI culture,
    ''' the day before ExpirationDate and the request key. It is called near the end of the
    ''' constructor, once _SoftReg is set.
    ''' </summary>
    Private Sub LogEntry_Constructor()
        Dim Called_Expected_SplashForm As Boolean = True

        Dim cinfo As CultureInfo
        cinfo = System.Globalization.CultureInfo.CurrentUICulture

        If Me.CalledfromSplash = False Then
            _log.WriteLogEntry($"Loading registration form {"from Menue"} {cinfo.NativeName}", LogEntryType.Info_, "")
        Else
            If Me.CalledfromSplash = Called_Expected_SplashForm Then
                _log.WriteLogEntry($"Loading registration form {"from splash"} {cinfo.NativeName}", LogEntryType.Info_, "")
            End If
        End If
        cinfo = Nothing

        With _log
            .WriteLogEntry($"Current expiration date {(_SoftReg.ExpirationDate - New TimeSpan(1, 0, 0, 0)).ToShortDateString}", LogEntryType.Info_, "")
            .WriteLogEntry($"Request code {_SoftReg.Requestkey}", LogEntryType.Info_, "")
        End With
    End Sub

    ''' <summary>
    ''' Öffentlicher Konstructor bei Instanzierung.
    ''' </summary>
    ''' <param name="SoftReg"></param>
    ''' <param name="CallingFromSplash">Bei Aufrufe, die nicht über die Splash - Form laufen, kann diese Variable auf False gesetzt werden.</param>
    ''' <param name="UseTestServer"></param>
    ''' <param name="SystemHasEmailClient"></param>
    ''' <remarks></remarks>
    Public Sub New(SoftReg As IHDSoftReg, CallingFromSplash As Boolean, Optional ByVal UseTestServer As Boolean = False, Optional SystemHasEmailClient As Boolean = True, Optional NoGracePeriod As Boolean = False, Optional ProgramName3rdParty As String = "")

        ' Both objects are shared instances. _listContrlTagInfo is taken from the environment so
        ' that a layout captured by one form instance can be restored by a later one.
        _GlobalEnvironment = GlobalEnvironment.GetInstance()
        _HandelDSGVO = HandleDSGVO.GetInstance()

        _listContrlTagInfo = _GlobalEnvironment.ListTagsFrmRegistration

        _SoftReg = Nothing
        _SoftRegEx = Nothing
        _AutoReg = Nothing
        Me.AuthorisationCode = String.Empty
        _PlusKey_Portable = String.Empty
        _RegInfoFileAdmin = String.Empty
        _CurrentPosition = New Point()
        _MouseButton = MouseButtons.None
        _log = Logging.GetInstance()
        _Connection = Nothing
        _ListOfSatelliteAssemlies = New List(Of String)
        _btnEmailText = String.Empty

        _3rdPartySoftwareName = String.Empty

        InitializeComponent()

        ' A failure to create or open the log file is ignored; later WriteLogEntry calls still go
        ' through _log.
        Try
            _log.CreateOrOpenLogFile()
        Catch ex As Exception
            'If the LogFile can't be generated then continue
        End Try

        Try
            ' This cast runs before the Nothing check below. A Nothing SoftReg converts to Nothing
            ' without throwing, so _SoftRegEx simply stays Nothing.
            If Not String.IsNullOrEmpty(ProgramName3rdParty) Then
                _SoftRegEx = CType(SoftReg, IHDSoftReg3rdParty)
                _log.WriteLogEntry($"Initialisierung von IHDSoftReg3rdParty für {ProgramName3rdParty}", LogEntryType.Info_, "")
            End If
        Catch ex As Exception
            _log.WriteLogEntry($"Initialisierung von IHDSoftReg3rdParty - {ex.Message}", LogEntryType.Exception_, "")
        End Try

        ' With no SoftReg the user is told, and the rest of the setup is skipped. The form then
        ' has no request key, user data or consent data loaded.
        If SoftReg Is Nothing Then
            _log.WriteLogEntry($"frmRegistration.New() SoftReg is Null -  failed. Further processing is terminated here.", LogEntryType.Exception_, "")
            MessageBox.Show($"The Software Registration can't initialize.{System.Environment.NewLine}Further processing is terminated here.", "SoftRegAuto.frmRegistration", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            ' Both workers report progress and accept cancellation. The connection worker is
            ' started straight away so its online result can arrive while the rest of the form is
            ' built.
            BackgroundWorker_Request.WorkerReportsProgress = True
            BackgroundWorker_Request.WorkerSupportsCancellation = True

            BackgroundWorker_Connection.WorkerReportsProgress = True
            BackgroundWorker_Connection.WorkerSupportsCancellation = True

            ' The detection result is kept for btnEmail_Click. The debug-only btnAllowEmail can
            ' flip it later.
            Dim myClient As DetectEmailClient = New DetectEmailClient()
            _SystemHasEmailClient = myClient.ClientFound
            _log.WriteLogEntry($"System has Email Client = {_SystemHasEmailClient}", LogEntryType.Info_, "")
            If (_SystemHasEmailClient) Then
                _log.WriteLogEntry($"System Email Client: {myClient.EmailClient}", LogEntryType.Info_, "")
            End If

            BackgroundWorker_Connection.RunWorkerAsync()

            Application.EnableVisualStyles()

            lblPlusKey.Visible = False
            _3rdPartySoftwareName = ProgramName3rdParty

            ' start webservice call only if required - Handle in OnPaint

            _ListOfSatelliteAssemlies = (New FindLanguage()).Result

            ' These must be set before DisplayCurrentRegInfo and Set_HeaderText run below, because
            ' both read the grace-period flag and _SoftReg.
            Me.IsWithoutGracePeriod = NoGracePeriod
            _UseTestServer = UseTestServer
            _SoftReg = SoftReg
            _CalledFromSplash = CallingFromSplash

            ' Cancel is made visible for splash starts, but DrawRegistrationInfo_RemainingTerm
            ' further down hides it again when more than 4 days remain.
            If _CalledFromSplash = True Then
                btnCancel.Visible = True
            End If

            SetFormTitel()

            ' CheckUserDataEx() Iniitialisiert die weitere Nutzung dieser applikation
            CheckUserDataEx()
            ' Order matters. CheckUserData may open the user data dialog, which is passed
            ' _UserDataEx. CheckDSGVOData copies the agent into _UserData. So both user data files
            ' are loaded before the consent check.
            CheckUserData()
            CheckDSGVOData()

            ' erweitertrn Informationen nur im Debugging - Modus anzeigen
            If (System.Diagnostics.Debugger.IsAttached) Then
                lblDebugCurrentUICultureValue.Text = Thread.CurrentThread.CurrentUICulture.DisplayName
                lblOsVersionValue.Text = CommonData.OperatingSystem()
                LabelAgent.Text = _GlobalEnvironment.Agent
            Else
                lblDebugCurrentUICultureValue.Visible = False
                lblOsVersionValue.Visible = False

                LabelAgent.Text = _GlobalEnvironment.Agent

                ' Outside the debugger, the last tab page is removed along with the debug labels;
                ' it is kept only while a debugger is attached.
                TabControl1.TabPages.RemoveAt(TabControl1.TabPages.Count - 1)
            End If

            Try
                ' Copies the stored answer key so the Closing handler has a value to compare
                ' against. If reading it or refreshing the display throws, the error is shown and
                ' manual activation is disabled.
                Me.AuthorisationCode = _SoftReg.Answerkey
                ' pre-population requestCode from _SoftReg.Requestkey
                DisplayCurrentRegInfo()
            Catch ex As Exception
                _log.WriteLogEntry($"frmRegistration.New() AuthorisationCode = _SoftReg.Answerkey failed", LogEntryType.Exception_, "")
                MessageBox.Show($"{ex.Message}{System.Environment.NewLine}AuthorisationCode = _SoftReg.Answerkey", "SoftRegAuto.frmRegistration", MessageBoxButtons.OK, MessageBoxIcon.Error)
                btnActivate.Enabled = False
            End Try


            ' First pass of the online indicator. If the connection worker has not yet created
            ' _Connection, this only requests a repaint; the worker's completed handler calls it
            ' again.
            DisplayOnlineStatus_Result()

            ' Without a grace period the previous term is fixed at 0, so the OK button compares
            ' the current term against 0.
            If Me.IsWithoutGracePeriod = True Then
                _PreviousRemainingDays = 0
            Else
                _PreviousRemainingDays = _SoftReg.RemainingTerm
            End If

            ' Builds the web request data once. RequestWebservice builds it again only if it is
            ' still Nothing.
            Initiate_AutoSoftReg()

            ' Remaining grace days
            DrawRegistrationInfo_RemainingTerm()
            LogEntry_Constructor()

            Me.picActivationResult.Visible = False

            Set_HeaderText()
            ' Add tooltips for all controls
            SetToolTips()

            ' The registration file name from AccessFileSystem is needed when ProcessActivation
            ' and SuccessfullyActivated save or check the registration file.
            AccessFileSystem.Load()
            _ProgramRegFileName = AccessFileSystem.FileName

            Me.Update()
        End If

    End Sub

    ''' <summary>
    ''' Only forwards to the base class. Putting the previous answer key back is done in
    ''' frmRegistration_Closing, and logging is stopped in frmRegistration_FormClosing.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.OnClosing(e)

    End Sub


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The original caption is kept in Tag so it can be restored after the button has shown the
        ' "request is running" text.
        btnRequestOnline.Tag = btnRequestOnline.Text

        ' A language chosen earlier in the user data dialog is reapplied before the plus-key hint
        ' and the other texts below are set.
        If _GlobalEnvironment.LanguageChangedByUserDataDialog = True Then
            Setlanguage(_GlobalEnvironment.LanguageSelctedByUserDataDialog.ToString())
        End If

        ' While a request to the web service is already running, the button stays disabled.
        btnRequestOnline.Enabled = Not _GlobalEnvironment.IsRequestingWebservice
        btnAllowEmail.Visible = System.Diagnostics.Debugger.IsAttached

        ' for example the pop up response should contain one of the following three sentences corresponding to the actual plus key source.
        ' #1 "BeamConnection successfully activated with PlusKey 2147168808";
        ' #2 "BeamConnection successfully activated with PlusKey (2147081004)";
        ' #3 "Programm erfolgreich aktiviert";  German

        frmRegistration_HintTextPlusKey()

        ' If flag ActivatedWithPluskey and UserData Is not nothing 
        If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_SoftReg.Requestkey) Then
            ' A plus key already stored in the user data counts as activation.
            ' ProgramIsRegisteredByPlusKey sets _PlusKeyFound, and because OnLoad runs before the
            ' first paint, OnPaint then does not start an online request.
            Dim _PlusKey As IHandlePlusKey = New HandlePlusKey(_UserData, _SoftReg.Requestkey, _FileName_UserRegData)
            If _PlusKey.DataOk AndAlso _PlusKey.HasKey() Then
                ProgramIsRegisteredByPlusKey()
            Else
                ' Set Flag
                ActivatedWithPluskey = False
            End If
        End If

        ' The admin registration file may activate the program first; the threshold check runs
        ' afterwards and reads the updated RemainingTerm.
        CheckForChangedDataPolicyAndInformTheUser()
        Handle_AdminDalnonoRegInfo_ForAutoRegistration()
        Handle_UserDefinedWarningTreshold()

        ' Prepare the LinkLabel to trigger a mail to the software registration
        LinkLabel_Mail.Text = GlobalEnvironment.emailDalnonoSoftwareRegistration.Trim()
    End Sub

    ''' <summary>
    ''' The Static flag is per form instance, so the automatic request runs only on the first paint
    ''' of each instance. It needs user data, no stored plus key and at most 30 remaining days, so
    ''' with 45 days left nothing starts. IsEmailOk may itself show a message and the user data
    ''' dialog before the request starts.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        picPlusKey.Visible = ActivatedWithPluskey
        SetFormTitel()

        Static called As Boolean
        If Not called Then
            called = True

            ' Call the connect in order to get the request key
            If Not _UserData Is Nothing AndAlso Not _PlusKeyFound AndAlso _SoftReg.RemainingTerm() <= _WarningLimitRemainingPeriod Then
                Me.BackColor = SystemColors.Window
                If _UserData.UseWebservice = True Then
                    Dim SystemHasEmail As Boolean = IsEmailOk()
                    Me.Update()
                    If SystemHasEmail Then
                        If Me.BackgroundWorker_Request.IsBusy <> True Then
                            StartOnlineRequestToWebservice()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    Protected Overrides Sub OnShown(e As System.EventArgs)
        MyBase.OnShown(e)

        ' If the OK button overlaps Cancel, it is moved 10 pixels to the right of Cancel. For
        ' example, with Cancel's right edge at 300 and OK at X 280, OK moves to X 310.
        If btnOk.Location.X < btnCancel.Right Then
            btnOk.Location = New Point(btnCancel.Right + 10, btnOk.Location.Y)
        End If
        ' Runs after the buttons are repositioned. The first showing captures the layout, and
        ' later showings restore it.
        CapturingOrRestoringControlCollection()

    End Sub


    ''' <summary>
    ''' Records the location and size of every named control only when the environment has not
    ''' captured yet and the shared list is empty. Otherwise it writes the recorded values back.
    ''' CheckUserData can call this before the form is shown, and in that case the layout at that
    ''' moment becomes the captured one.
    ''' </summary>
    Private Sub CapturingOrRestoringControlCollection()
        If Not _GlobalEnvironment.InitialfrmRegistration AndAlso
        Not _GlobalEnvironment.ListTagsFrmRegistration.Any Then
            CreateControlTag(Me)
            _GlobalEnvironment.InitialfrmRegistration = True
        Else
            ReAssignTagContentToControl(Me)
        End If

        _listContrlTagInfo = _listContrlTagInfo
    End Sub
    ''' <summary>
    ''' Runs only for splash starts of a non-demo program with extended user data. Example with
    ''' LimitDaysUserDefined set to 10: at 7 days with the prompt enabled, the user is asked; at 2
    ''' days the request starts without asking; at 12 days nothing happens.
    ''' </summary>
    Private Sub Handle_UserDefinedWarningTreshold()

        ' Check and elaborate the user defined warning treshold only if the checkdata from splashform
        If Not _CalledFromSplash Then
            Exit Sub
        End If
        Dim dr As DialogResult
        dr = Nothing

        If Not _SoftReg Is Nothing AndAlso Not _SoftReg.IsDemoVersion AndAlso
           Not _UserDataEx Is Nothing Then
            ' This applies when the prompt is enabled and the term is at or below
            ' LimitDaysUserDefined. Above 3 days the user is asked, and No ends here. At 3 days or
            ' fewer the request runs without asking. Without the prompt, the request runs directly
            ' in the ElseIf branch, if the user allows automatic registration.
            If (_SoftReg.RemainingTerm <= _UserDataEx.LimitDaysUserDefined AndAlso
                 _UserDataEx.PromtUserBeforeCheck = True) Then

                ' Case the User requests the warning treshold only if days > 3
                ' In case of restricted installation without grace period the warning treshold is '0' 

                If (_SoftReg.RemainingTerm > 3) Then
                    dr = MessageBox.Show(String.Format(My.Resources.Msg_QuestionRenewTimeLimit,
                                                           Environment.NewLine,
                                                           _SoftReg.RemainingTerm),
                                         My.Resources.Msg_Title_CeckRemaingDays,
                                         MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                         MessageBoxDefaultButton.Button1)

                    ' Any result other than Yes or No only breaks into an attached debugger and
                    ' otherwise does nothing.
                    Select Case dr
                        Case DialogResult.Yes
                            RequestWebservice_Handle_UserDefinedWarningTreshold()
                        Case DialogResult.No
                            Exit Sub
                        Case Else
                            If (System.Diagnostics.Debugger.IsAttached) Then
                                System.Diagnostics.Debugger.Break()
                            End If
                    End Select
                Else
                    RequestWebservice_Handle_UserDefinedWarningTreshold()
                End If

            ElseIf _SoftReg.RemainingTerm <= _UserDataEx.LimitDaysUserDefined AndAlso _UserData?.UseWebservice Then
                ' _UserData?.UseWebservice yields Nothing when _UserData is Nothing, and the
                ' ElseIf treats that as False, so no request starts without user data.
                RequestWebservice_Handle_UserDefinedWarningTreshold()
            Else
                ' Nothing else to do
            End If
        End If
    End Sub


    ''' <summary>
    ''' Looks for a registration-info XML file in the shared ProgramData folder. The file's presence
    ''' alone sets ActivatedWithPluskey. A plus key stored for this program ID is then activated
    ''' with ProcessActivation(True), but only when the user data has an email address. The entry is
    ''' deleted after the attempt whether or not activation succeeded, and the text box is cleared.
    ''' </summary>
    Private Sub Handle_AdminDalnonoRegInfo_ForAutoRegistration()

        _RegInfoFileAdmin = $"{AccessFileSystem.PathProgramDataDalnono}DalnonoRegInfo.xml"
        If Not String.IsNullOrEmpty(_RegInfoFileAdmin) Then
            If My.Computer.FileSystem.GetFileInfo(_RegInfoFileAdmin).Exists Then


                ActivatedWithPluskey = True

                Dim _ProgramID_ As String = _SoftReg.ProgramID
                Dim RegInfoAdmind As DalnonoRegInfo = New DalnonoRegInfo(_RegInfoFileAdmin)
                Dim _PlusKeyForID As String = RegInfoAdmind.GetPlusKeyFromFile(_ProgramID_)

                If Not String.IsNullOrEmpty(_PlusKeyForID) Then
                    If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_UserData.Email.ToString()) Then
                        txtAuthoristaionCode.Text = _PlusKeyForID.ToString().Trim
                        ProcessActivation(True)
                        RegInfoAdmind.DeleteEntry(_ProgramID_)
                        txtAuthoristaionCode.Text = String.Empty
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Skips when a request is already running. Otherwise it goes through the environment's
    ''' trigger, which this form handles in Execute_ManuellRequest, and then redraws the term
    ''' colours and tooltips.
    ''' </summary>
    Private Sub RequestWebservice_Handle_UserDefinedWarningTreshold()
        If Me.BackgroundWorker_Request.IsBusy Then
            Exit Sub
        End If

        _GlobalEnvironment.OnTriggerOnlineRequest_()
        DrawRegistrationInfo_RemainingTerm()
    End Sub

    Private Shared Sub CheckForChangedDataPolicyAndInformTheUser()

    End Sub

    ''' <summary>
    ''' Together with OnDeactivate, this makes the form 80 percent opaque while another window is
    ''' active and fully opaque again when it is activated.
    ''' </summary>
    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        Me.Opacity = 1
    End Sub

    Protected Overrides Sub OnDeactivate(e As EventArgs)
        MyBase.OnDeactivate(e)

        'The 'Opacity' property can only be set on a top-level control
        Try
            If _WindowTransparent AndAlso _UseTransparent Then Me.Opacity = 0.8
        Catch ex As Exception
            'This try block seems like a hack, because it honestly does happen.
        End Try
    End Sub
    ''' <summary>
    ''' Logging stops when the form closes. OKButton_Click and a successful online request stop it
    ''' earlier.
    ''' </summary>
    Private Sub frmRegistration_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _log.StopLogging()
    End Sub
    ''' <summary>
    ''' Marks the program as plus-key activated. _PlusKeyFound blocks the first-paint request, and
    ''' the plus-key icon replaces the hint label.
    ''' </summary>
    Private Sub ProgramIsRegisteredByPlusKey()

        _PlusKeyFound = True
        ' Set Flag
        ActivatedWithPluskey = True
        ' switch pluskey status
        picPlusKey.Visible = ActivatedWithPluskey
        ' Set hint text
        lblPlusKey.Visible = Not ActivatedWithPluskey

    End Sub

    ''' <summary>
    ''' The resource is a format string. Removing the {0} and {1} placeholders turns it into plain
    ''' hint text, so a text "Activated {0}{1}" would become "Activated ".
    ''' </summary>
    Private Sub frmRegistration_HintTextPlusKey()

        Dim ActivatedWithPluskey As String = My.Resources.Msg_Info_ProgramWasActivatedWithPlusKey
        ' "BeamConnection successfully activated with PlusKey 2147168808";
        ' "BeamConnection successfully activated with PlusKey (2147081004)";
        ' German // "Die Anwendung wurde erfolgreich aktiviert"

        Dim _Info As String = ActivatedWithPluskey.Replace("{0}", String.Empty)
        lblPlusKey.Text = _Info.Replace("{1}", String.Empty)
    End Sub

    ''' <summary>
    ''' Creates the web request data record once, from this program's name, the found satellite
    ''' languages, the test-server choice and CommonData.IsLocal.
    ''' </summary>
    Private Sub Initiate_AutoSoftReg()
        ' define the internal datarecord for future webrequest
        If _AutoReg Is Nothing Then
            _AutoReg = New InitAutoSoftReg(_SoftReg, _GlobalEnvironment.ProgramName, _ListOfSatelliteAssemlies, _UseTestServer, CommonData.IsLocal)
        End If
    End Sub

    ''' <summary>
    ''' Startet den Backgroundworker, um den Webservice abzusetzen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BackgroundWorker_Request_DoWork(sender As System.Object, e As DoWorkEventArgs) Handles BackgroundWorker_Request.DoWork
        ' Runs on the worker thread. RequestWebservice stores its result in _req, which the
        ' completed handler reads on the thread that started the worker.
        _log.WriteLogEntry($"BackgroundWorker_Request.IsBusy = {BackgroundWorker_Request.IsBusy}", LogEntryType.Info_, "")
        _log.WriteLogEntry($"Start web request", LogEntryType.Info_, "")
        RequestWebservice()
    End Sub

    ''' <summary>
    ''' Stops the progress display, then branches on the answer. An empty answer means no response:
    ''' with a network the user may retry; without one, the request button is disabled and Cancel is
    ''' shown. A non-empty answer accepted by ErrorHandling is reduced to a validated key and
    ''' activated. Only then is UnLock raised and logging stopped.
    ''' </summary>
    Private Sub BackgroundWorker_Request_RunWorkerCompleted(sender As System.Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker_Request.RunWorkerCompleted
        Timer1.Enabled = False
        ProgressBar.Visible = False

        _log.WriteLogEntry($"Web request backgoundworker completed", LogEntryType.Info_, "")

        ' Stays False unless the answer was accepted.
        Dim Succes As Boolean

        If Not _req Is Nothing Then

            If String.IsNullOrEmpty(_req.WebServiceAnswer) Then
                _log.WriteLogEntry($"Web service does not respond", LogEntryType.Error_, "")
                If My.Computer.Network.IsAvailable Then

                    MessageBox.Show(Webrequest.MessageText_WebExeption,
                                    String.Format("{0} - {1}", Application.ProductName, CommonData.MessageBoxCaption),
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Asterisk)
                    Succes = False
                    _log.WriteLogEntry($"The Web service does not respond.", LogEntryType.Error_, "")
                    btnRequestOnline.Enabled = True
                Else
                    MessageBox.Show(String.Format(My.Resources.ApparentlyNoNetworkConnection, Environment.NewLine),
                                    String.Format("{0} - {1}", Application.ProductName, CommonData.MessageBoxCaption),
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Asterisk)
                    Succes = False
                    _log.WriteLogEntry($"Apparently there is no network connection.", LogEntryType.Error_, "")
                    btnRequestOnline.Enabled = False
                    btnCancel.Visible = True
                End If
            Else
                ' This method is also called when a manual activation has changed

                If Evaluate_AnswerFromWebservice(_req.WebServiceAnswer) Then

                    ' Evaluate_AnswerFromWebservice already put ErrorHandling's result into the
                    ' box. This overwrites it with the XML inner text if that passes the key
                    ' pattern, or with an empty string if it does not.
                    txtAuthoristaionCode.Text = Evaluate_XML_Serial(_req.WebServiceAnswer)
                    ProcessActivation()
                    ' Set Flag
                    ActivatedWithPluskey = False
                    ' The plus-key flag was cleared only after ProcessActivation returned, so
                    ' SuccessfullyActivated still saw the earlier value. The stored plus key is
                    ' then removed from the user data.
                    Succes = True

                    RemovePlusKeyFromUserData()

                Else
                    _log.WriteLogEntry($"The webservice is not responding. Cause is unknown.", LogEntryType.Error_, "")
                    btnRequestOnline.Enabled = True
                End If
            End If

            Me.Update()

            If Succes Then
                _log.StopLogging()
                ' return true hier und beenden
                RaiseEvent UnLock(Me, EventArgs.Empty)
                btnActivate.Enabled = True
            End If
        Else
            _log.WriteLogEntry($"BackgroundWorker_Request_RunWorkerCompleted but req is nothing", LogEntryType.Error_, "")
            btnActivate.Enabled = True
            btnRequestOnline.Enabled = True
        End If

        ' Restores the caption saved in OnLoad and re-enables the button in every outcome,
        ' including the no-network branch that disabled it above.
        If Not btnRequestOnline.Tag Is Nothing Then
            btnRequestOnline.Text = DirectCast(btnRequestOnline.Tag, String)
            btnRequestOnline.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' This Function is called by BackgroundWorker_Request_DoWork
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RequestWebservice()

        ' Runs on the worker thread. The request data is created here if the constructor did not
        ' create it.
        If _AutoReg Is Nothing Then
            Initiate_AutoSoftReg()
        End If

        ' The request key is copied into the request data on every run, so each request carries
        ' the value _SoftReg holds at that moment.
        _AutoReg.UserData.RequestCode = _SoftReg.Requestkey

        Dim UserRequestCode As String

        If Not _UserData Is Nothing AndAlso _
           IsRegistrationAllowed() Then

            ' BuildWebRequest turns the user data into the request text. Webrequest receives that
            ' text and a timeout of 6000, and exposes the service's reply as WebServiceAnswer.
            ' When registration is not allowed, _req is not reassigned and keeps its earlier
            ' value.
            Dim buildWebRequest As New BuildWebRequest(_AutoReg.UserData)
            UserRequestCode = buildWebRequest.RequestData

            ' Set default timeout
            Dim _RequestTimeOut As Integer = 6000

            _req = New Webrequest(UserRequestCode, _RequestTimeOut)

            _log.WriteLogEntry($"Webrequest executed with Agent = {_GlobalEnvironment.Agent}", LogEntryType.Info_, "")

            ' The DSGVO submission timestamp is written whenever a request was sent, whatever the
            ' answer turns out to be.
            WriteTimeStampSubmittedToDalnonoDSGVO()

        Else
            If System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If
        End If

    End Sub

    ''' <summary>
    ''' If cached consent data exists without registration consent, the cached object is stamped
    ''' directly. Otherwise, including when nothing is cached, the data is reloaded from file first
    ''' so the stamp goes onto the current record.
    ''' </summary>
    Private Sub WriteTimeStampSubmittedToDalnonoDSGVO()

        If Not _DataDSVGO Is Nothing AndAlso
           Not _DataDSVGO.IsConsentRegistration Then
            SetTimeStampDSGVOSubmittedToDalnono()
        Else
            ' Retrieve actual data by reading them from the file system 
            HandleDSGVO.GetInstance().Read_DSGVO_Data()
            _DataDSVGO = HandleDSGVO.GetInstance().DataDSGVO
            SetTimeStampDSGVOSubmittedToDalnono()
        End If
    End Sub

    ''' <summary>
    ''' Date.Now is formatted with four fractional digits and the time-zone hour, then converted
    ''' back with CDate before being stored. The sent flag is then set, and the whole record is
    ''' written through the DSGVO singleton.
    ''' </summary>
    Private Sub SetTimeStampDSGVOSubmittedToDalnono()
        _DataDSVGO.TimeStampLastSendingToDalnono = CDate(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", Date.Now))
        _DataDSVGO.HasBeenSentToDalnono = True
        HandleDSGVO.GetInstance().Write_DSGVO_Data()
        _log.WriteLogEntry($"Set DSGVO Timestamp Send to DALNONO {_DataDSVGO.TimeStampLastSendingToDalnono}", LogEntryType.Info_, "")
    End Sub

    ''' <summary>
    ''' Missing consent data counts as allowed. Only a loaded record without registration consent
    ''' blocks registration, and in that case the user is told why.
    ''' </summary>
    Private Function IsRegistrationAllowed() As Boolean
        If Not _DataDSVGO Is Nothing AndAlso Not _DataDSVGO.IsConsentRegistration Then

            HandleDSGVO.Msg_NoRegistrationWithoutConsent()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Set by plus-key and classic general key activations and by the presence of the admin
    ''' registration file; cleared after an online activation. It decides the picPlusKey icon on
    ''' each paint and which branch SuccessfullyActivated takes.
    ''' </summary>
    Private Property ActivatedWithPluskey() As Boolean
        Get
            Return _ActivatedWithPluskey
        End Get
        Set(ByVal value As Boolean)
            _ActivatedWithPluskey = value
        End Set
    End Property


    ''' <summary>
    ''' Definiert, ob der Konstructor aus dem Splash - Konstruktor aufgerufen wurde.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property CalledfromSplash() As Boolean
        Get
            Return _CalledFromSplash
        End Get
    End Property

    ''' <summary>
    ''' Exposes the last online check result. btnEmail_Click passes it to the email routine.
    ''' </summary>
    Public ReadOnly Property FlagEmailOnlineStatus() As Boolean
        Get
            Return _FlagEmailOnlineStatus
        End Get
    End Property

    ''' <summary>
    ''' Flag the RegistrationClass whether the WaringMessage is called without an gracePeriod
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsWithoutGracePeriod As Boolean
        Get
            ' Set in the constructor from NoGracePeriod. When True, the header shows the no-grace
            ' notice, DisplayCurrentRegInfo passes 0 to CheckFromSettings, and the OK button
            ' compares against 0 days.
            Return _IsWithoutGracePeriod
        End Get
        Set(value As Boolean)
            _IsWithoutGracePeriod = value
        End Set
    End Property

    Private ReadOnly Property ProgramRegFileName() As String
        Get
            Return _ProgramRegFileName
        End Get
    End Property

    ''' <summary>
    ''' Loads the extended user data from its XML file, or creates a default record and writes it
    ''' when the file is missing. A file that fails to deserialize leaves _UserDataEx as Nothing,
    ''' which Handle_UserDefinedWarningTreshold checks for.
    ''' </summary>
    Private Sub CheckUserDataEx()
        ' Check whether UserData exist
        _FileName_UserRegDataEx = HandleUserData.GetFileName_UserRegDatEx()

        ' check whether file_UserData.XML Is exist. 
        If My.Computer.FileSystem.GetFileInfo(_FileName_UserRegDataEx.ToString()).Exists() Then
            Try
                _UserDataEx = HandleUserData.XMLDeSerialize(Of UserDataEx)(_FileName_UserRegDataEx, False)
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then
                    System.Diagnostics.Debugger.Break()
                End If
            End Try

        Else
            ' Create file in UserDaTA
            _UserDataEx = New UserDataEx()
            HandleUserData.XMLSerialize(_UserDataEx, HandleUserData.GetFileName_UserRegDatEx(), Nothing)

        End If

        If Not _UserDataEx Is Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Check whether the DSGVO_Info data have already been submitted
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckDSGVOData()

        _log.WriteLogEntry($"frmRegistration.CheckDSGVOData", LogEntryType.Info_, "")

        ' Check whether UserData exist
        Try
            ' Read errors are only logged. _DataDSVGO then stays Nothing, and
            ' IsRegistrationAllowed treats that as allowed.
            HandleDSGVO.GetInstance().Read_DSGVO_Data()
            _DataDSVGO = HandleDSGVO.GetInstance().DataDSGVO
        Catch ex As Exception
            _log.WriteLogEntry($"CheckDSGVOData: GetInstance failed with {ex.Message}", LogEntryType.Exception_, "")
            ' The event handling via the Splash form is designed in that way that no more instantiation would required here  
        End Try

        Dim IsDialogOK As Boolean
        ' The consent dialog is shown modally until it has once been closed with its accept
        ' button. IsDialogOK only records that the dialog ran without an exception, not what the
        ' user chose.
        If Not _DataDSVGO Is Nothing AndAlso
            Not _DataDSVGO.IsDSGVOFormClosedViaAcceptedButton Then
            ' Register the information and display 
            Try
                Using _frmDSGVO As New frmDSGVO(_DataDSVGO)
                    _frmDSGVO.ShowDialog()
                End Using
                IsDialogOK = True
            Catch ex As Exception
                _log.WriteLogEntry($"CheckDSGVOData: Show dialog frmDSGVO {ex.Message}", LogEntryType.Exception_, "")

            End Try
            _log.WriteLogEntry($"CheckDSGVOData: Show dialog frmDSGVO finished with Result {IsDialogOK}", LogEntryType.Info_, "")

            ' The dialog can change consent and with it the agent string in the environment, so
            ' the agent is copied into the user data again.
            If Not _UserData Is Nothing Then
                _UserData.Agent = _GlobalEnvironment.Agent
            End If

        Else
            _log.WriteLogEntry($"CheckDSGVOData: No need to show the frmDSGVO", LogEntryType.Info_, "")
        End If

    End Sub

    ''' <summary>
    ''' Loads the user data XML. If the file exists but yields Nothing, the user is told, the file
    ''' is deleted, InitAutoSoftReg is constructed to write a new file, and the method calls itself.
    ''' If the file is missing, the layout is captured and the same rebuild-and-recurse happens. The
    ''' recursion ends at the first call that finds and reads the file. After a rebuild the outer
    ''' call still runs the email check, so IsEmailOk runs twice; Message_EmailAddressFailed prompts
    ''' only once.
    ''' </summary>
    Private Sub CheckUserData()
        _FileName_UserRegData = HandleUserData.GetFileName_UserReg_Dat()

        ' check whether file_UserData.XML Is exist.
        If My.Computer.FileSystem.GetFileInfo(_FileName_UserRegData.ToString()).Exists Then
            Try
                ' Deserialization errors are swallowed here; the Nothing check below handles them.
                _UserData = HandleUserData.XMLDeSerialize(Of UserData)(_FileName_UserRegData, False)
            Catch ex As Exception
            End Try

            If Not _UserData Is Nothing Then
                txtUserID.Text = _UserData.GUID
            Else
                _log.WriteLogEntry($"UserRegData file exists but the object is null", LogEntryType.Error_, "")
                MessageBox.Show(String.Format(My.Resources.Msg_UserDataFailedToRead, Environment.NewLine, My.Resources.Email_SoftwareRegistration_DE),
                                $"{My.Resources.MsgBox_Caption} - CheckUserData",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)

                ' Remove file UserReg.dat fom the file system

                My.Computer.FileSystem.GetFileInfo(_FileName_UserRegData.ToString()).Delete()
                ' Recall the constructor of InitAutoSoftReg and re-call CheckUserData
                Dim AutoReg As New InitAutoSoftReg(_SoftReg, _GlobalEnvironment.ProgramName, _ListOfSatelliteAssemlies, False, False)
                CheckUserData()
            End If

            ' Evaluate whether using the webservice if not activated or expired and activated with trial

            Me.btnRequestOnline.Enabled = IsEmailOk()

            ' The group box tooltip follows the email check result and tells the user whether
            ' online activation is possible.
            Select Case Me.btnRequestOnline.Enabled
                Case False
                    ToolTip.SetToolTip(Me.GroupBoxOnlineActivation, String.Format(My.Resources.ToolTip_OnlineActivationNotPossible, Environment.NewLine))
                Case True
                    ToolTip.SetToolTip(Me.GroupBoxOnlineActivation, String.Format(My.Resources.ToolTip_AdviceImmediateActivation, Environment.NewLine))
            End Select

        Else
            ' datei _FileName_UserRegData existiert nicht
            CapturingOrRestoringControlCollection()


            ' Create file in UserData
            Dim AutoReg As New InitAutoSoftReg(_SoftReg, _GlobalEnvironment.ProgramName, _ListOfSatelliteAssemlies, False, False)
            CheckUserData()
        End If

    End Sub

    ''' <summary>
    ''' Methode startet das zurückbenennen einer Datei.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="newName"></param>
    ''' <remarks></remarks>
    Private Shared Sub RenameFile(path As String, newName As String)
        ' Moves UserReg.dat from the given folder into that folder's parent. newName is appended
        ' to the parent path without a separator, so path C:\Data\App with newName "\old.dat"
        ' gives C:\Data\old.dat.
        System.IO.File.Move($"{path}\UserReg.dat", Convert.ToString(New FileInfo(path).Directory) + newName)
    End Sub

    ''' <summary>
    ''' Manual activation needs registration consent and a non-empty email in the user data. Without
    ''' an email, the user is told and the user data dialog opens.
    ''' </summary>
    Private Sub btnActivate_click(sender As Object, e As EventArgs) Handles btnActivate.Click

        If IsRegistrationAllowed() Then
            If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_UserData.Email) Then
                ProcessActivation()
            Else
                Msg_ValidEmailIsRequired()
                Show_Edit_UserData()
            End If
        End If

    End Sub

    Private Shared Sub Msg_ValidEmailIsRequired()
        MessageBox.Show(
            String.Format(My.Resources.Msg_vaildEmailIsRequired, Environment.NewLine),
            My.Resources.MsgBox_Caption,
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Shown on the NT 5.1 branch when the registration file belongs to an administrators group and
    ''' the current user is not an administrator. The activation is then not finished through
    ''' SuccessfullyActivated.
    ''' </summary>
    Private Sub WindowsXpNeedsElevatedPrivileges()
        _log.WriteLogEntry("NT 5.1 The file owner is in a group of the administrators but not the current user", LogEntryType.Error_, "")

        MessageBox.Show(
            String.Format(My.Resources.Msg_RequiresElevatedPrivileges, Environment.NewLine),
            "Dalnono Software Registration",
            MessageBoxButtons.OK,
            MessageBoxIcon.Error)
    End Sub

    Private Sub NoActivationKeyEntered()

        _log.WriteLogEntry($"No activation {AuthorisationCode} entered. Inform user by msg.", LogEntryType.Info_, "")

        MessageBox.Show(
            My.Resources.Msg_EnterAuthorisationCode,
            My.Resources.MsgBox_Caption,
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Activiere die Lizenz mit dem Authorisation-Code, der zuvor im Formular angegeben wurde. 
    ''' </summary>
    Private Sub ProcessActivation(Optional ByVal HasPlusKey As Boolean = False)
        ProgressBar.Visible = False
        ' The trimmed input becomes AuthorisationCode before DetermineTypeOfKey classifies it.
        AuthorisationCode = txtAuthoristaionCode.Text.Trim()
        ' The plus-key flag is saved because DetermineTypeOfKey may set it; a failed verification
        ' restores it.
        Dim WasActivatedWithPluskey As Boolean = ActivatedWithPluskey

        If Not String.IsNullOrEmpty(AuthorisationCode) Then
            Try
                ' There are 3 types of activation key
                ' Checking standard activation code
                ' Checking +time key
                ' Checking now whether the given key is a passkey.
                DetermineTypeOfKey()
                ' Here after AuthorisationCode could be pluskey meanwhile
                Dim VerifyOk As Boolean = VerifyActivationEntry()
                ' After a successful verification, the registration file's owner decides the next
                ' step. Suppose the owner name contains "Administrator" (NT 5.1 branch) or "Admin"
                ' (other versions) and the current user is not an administrator. Then the NT 5.1
                ' branch only shows a message, and the other branch deletes the file and saves the
                ' registration again without calling SuccessfullyActivated. In every other case
                ' SuccessfullyActivated finishes the activation.
                If VerifyOk Then

                    picActivationResult.Visible = True
                    btnActivate.Enabled = True

                    If System.Environment.OSVersion.ToString().Contains("NT 5.1") Then
                        If AccessFileSystem.FileOwner(ProgramRegFileName, _log).Contains("Administrator") Then

                            Dim IsAdmin As Boolean = AccessFileSystem.IsAdministrator()
                            If IsAdmin = False Then
                                WindowsXpNeedsElevatedPrivileges()
                            ElseIf IsAdmin = True Then
                                SuccessfullyActivated()
                            End If
                        Else
                            SuccessfullyActivated()
                        End If
                    Else
                        Try
                            If AccessFileSystem.FileOwner(ProgramRegFileName, _log).Contains("Admin") Then
                                Dim OwnerIsAdminGroup As Boolean = AccessFileSystem.IsAdministrator()
                                If OwnerIsAdminGroup = False Then
                                    ' The current user is not an administrator: recreate the registration file
                                    Try
                                        My.Computer.FileSystem.GetFileInfo(ProgramRegFileName.ToString()).Delete()
                                        _SoftReg.Save(_ProgramRegFileName)
                                    Catch ex As Exception
                                        _log.WriteLogEntry($"NT 6.x The file owner is in a group of the administrators but not the current user", LogEntryType.Exception_, "")
                                        _log.WriteLogEntry($"ProcessActivation failed #1289 with {ex.Message}.", LogEntryType.Exception_, "")
                                        MessageBox.Show(ex.Message, "ProcessActivation - Try to DeleteRegFile", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try

                                ElseIf OwnerIsAdminGroup = True Then
                                    SuccessfullyActivated()
                                End If
                            Else
                                SuccessfullyActivated()
                            End If
                        Catch ex As Exception

                            _log.WriteLogEntry($"ProcessActivation failed #1299 with {ex.Message}.", LogEntryType.Exception_, "")
                            ' The null-conditional chain gives Nothing when there is no inner
                            ' exception, and that is replaced by an empty string for the message.
                            Dim InnerMessage As String = ex?.InnerException?.ToString()
                            If String.IsNullOrEmpty(InnerMessage) Then
                                InnerMessage = ""
                            End If
                            MessageBox.Show($"{ex.Message.ToString()}{System.Environment.NewLine}{System.Environment.NewLine}{InnerMessage}", "SoftRegAuto - ProcessActivation", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    End If


                Else
                    ' A failed verification restores the previous plus-key flag and refreshes the
                    ' display. For splash starts it also disables OK, so the Start event cannot be
                    ' raised from here.
                    _log.WriteLogEntry($"Activation #1309 with {AuthorisationCode} code failed.", LogEntryType.Info_, "")
                    ActivatedWithPluskey = WasActivatedWithPluskey
                    DisplayCurrentRegInfo()
                    If CalledfromSplash Then
                        btnOk.Enabled = False
                    End If
                End If

            Catch ex As Exception
                Dim InnerMessage As String = ex?.InnerException?.ToString()
                If String.IsNullOrEmpty(InnerMessage) Then
                    InnerMessage = ""
                End If
                _log.WriteLogEntry($"ProcessActivation failed #1316 with {ex.Message}{System.Environment.NewLine}{InnerMessage} ", LogEntryType.Exception_, "")
            End Try
        Else
            ' An empty input shows the "enter a code" message only when not called from the admin
            ' registration file path, which passes HasPlusKey as True.
            If Not HasPlusKey Then
                NoActivationKeyEntered()
            End If
        End If
        ' Logged in every case, using the day before ExpirationDate as the constructor's log entry
        ' does.
        _log.WriteLogEntry($"Set to expiration date {(_SoftReg.ExpirationDate - New TimeSpan(1, 0, 0, 0)).ToShortDateString}", LogEntryType.Info_, "")

        _log.WriteLogEntry($"ProcessActivation finished with  _SoftReg.Save({_ProgramRegFileName})", LogEntryType.Info_, "")

        Me.Update()
    End Sub

    ''' <summary>
    ''' Determine the type of key
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DetermineTypeOfKey()

        Dim localAuthorisationCode As String = Me.AuthorisationCode

        ' Keys are told apart by length and one character. Nine characters containing "-" are
        ' standard codes, nine containing "+" are plus keys, and anything else is treated as a
        ' passkey. A 9-character key containing both characters goes the standard way, because
        ' that test comes first. ProcessActivation only calls this with a non-empty code, which
        ' the passkey branch's Substring needs.
        If localAuthorisationCode.Contains("-") AndAlso localAuthorisationCode.Length = 9 Then
            ' Checking standard activation Code
            _log.WriteLogEntry($"Checking standard activation code {AuthorisationCode}", LogEntryType.Info_, "")
            txtAuthoristaionCode.Text = localAuthorisationCode.ToUpper.ToString()
            AuthorisationCode = txtAuthoristaionCode.Text.ToString()
        ElseIf localAuthorisationCode.Contains("+") AndAlso localAuthorisationCode.Length = 9 Then
            ' Checking +time key
            _log.WriteLogEntry($"Checking +time key {AuthorisationCode}", LogEntryType.Info_, "")
            txtAuthoristaionCode.Text = localAuthorisationCode.ToUpper.ToString()
            AuthorisationCode = txtAuthoristaionCode.Text.ToString()
            _PlusKey_Portable = AuthorisationCode

            ' PlusKey checks the plus key against the current request key. When both the check
            ' digit and the program ID pass, the box and AuthorisationCode receive the derived
            ' authorisation key.
            Dim ReqCode As String = _SoftReg.Requestkey
            Dim plusKey As IPlusKeyPortable
            plusKey = New PlusKey(ReqCode, AuthorisationCode)

            If plusKey.CheckDigitOk AndAlso plusKey.ProgramIdCheckOk Then
                txtAuthoristaionCode.Text = plusKey.Get_AuthorisationKeyFromPlusKey.ToString().ToUpper()
                ' ProcessActivation verifies the derived code once, and takes the flag back when
                ' the activation fails.
                AuthorisationCode = txtAuthoristaionCode.Text
                ActivatedWithPluskey = True

            Else
                ' On a failed check the method returns early, with AuthorisationCode still holding
                ' the upper-cased plus key, and ProcessActivation passes that to verification. If
                ' both checks fail, only the program ID message is shown.
                If Not plusKey.ProgramIdCheckOk Then
                    _log.WriteLogEntry($"Activation with {AuthorisationCode} code failed. Wrong programID.", LogEntryType.Info_, "")
                    MessageBox.Show($"The authorisation code {AuthorisationCode} entered is not matching for this program.",
                                    My.Resources.MsgBox_Caption,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)

                    Exit Sub
                End If
                If Not plusKey.CheckDigitOk Then
                    _log.WriteLogEntry($"Activation with {AuthorisationCode} code failed. CheckDigit failed.", LogEntryType.Info_, "")
                    MessageBox.Show(My.Resources.Msg_SoftReg_Check_Expired_0, My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Else
            ' Checking given passkey 'authorisationCode'
            _log.WriteLogEntry($"Checking given passkey '{AuthorisationCode}'", LogEntryType.Info_, "")

            ' Convert the first character of the user input to upper case
            AuthorisationCode = $"{localAuthorisationCode.Substring(0, 1).ToUpper()}{localAuthorisationCode.Substring(1, localAuthorisationCode.Length - 1)}"
            ' Only AuthorisationCode gets the upper-case first letter, so "abc123" becomes
            ' "Abc123"; the text box keeps the input as typed.
            txtAuthoristaionCode.Text = localAuthorisationCode.ToString()
        End If

        localAuthorisationCode = Nothing

        _log.WriteLogEntry($"Determine TypeOfKey finished with {AuthorisationCode}", LogEntryType.Info_, "")
    End Sub

    ''' <summary>
    ''' Clears the flag and removes a stored plus key through HandlePlusKey. It needs user data and
    ''' a request key, and the HasKey check avoids removing a key that is not there.
    ''' </summary>
    Private Sub RemovePlusKeyFromUserData()
        ' Set Flag
        ActivatedWithPluskey = False

        If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_SoftReg.Requestkey) Then
            Dim _PlusKey As IHandlePlusKey = New HandlePlusKey(_UserData, _SoftReg.Requestkey, _FileName_UserRegData)
            If _PlusKey.HasKey() Then
                _PlusKey.RemoveKey()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of RemovePlusKeyFromUserData. It stores the key only if none is stored yet, so
    ''' repeated activations do not add it twice.
    ''' </summary>
    Private Sub AddPlusKeyToUserData()
        If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_SoftReg.Requestkey) Then
            Dim _PlusKey As IHandlePlusKey = New HandlePlusKey(_UserData, _SoftReg.Requestkey, _FileName_UserRegData)
            If Not _PlusKey.HasKey() Then
                _PlusKey.AddKey()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Common end of a verified activation. It refreshes the registration info, header and term
    ''' colours. It then saves the registration to _ProgramRegFileName, or for a third-party program
    ''' to a .dat file named after it under c:\ProgramData, and chooses the confirmation. A save
    ''' failure is only logged, and the form still continues as a success.
    ''' </summary>
    Private Sub SuccessfullyActivated()

        If Not btnRequestOnline.Tag Is Nothing Then
            btnRequestOnline.Text = DirectCast(btnRequestOnline.Tag, String)
        End If

        ProgressBar.Visible = False

        DisplayCurrentRegInfo()
        Set_HeaderText()

        ' Remaining grace days
        DrawRegistrationInfo_RemainingTerm()
        ' Shows the verified key; for plus keys this is the derived code until the plus-key branch
        ' below replaces it.
        txtAuthoristaionCode.Text = Me.AuthorisationCode.ToString()

        _log.WriteLogEntry($"Successfully activated. Write code into the data file", LogEntryType.Info_, "")
        Try
            _log.WriteLogEntry($"file owner is {AccessFileSystem.FileOwner(_ProgramRegFileName, Nothing)}", LogEntryType.Info_, "")
        Catch ex As Exception
            _log.WriteLogEntry($"{ex.Message} by AccessFileSystem.FileOwner of {_ProgramRegFileName}", LogEntryType.Exception_, "")
        End Try
        Try
            If String.IsNullOrEmpty(_3rdPartySoftwareName) Then
                _SoftReg.Save(_ProgramRegFileName)
                _log.WriteLogEntry($" SuccessfullyActivated _SoftReg.Save {_ProgramRegFileName}", LogEntryType.Info_, "")
            Else
                _SoftReg.Save($"c:\ProgramData\Dalnono\{_3rdPartySoftwareName }.dat")
                _log.WriteLogEntry($" SuccessfullyActivated _SoftReg.Save {$"c:\ProgramData\Dalnono\{_3rdPartySoftwareName}.dat"}", LogEntryType.Info_, "")

            End If
        Catch ex As Exception
            _log.WriteLogEntry($"{ex.Message} by SuccessfullyActivated _SoftReg.Save(_ProgramRegFileName)", LogEntryType.Exception_, "")
        End Try

        btnOk.Enabled = True
        btnRequestOnline.Enabled = True

        ' A successful activation counts as having transmitted a changed marketing flag, so the
        ' flag is reset and the extended user data saved.
        If _UserDataEx.UserHasChangedMarketingFlag = True AndAlso _UserDataEx.ChangedMarketingInfoWasSubmittedToDalnono = False Then
            ResetUserDataSubmitted()

        End If

        ' For an activation without a plus key, the message is the thank-you text, or the
        ' "modified data transmitted" text when the request came from edited user data. A plus-key
        ' activation shows no message; instead it puts the plus key back in the box and stores it
        ' in the user data.
        If Not ActivatedWithPluskey Then
            Select Case _RequestInitiatedByChangedUserData
                Case False
                    Select Case ActivatedWithPluskey
                        Case False
                            ConfirmationMessage_OnlineRegistration()
                        Case True
                            ConfirmationMessage_PlusKey()
                    End Select
                Case True
                    If Not String.IsNullOrEmpty(_3rdPartySoftwareName) Then
                        MessageBox.Show(
                            String.Format(My.Resources.YourModifiedDataWereTransmitted, Environment.NewLine, _3rdPartySoftwareName),
                            My.Resources.MsgBox_Caption,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(
                            String.Format(My.Resources.YourModifiedDataWereTransmitted, Environment.NewLine, _GlobalEnvironment.ProgramName),
                            My.Resources.MsgBox_Caption,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                    End If
            End Select

        Else
            picPlusKey.Visible = True
            lblPlusKey.Visible = False
            txtAuthoristaionCode.Text = _PlusKey_Portable
            AddPlusKeyToUserData()
        End If

        ' Reset after each activation so the next one shows the normal confirmation.
        _RequestInitiatedByChangedUserData = False

        Me.Update()
    End Sub

    ''' <summary>
    ''' Uses the third-party name when set, otherwise the environment's program name, as the second
    ''' format argument.
    ''' </summary>
    Private Sub ConfirmationMessage_PlusKey()
        If Not String.IsNullOrEmpty(_3rdPartySoftwareName) Then
            MessageBox.Show(
                String.Format(My.Resources.ThankYourForRegistrationPlusKey, Environment.NewLine, _3rdPartySoftwareName),
                My.Resources.MsgBox_Caption,
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(String.Format(My.Resources.ThankYourForRegistrationPlusKey, Environment.NewLine, _GlobalEnvironment.ProgramName),
                            My.Resources.MsgBox_Caption,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Same name choice as ConfirmationMessage_PlusKey, with the online-registration thank-you
    ''' text.
    ''' </summary>
    Private Sub ConfirmationMessage_OnlineRegistration()
        If Not String.IsNullOrEmpty(_3rdPartySoftwareName) Then
            MessageBox.Show(
                String.Format(My.Resources.ThankYouForRegistering, Environment.NewLine, _3rdPartySoftwareName),
                My.Resources.MsgBox_Caption,
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
        Else
            MessageBox.Show(
                String.Format(My.Resources.ThankYouForRegistering, Environment.NewLine, _GlobalEnvironment.ProgramName),
                My.Resources.MsgBox_Caption,
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Also handles the environment's OnUserInfoSubmittedViaEmail event. It writes the extended
    ''' user data file first and then raises the user-data-changed notification through the
    ''' environment.
    ''' </summary>
    Private Sub ResetUserDataSubmitted() Handles _GlobalEnvironment.OnUserInfoSubmittedViaEmail

        _UserDataEx.UserHasChangedMarketingFlag = False
        _UserDataEx.ChangedMarketingInfoWasSubmittedToDalnono = True

        HandleUserData.XMLSerialize(_UserDataEx, HandleUserData.GetFileName_UserRegDatEx(), Nothing)

        _GlobalEnvironment.OnUserDataChanged_()

    End Sub

    ''' <summary>
    ''' Einfaches bereithalten für SoftReg Info - Meldung, die über "Give me the allowed field value".
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VerifyActivationEntry() As Boolean

        ' Create an instance of the class Verify
        Dim _Verify As Verify
        Dim IsOk As Boolean
        _Verify = New Verify(_SoftReg)

        ' On success the key becomes the Answerkey and is saved, to the default location or to the
        ' third-party file; a save failure is logged and the result stays True. A classic general
        ' key is also stored as a plus key and sets the plus-key flag. The result image is set to
        ' check or error in both outcomes.
        If _Verify.Verify(AuthorisationCode) Then
            _SoftReg.Answerkey = AuthorisationCode
            Try
                _log.WriteLogEntry($" VerifyActivationEntry _SoftReg.Save() {_ProgramRegFileName}", LogEntryType.Info_, "")
                If String.IsNullOrEmpty(_3rdPartySoftwareName) Then
                    _SoftReg.Save()
                Else
                    _SoftReg.Save($"c:\ProgramData\Dalnono\{_3rdPartySoftwareName}.dat")
                End If
            Catch ex As Exception
                _log.WriteLogEntry($"{ex.Message} by VerifyActivationEntry on _SoftReg.Save of {AuthorisationCode}", LogEntryType.Exception_, "")
            End Try

            If _Verify.IsClassicGeneralKey = True Then

                AddPlusKeyToUserData()

                ' Set Flag
                ActivatedWithPluskey = True

            End If

            picActivationResult.BackgroundImage = My.Resources.Check
            IsOk = True
        Else
            picActivationResult.BackgroundImage = My.Resources.Error_img
            IsOk = False
        End If
        Return IsOk
    End Function

    ''' <summary>
    ''' Re-evaluates the registration from settings first, passing 0 when there is no grace period,
    ''' so the request key, answer key, expiry date and remaining days shown afterwards are current.
    ''' The email box is filled only when an address exists.
    ''' </summary>
    Private Sub DisplayCurrentRegInfo()

        If IsWithoutGracePeriod = False Then
            _SoftReg.CheckFromSettings()
        ElseIf IsWithoutGracePeriod = True Then
            _SoftReg.CheckFromSettings(0)
        End If
        txtRequestKey.Text = _SoftReg.Requestkey
        txtRequestKey_.Text = txtRequestKey.Text.ToString()

        LabelAnswerCodeValue.Text = $"{_SoftReg.Answerkey} | Expires Date: {_SoftReg.ExpirationDate.ToShortDateString()}"

        If Not _UserData Is Nothing AndAlso Not String.IsNullOrEmpty(_UserData.Email) Then
            txtEmailAdress.Text = _UserData.Email.ToString()
        End If

        If _SoftReg.RemainingTerm > _WarningLimitRemainingPeriod Then
            ExpirationDateValue.Text = _SoftReg.ExpirationDate.ToShortDateString
        Else
            ExpirationDateValue.Text = _SoftReg.ExpirationDate.ToShortDateString
        End If

        RemainingDaysValue.Text = String.Format(My.Resources.Term_RemainingDays, _SoftReg.RemainingTerm)
        Me.Update()

    End Sub

    '' Einfache closing des Fensters in Verbindung mit dem Ok - Button.
    Private Sub frmRegistration_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' For any close other than OK, if Answerkey no longer equals AuthorisationCode, Answerkey
        ' is set to AuthorisationCode and Check runs again. AuthorisationCode holds the
        ' constructor's Answerkey until a ProcessActivation call replaces it with the entered
        ' code.
        If Not Me.DialogResult = DialogResult.OK Then
            'In der Zwischenzeit kann die Registration bereits Aktiviert sein.
            If (_SoftReg.Answerkey() <> AuthorisationCode) Then
                ' set orginal registry before re_activate below
                _SoftReg.Answerkey = AuthorisationCode

                ' Reactivate with orginal registry
                _SoftReg.Check()
            End If
        End If
    End Sub


    ''' <summary>
    ''' In online mode the user must confirm first, and Cancel ends the method here. In offline mode
    ''' no confirmation is asked. The third-party name replaces the program name when set. The
    ''' consent timestamp depends on HandedOver, and any exception is logged with its type and shown
    ''' to the user.
    ''' </summary>
    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        Try
            If Not _GlobalEnvironment.UserWantOfflineRequest Then

                _log.WriteLogEntry($"Requesting via email", LogEntryType.Info_, "")

                If MessageBox.Show(
                    My.Resources.Msg_EmailNotProcessedByAutomatedSystem,
                    String.Format("{0}  {1}", _GlobalEnvironment.ProgramName, My.Resources.MsgBox_Caption),
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Information) = DialogResult.Cancel Then

                    Exit Sub

                End If

            ElseIf _GlobalEnvironment.UserWantOfflineRequest Then
                _log.WriteLogEntry($"Offline - Request", LogEntryType.Info_, "")
            End If

            Dim ProgramName As String = _GlobalEnvironment.ProgramName
            If Not String.IsNullOrEmpty(_3rdPartySoftwareName) Then
                ProgramName = _3rdPartySoftwareName
            End If
            Dim HandedOver As Boolean = EmailHandling.SendEmailWithRequestForRegistration(_UserData,
                                                              _UserDataEx,
                                                              ProgramName,
                                                              _SoftReg,
                                                              FlagEmailOnlineStatus,
                                                              _SystemHasEmailClient,
                                                              _GlobalEnvironment.UserWantOfflineRequest)

            DisplayCurrentRegInfo()
            ' The consent timestamp is written after the mail has been handed over or the offline
            ' request saved.
            If HandedOver Then WriteTimeStampSubmittedToDalnonoDSGVO()
        Catch ex As Exception
            _log.WriteLogEntry($"Requesting via email failed() {ex.GetType()}", LogEntryType.Exception_, "")
            MessageBox.Show(ex.Message.ToString(), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnInternet_Click(sender As Object, e As EventArgs) Handles btnInternet.Click
        _log.WriteLogEntry($"Requesting via webbrowser to {CommonData.WebserviceUrl}", LogEntryType.Info_, "")
        Try
            ' The browser URL removes "/register" from the service URL and appends the request key
            ' and the user GUID. So a base ending in /register becomes the base followed by
            ' /request/<request key>/guid/<GUID>.
            System.Diagnostics.Process.Start(String.Format("{0}/request/{1}/guid/{2}", Replace(CommonData.WebserviceUrl, "/register", String.Empty), _SoftReg.Requestkey, _UserData.GUID))
        Catch ex As Exception
            _log.WriteLogEntry($"Requesting via webbrowser failed {ex.Message}", LogEntryType.Exception_, "")
            MessageBox.Show(ex.Message, $"{_GlobalEnvironment.ProgramName} - Requesting webservice via browser", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs)
        Dim ctl As Control = txtUserID
        Dim copyThread As New Thread(AddressOf CopyTextToClipboard)
        copyThread.TrySetApartmentState(ApartmentState.STA)
        CopyTextToClipboard(ctl)
    End Sub

    ''' <summary>
    ''' Clipboard errors are shown to the user instead of being passed on to the caller.
    ''' </summary>
    Private Shared Sub CopyTextToClipboard(ctrl As Control)

        Try
            System.Windows.Forms.Clipboard.SetText(ctrl.Text.ToString())
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the raw answer, the application name (the third-party name when set) and the version
    ''' to ErrorHandling. On success its Result goes into the key box. On failure the progress
    ''' display stops and a message appears. When Result is empty, the message is a generic one plus
    ''' the raw answer. Otherwise it shows Result itself, with an exclamation icon when
    ''' VersionIsNotActiv is True and an error icon when it is False.
    ''' </summary>
    Private Function Evaluate_AnswerFromWebservice(ByVal Result As String) As Boolean

        Dim AppName As String = Application.ProductName
        If Not String.IsNullOrEmpty(_3rdPartySoftwareName) Then
            AppName = _3rdPartySoftwareName
        End If

        Dim ErrHandling As New ErrorHandling(Result,
                                             AppName,
                                             Application.ProductVersion)

        If ErrHandling.Success Then
            txtAuthoristaionCode.Text = ErrHandling.Result
            picActivationResult.BackgroundImage = My.Resources.Check
            _log.WriteLogEntry($"Webrequest successed", LogEntryType.Info_, "")
        Else
            ProgressBar.Visible = False
            Timer1.Enabled = False
            _log.WriteLogEntry($"Webrequest failed {ErrHandling.Result}", LogEntryType.Error_, "")

            If String.IsNullOrEmpty(ErrHandling.Result) Then
                MessageBox.Show(String.Format("{0}{1}{2}{3}", My.Resources.Msg_Error_WebSeviceRespondNull, Environment.NewLine, Environment.NewLine, Result),
                                My.Resources.MsgBox_Caption,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Else
                Select Case ErrHandling.VersionIsNotActiv()
                    Case False
                        MessageBox.Show(ErrHandling.Result.ToString(),
                                     My.Resources.MsgBox_Caption,
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Error)
                    Case True
                        MessageBox.Show(ErrHandling.Result.ToString(),
                                     My.Resources.MsgBox_Caption,
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Exclamation)
                End Select

            End If
        End If
        Return ErrHandling.Success
    End Function

    Private Sub btnEditUserData_Click(sender As Object, e As EventArgs) Handles btnEditUserData.Click
        Show_Edit_UserData()
    End Sub

    ''' <summary>
    ''' The dialog's UserData and UserDataEx are read before ShowDialog, so these are the objects
    ''' the dialog was constructed with. After OK, the user data is read back from its file and
    ''' handed to the request data. If the marketing flag changed and was not yet submitted, an
    ''' online request starts with _RequestInitiatedByChangedUserData set, so the changed-data
    ''' message follows.
    ''' </summary>
    Private Sub Show_Edit_UserData()


        Using _frmUserData As New frmUserData(_UserData, _UserDataEx, _ListOfSatelliteAssemlies)
            ' Pass UserData To and fro the dialog

            _UserData = _frmUserData.UserData
            _UserDataEx = _frmUserData.UserDataEx
            _frmUserData.ShowDialog()

            Select Case _frmUserData.DialogResult
                Case DialogResult.OK
                    Me.btnRequestOnline.Enabled = IsEmailOk()

                    ' If an email address was pronposed, ensure to reintialize the automatic soft registration
                    Try
                        'UserReg.dat mit UserDate is überschrieben
                        _UserData = HandleUserData.XMLDeSerialize(Of UserData)(_FileName_UserRegData, False)
                        If Not _AutoReg Is Nothing Then
                            _AutoReg.UserData = _UserData
                        Else
                            Initiate_AutoSoftReg()
                        End If
                    Catch ex As Exception
                        If System.Diagnostics.Debugger.IsAttached Then
                            System.Diagnostics.Debugger.Break()
                        End If

                    End Try

                    ' Depends on the if there was any changed marketing flag set by user automatically request the webservice 
                    Try

                        If _UserDataEx.UserHasChangedMarketingFlag = True AndAlso
                        _UserDataEx.ChangedMarketingInfoWasSubmittedToDalnono = False Then

                            btnRequestOnline.Enabled = False
                            _RequestInitiatedByChangedUserData = True
                            Execute_ManuellRequest()

                        End If
                    Catch ex As Exception

                        If System.Diagnostics.Debugger.IsAttached Then
                            System.Diagnostics.Debugger.Break()
                        End If

                    End Try
                Case DialogResult.Cancel

            End Select

        End Using

    End Sub

    ''' <summary>
    ''' The button only constructs ShowPrivacyHelper inside Using; the object is disposed right
    ''' after construction.
    ''' </summary>
    Private Sub btnDataPrivacy_Click(sender As Object, e As EventArgs) Handles btnDataPrivacy.Click
        Using _frmPrivacyHelper = New ShowPrivacyHelper()
        End Using
    End Sub

    ''' <summary>
    ''' While the environment reports a request in progress, the click only changes the caption, and
    ''' RunWorkerCompleted later restores it from Tag.
    ''' </summary>
    Private Sub btnRequestOnline_Click(sender As Object, e As EventArgs) Handles btnRequestOnline.Click
        If Not _GlobalEnvironment.IsRequestingWebservice Then
            ' Disable to prevent double click
            btnRequestOnline.Enabled = False
            Execute_ManuellRequest()
        Else
            btnRequestOnline.Text = My.Resources.RequestIsRunning
        End If
    End Sub
    ''' <summary>
    ''' Also handles the environment's OnTriggerOnlineRequest event, so threshold checks and other
    ''' dialogs end up here as well as the button.
    ''' </summary>
    Private Sub Execute_ManuellRequest() Handles _GlobalEnvironment.OnTriggerOnlineRequest

        If _Connection Is Nothing Then
            _Connection = New Connection()
        End If

        Me.ToolTip.SetToolTip(btnRequestOnline, "")

        ' Waits on the calling thread for the worker to be free and the connection to report
        ' online. Each try sleeps 250 ms, for at most 11 tries (ct 0 to 10), about 2.75 s in
        ' total. After the last try the method continues either way.
        Dim ct As Integer = 0
        Do
            If BackgroundWorker_Request.IsBusy Or Not _Connection.IsOnline Then
                Thread.Sleep(250)
            ElseIf Not BackgroundWorker_Request.IsBusy AndAlso _Connection.IsOnline Then
                Exit Do
            End If
            ct += 1
        Loop While (ct <= 10)

        ' Reset the tooltip text
        Me.ToolTip.SetToolTip(btnRequestOnline, My.Resources.ToolTip_btnRequestOnline)

        ' After a plus-key activation, the user must confirm that a new code should be requested
        ' online; No ends the method here.
        If (ActivatedWithPluskey = True) Then
            If (MessageBox.Show(String.Format(My.Resources.Msg_Info_ProgramWasActivatedWithPlusKey, Environment.NewLine, My.Resources.Msg_Question_WantRequestNewCodeOnline),
                                My.Resources.MsgBox_Caption,
                                MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question) = DialogResult.No) Then
                Exit Sub
            End If
        End If

        ' Without registration consent only the explanation is shown. Otherwise a valid email and
        ' a GUID are required; with both, the progress bar appears and the worker starts unless it
        ' is busy. If either is missing, the user data dialog opens instead.
        If Not _DataDSVGO Is Nothing AndAlso
               Not _DataDSVGO.IsConsentRegistration Then
            HandleDSGVO.Msg_NoRegistrationWithoutConsent()
        Else

            If Not _UserData Is Nothing Then
                If IsEmailOk() AndAlso
                    Not String.IsNullOrEmpty(_UserData.GUID) Then
                    If BackgroundWorker_Request.IsBusy = True Then
                        Exit Sub
                    End If

                    ProgressBar.Visible = True
                    StartOnlineRequestToWebservice()
                Else
                    Show_Edit_UserData()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' IsBusy is checked again here because the first paint, the threshold check and the manual
    ''' request all reach this method.
    ''' </summary>
    Private Sub StartOnlineRequestToWebservice()
        'Start RequestWebservice Backgroundworker
        If Not Me.BackgroundWorker_Request.IsBusy Then
            PrepareInternalSettingsForUI()
            Me.BackgroundWorker_Request.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Connection.DisplayOnlineMessage is set on the type, which switches off the connection's own
    ''' message for later checks. The progress bar starts at 0, and Timer1 advances it until
    ''' RunWorkerCompleted stops the timer.
    ''' </summary>
    Private Sub PrepareInternalSettingsForUI()
        ' Define the connection to the webserver which is running in backgroundwork mode
        Dim _Conn As New Connection()
        Connection.DisplayOnlineMessage = False

        ' set progress bar and time inicator
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        Timer1.Enabled = True
        _ticks = 0

    End Sub


    ''' <summary>
    ''' Returns the inner XML of the answer's root element when it passes
    ''' ValidatingRegEx.TestAnswerKey, otherwise an empty string. For example, for
    ''' "&lt;r&gt;KEY&lt;/r&gt;" the candidate tested is "KEY".
    ''' </summary>
    Private Function Evaluate_XML_Serial(ByVal AnswerFromWebservice_XML As String) As String
        'Create an instance of the class Evaluate_XML_Serial
        Dim xmlDoc As New XmlDocument()
        Dim strAuthorisationCode As String

        Try
            xmlDoc.LoadXml(AnswerFromWebservice_XML)
        Catch ex As Exception
            _log.WriteLogEntry($"Evaluate XML Serial from webservice answer: {ex.Message}", LogEntryType.Error_, "")
        End Try

        strAuthorisationCode = xmlDoc.DocumentElement.InnerXml

        'Verify whether the answer is a valid answer key.
        If ValidatingRegEx.TestAnswerKey(strAuthorisationCode) Then
            Return strAuthorisationCode
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Returns False at once when there is no user data, without a message and without changing
    ''' _isEmailOk. An empty or badly formed address sets _isEmailOk to False and calls
    ''' Message_EmailAddressFailed, which may open the user data dialog.
    ''' </summary>
    Private Function IsEmailOk() As Boolean
        'primer paso: determinar si la direcion de email retorna nothing

        If _UserData Is Nothing Then
            Return False
        Else

            ' segunda etapa Validacion del formato de correo
            If String.IsNullOrEmpty(_UserData.Email) Then
                _isEmailOk = False
                Message_EmailAddressFailed()
            Else
                If ValidatingRegEx.TestEmail(_UserData.Email) Then
                    _isEmailOk = True
                Else
                    _isEmailOk = False
                    Message_EmailAddressFailed()
                End If
            End If
        End If

        Return _isEmailOk

    End Function

    ''' <summary>
    ''' Method checks whether the user has configured a valid emailaddress and triggers if necessary
    ''' the message dialog with the shortcut to the ./settings dialog. If the user will not change the 
    ''' emailadress, the flag IsMsgEmailAddressDeclined is set to true to avoid multiple message, def
    ''' dialogs. This message will be shown up if something is wrongly configured.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Message_EmailAddressFailed()
        ' A Static local in an instance method, so the prompt appears at most once per form
        ' instance; it is set only after the user data dialog has closed.
        Static IsMsgEmailAddressDeclined As Boolean = False
        If IsMsgEmailAddressDeclined = False Then
            MessageBox.Show(
                String.Format(My.Resources.Msg_PleaseEnterE_MailAddress, Environment.NewLine),
                $"{_GlobalEnvironment.ProgramName}  {My.Resources.MsgBox_Caption}",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Show_Edit_UserData()
            IsMsgEmailAddressDeclined = True
        End If
    End Sub


    ''' <summary>
    ''' The caption divides the tick count by ten and adds "s", so 25 ticks show "2.5 s". The bar
    ''' reaches 100 on one tick and restarts from 1 on the next, so it cycles during a long request.
    ''' </summary>
    Private Sub Timer1_Tick1(sender As Object, e As EventArgs) Handles Timer1.Tick

        _ticks += 1
        ProgressBar.Value = _ticks
        ProgressBar.Text = $"{_ticks / 10} s"
        ' uptime in seconds
        If _ticks = 100 Then
            _ticks = 0
        End If
        Me.Update()
    End Sub

    ''' <summary>
    ''' Ranges are checked in order. 0 or less is expired (red, OK disabled); 1 to 4 is red with a
    ''' grace-period hint on OK; 5 to 30 is red and hides Cancel; above 30 is black and hides
    ''' Cancel. So Cancel keeps its earlier visibility only at 4 days or fewer; with 20 days left it
    ''' is hidden even for splash starts.
    ''' </summary>
    Private Sub DrawRegistrationInfo_RemainingTerm()

        Dim remainingDays As Integer = _SoftReg.RemainingTerm

        Select Case remainingDays ' _remainingDays
            Case Is <= 0
                ' Remaining days are 0, so the trial version is expired.
                RemainingDaysValue.ForeColor = Color.Red
                ToolTip.SetToolTip(Me.btnCancel, String.Format(My.Resources.ToolTip_ApplicationTerminatedWithoutActivation, Environment.NewLine))
                SetText_OkButton()
                btnOk.Enabled = False

            Case Is <= 4
                RemainingDaysValue.ForeColor = Color.Red
                ToolTip.SetToolTip(Me.btnCancel, String.Format(My.Resources.ToolTip_ApplicationTerminatedWithoutActivation, Environment.NewLine))
                ToolTip.SetToolTip(Me.btnOk, String.Format(My.Resources.ToolTip_HintRunOnlyGracePeriod3Days, Environment.NewLine))
                SetText_OkButton()

            Case Is <= _WarningLimitRemainingPeriod
                ' Verbleibende Tage liegen zwischen 4 und 30, deshalb rot
                RemainingDaysValue.ForeColor = Color.Red
                ToolTip.SetToolTip(Me.btnOk, String.Format(My.Resources.ToolTip_CloseThisDialog, Environment.NewLine))
                SetText_OkButton()
                btnCancel.Visible = False

            Case Else
                ' Remaining gras days are more than 30 -   " is ok 
                RemainingDaysValue.ForeColor = Color.Black
                ToolTip.SetToolTip(Me.btnOk, String.Format(My.Resources.ToolTip_CloseThisDialog, Environment.NewLine))
                SetText_OkButton()
                btnCancel.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' From the splash screen the button reads Start, since OKButton_Click raises the Start event
    ''' for the host; otherwise it reads OK and gets the close tooltip.
    ''' </summary>
    Private Sub SetText_OkButton()
        ' Change the text of OK - Button from OK to Start
        If CalledfromSplash Then
            btnOk.Text = My.Resources.Term_Start
        Else
            btnOk.Text = My.Resources.Term_OK
            ToolTip.SetToolTip(btnOk, My.Resources.ToolTip_CloseThisDialogBox)
        End If
    End Sub

    ''' <summary>
    ''' Logs how the term changed since construction; for example, 10 days before and 365 now is
    ''' logged as extended. It then stops logging, raises Start for the host and closes the form.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click

        If _PreviousRemainingDays = _SoftReg.RemainingTerm Then
            _log.WriteLogEntry($"The remaining term is not changed", LogEntryType.Info_, "")
        ElseIf _PreviousRemainingDays > _SoftReg.RemainingTerm Then
            _log.WriteLogEntry($"The remaining term has been shortened", LogEntryType.Info_, "")
        Else
            _log.WriteLogEntry($"The remaining term was extended", LogEntryType.Info_, "")
        End If

        _log.StopLogging()
        RaiseEvent Start(Me, EventArgs.Empty)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Called by the host through the interface. A language chosen in the user data dialog
    ''' overrides the passed culture, and the flag is cleared so this override happens only once.
    ''' Afterwards the term colours, header and registration info are redrawn in the new language.
    ''' </summary>
    Public Sub RefreshText(ByVal culture As System.Globalization.CultureInfo) Implements ISoftRegAuto_frmRegistration.RefreshText

        _log.WriteLogEntry($"RefreshText Set langugage to {culture} Trigger: ISoftRegAuto_frmRegistration.RefreshText", LogEntryType.Info_, "")
        CapturingOrRestoringControlCollection()

        Me.Setlanguage(culture.ToString())
        If _GlobalEnvironment.LanguageChangedByUserDataDialog = True Then
            Setlanguage(_GlobalEnvironment.LanguageSelctedByUserDataDialog.ToString())
            _GlobalEnvironment.LanguageChangedByUserDataDialog = False
        End If
        DrawRegistrationInfo_RemainingTerm()
        Set_HeaderText()
        DisplayCurrentRegInfo()

        Me.Invalidate()
        Me.Update()
    End Sub

    Private Sub SetToolTips()

        ToolTip.SetToolTip(btnRequestOnline, My.Resources.ToolTip_btnRequestOnline)
        ToolTip.SetToolTip(btnInternet, String.Format(My.Resources.ToolTip_btnInternet, Environment.NewLine))
        ToolTip.SetToolTip(btnEditUserData, String.Format(My.Resources.ToolTip_btnEditUserData, Environment.NewLine))
        ToolTip.SetToolTip(Me.btnEmail, String.Format(My.Resources.ToolTip_btnEmail, Environment.NewLine))
        ToolTip.SetToolTip(GroupBoxOnlineActivation, String.Format(My.Resources.ToolTip_AdviceImmediateActivation, Environment.NewLine))

        ToolTip.SetToolTip(txtAuthoristaionCode, My.Resources.ToolTip_InputFieldAuthorisationCode)
        ToolTip.SetToolTip(btnActivate, String.Format(My.Resources.ToolTip_ManuallyActivation, Environment.NewLine))
        ToolTip.SetToolTip(btnLanguage, String.Format(My.Resources.ToolTip_btnLanguage, Environment.NewLine))

        ToolTip.SetToolTip(btnCancel, My.Resources.ToolTip_btnCancel)
        ToolTip.SetToolTip(btnOk, My.Resources.ToolTip_btnStart)
        ToolTip.SetToolTip(btnSettings, My.Resources.ToolTip_btnSettings)
        ToolTip.SetToolTip(picPlusKey, My.Resources.ToolTip_SpecialKey)


        DisplayOnlineStatus_Result()
    End Sub

    ''' <summary>
    ''' Handles the environment's language event. It applies the language and sets
    ''' LanguageChangedByUserDataDialog, so a later RefreshText or OnLoad reapplies this choice. It
    ''' then passes the culture name on through OnLanguageChanged.
    ''' </summary>
    Private Sub Setlanguage(e As EventArgs_String) Handles _GlobalEnvironment.OnLanguageChanged
        Setlanguage(e.String_Value)
        ' Report to the user control that the language was changed
        _GlobalEnvironment.LanguageChangedByUserDataDialog = True
        RaiseEvent OnLanguageChanged(New EventArgs_String(e.String_Value.ToString()))

        ' Set up the ToolTip text for the object.
        SetToolTips()
    End Sub

    ''' <summary>
    ''' Applies the form's localized resources for the culture, then those of every control. It then
    ''' sets both thread cultures so My.Resources texts follow. The agent string is rebuilt, and
    ''' once a layout has been captured, the saved layout is reapplied over whatever ApplyResources
    ''' set. An unknown culture name makes the CultureInfo constructor throw before anything
    ''' changes.
    ''' </summary>
    Private Sub Setlanguage(ByVal Culture As String)

        _log.WriteLogEntry($"frmRegistration Language Changed to {Culture}", LogEntryType.Info_, "")

        Dim langProfile As New CultureInfo(Culture)
        Dim componentResource As New System.ComponentModel.ComponentResourceManager(Me.GetType)
        ' The form's own resources ("$this") bring back the designer's ClientSize, so the size is
        ' kept.
        Dim formSize As Size = Me.Size
        'Assign specific culture to main form to populate it with regional resources
        componentResource.ApplyResources(Me, "$this", langProfile)
        Me.Size = formSize
        'Add additional resources to all other controls, containers
        ApplyRessourcesAllControls(Me, componentResource, langProfile)
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(Culture)

        System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(Culture)

        lblDebugCurrentUICultureValue.Text = Thread.CurrentThread.CurrentUICulture.DisplayName
        lblOsVersionValue.Text = CommonData.OperatingSystem()

        If Not _UserData Is Nothing Then
            Get_AgentVersion(_UserData)
        End If
        LabelAgent.Text = _GlobalEnvironment.Agent

        If (_GlobalEnvironment.InitialfrmRegistration) Then
            If (_GlobalEnvironment.ListTagsFrmRegistration.Any) Then
                ReAssignTagContentToControl(Me)
            End If
        End If

        DisplayCurrentRegInfo()

        _btnEmailText = btnEmail.Text
        Set_HeaderText()
        SetToolTips()

    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first, applying resources to a control's children before the
    ''' control itself, with each control's Name as the resource key.
    ''' </summary>
    Private Sub ApplyRessourcesAllControls(ByVal control As Control, ByVal resManager As ComponentResourceManager, ByVal cInfo As CultureInfo)
        For Each ctl As Control In control.Controls
            'The CultureInfo object passed into the Applyresources Is a current application 
            'side machine culture (in this case: gCultureName).
            If ctl.Controls.Count > 0 Then ApplyRessourcesAllControls(ctl, resManager, cInfo)
            resManager.ApplyResources(ctl, ctl.Name, cInfo)
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseDown(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles panelTop.MouseDown, lblHeader_1.MouseDown, Me.MouseDown
        ' Dragging is disabled for splash starts; the mouse handlers then leave the form where it
        ' is.
        If _CalledFromSplash Then
            Exit Sub
        End If

        _MouseButton = e.Button
        Me.Update()

        With _CurrentPosition
            ' This is the cursor's offset from the form's top-left corner, whichever control was
            ' pressed. OnMouseMove places the form so that the cursor keeps that offset.
            .X = Cursor.Position.X - Me.Left
            .Y = Cursor.Position.Y - Me.Top
        End With

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseMove(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles panelTop.MouseMove, lblHeader_1.MouseMove, Me.MouseMove
        If _CalledFromSplash Then
            Exit Sub
        End If

        Select Case _MouseButton

            Case MouseButtons.Left
                ' Keeps the cursor's offset from mouse down: with an X offset of 60 and the cursor
                ' at X 300, Left becomes 240.
                Me.Top = (System.Windows.Forms.Cursor.Position.Y - _CurrentPosition.Y)
                Me.Left = (System.Windows.Forms.Cursor.Position.X - _CurrentPosition.X)
                Me.Update()

            Case MouseButtons.None
                Me.Update()
            Case Else
        End Select

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseUp(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles panelTop.MouseUp, lblHeader_1.MouseUp, Me.MouseUp
        If _CalledFromSplash Then
            Exit Sub
        End If

        ' Ends the drag; later moves without a pressed button only refresh the form.
        _MouseButton = MouseButtons.None
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' At 4 days or fewer, when started from the splash screen, cancelling closes the form,
        ' raises OnRegistrationCancelled for the host and exits the application. In every other
        ' case it only closes the form.
        If _SoftReg.RemainingTerm <= 4 AndAlso _CalledFromSplash Then

            ' End form without activation,
            ' Then close the whole application here
            Me.Close()

            RaiseEvent OnRegistrationCancelled(Me, EventArgs.Empty)
            Application.Exit()
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the connection worker. It shows the yellow status image and creates the Connection
    ''' whose result DisplayOnlineStatus_Result reads afterwards.
    ''' </summary>
    Private Sub DisplayOnlineStatus()

        picOnlineStatus.BackgroundImage = My.Resources.Ball_yellow
        ToolTip.SetToolTip(btnEmail, String.Format(My.Resources.ToolTip_StatusYellow, Environment.NewLine))
        Me.Invalidate()
        _Connection = New Connection()
    End Sub

    Private Sub BackgroundWorker_Connection_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker_Connection.DoWork

        DisplayOnlineStatus()
    End Sub

    Private Sub BackgroundWorker_Connection_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker_Connection.RunWorkerCompleted

        DisplayOnlineStatus_Result()

    End Sub

    ''' <summary>
    ''' Without a connection object, only a repaint is requested. Offline results show the offline
    ''' image, with a tooltip that tells a reachable gateway apart from no network. The Static
    ''' IsOnline belongs to the form instance and switches the image to online only on the first
    ''' online result; nothing here clears it again.
    ''' </summary>
    Private Sub DisplayOnlineStatus_Result()

        If Not _Connection Is Nothing Then
            Static IsOnline As Boolean

            Select Case _Connection.IsOnline
                Case False
                    Select Case _Connection.NetWorkStatus
                        Case False
                            picOnlineStatus.BackgroundImage = My.Resources.user_offline
                            ToolTip.SetToolTip(picOnlineStatus, My.Resources.ToolTip_StatusRed_Offline)
                            _FlagEmailOnlineStatus = False
                        Case True
                            ' Gateway is reachable, but not the Internet. It doesn't make sense at this point to start
                            ' with irrelevant processes. 
                            picOnlineStatus.BackgroundImage = My.Resources.user_offline
                            ToolTip.SetToolTip(picOnlineStatus, My.Resources.ToolTip_StatusBlue_Indifferent)
                            _FlagEmailOnlineStatus = False
                    End Select

                Case True
                    If IsOnline = False Then
                        IsOnline = True
                        picOnlineStatus.BackgroundImage = My.Resources.user_online
                        ToolTip.SetToolTip(picOnlineStatus, My.Resources.ToolTip_StatusGreen_Online)
                        _FlagEmailOnlineStatus = True

                    End If
            End Select
        End If

        Me.Invalidate()

    End Sub
    ''' <summary>
    ''' Process.Start with a mailto: address opens the default mail handler. A Win32Exception, which
    ''' Process.Start raises when it cannot start a handler, gets its own message.
    ''' </summary>
    Private Sub LinkLabel_Mail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_Mail.LinkClicked
        Try
            System.Diagnostics.Process.Start(STR_Mailto & DirectCast(sender, LinkLabel).Text)
        Catch ex As System.ComponentModel.Win32Exception
            MessageBox.Show(My.Resources.CreatingEMailFailed, My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Both link labels open their own text through the shell, so each label's text must be
    ''' something the shell can open.
    ''' </summary>
    Private Sub LinkLabel_Web_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Web.LinkClicked,
        LinkLabel_Meldator.LinkClicked
        Try
            System.Diagnostics.Process.Start(DirectCast(sender, LinkLabel).Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Debug-only button, visible only under a debugger (see OnLoad), that flips the email-client
    ''' flag passed to the email routine.
    ''' </summary>
    Private Sub btnAllowEmail_Click(sender As Object, e As EventArgs) Handles btnAllowEmail.Click
        _SystemHasEmailClient = Not _SystemHasEmailClient

    End Sub

    Private Sub btnSendLogFile_Click(sender As Object, e As EventArgs)

    End Sub

    Public ReadOnly Property Debug_CurrentUICulture() As System.Globalization.CultureInfo
        Get
            Return System.Globalization.CultureInfo.CurrentUICulture
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the request for Online registration was done due to a change by eg. of the userdata in
    ''' change RegistrationDate
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RequestInitiatedByChangedUserData_StatusChangedByEvent(e As EventArgs_Boolean) Handles _GlobalEnvironment.OnChanged_StatusRequestInitiatedByChangedUserData
        ' The environment's status event sets this flag; SuccessfullyActivated reads it and clears
        ' it after the next activation.
        Me.RequestInitiatedByChangedUserData = e.BooleanValue
    End Sub

    Public Property RequestInitiatedByChangedUserData As Boolean
        Get
            Return _RequestInitiatedByChangedUserData
        End Get
        Set(value As Boolean)
            _RequestInitiatedByChangedUserData = value
        End Set
    End Property

    ''' <summary>
    ''' Toggles the embedded language panel. Each time the panel opens, a new selector form for the
    ''' found satellite languages is created and docked into it.
    ''' </summary>
    Private Sub btnLanguage_Click(sender As Object, e As EventArgs) Handles btnLanguage.Click
        If Panel_Language.Visible Then
            Panel_Language.Visible = False

        Else
            Panel_Language.Visible = True
            Panel_Language.BringToFront()

            Dim languageSelector As frmLanguageSelector = New frmLanguageSelector(_ListOfSatelliteAssemlies)
            DockWinInControl(languageSelector, Panel_Language)
            languageSelector.Show()

        End If
    End Sub

    ''' <summary>
    ''' A form can be placed inside another control only when it is not top-level; without a border
    ''' and filling the container, it appears as part of the panel.
    ''' </summary>
    Public Shared Sub DockWinInControl(wForm As Form, Cont As Control)

        wForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        wForm.TopLevel = False
        wForm.Dock = DockStyle.Fill
        Cont.Controls.Add(wForm)
    End Sub

    ''' <summary>
    ''' Opens the registration help file at topic ID "1000" and then shows a notice that help is not
    ''' implemented yet.
    ''' </summary>
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

        HelpProvider.HelpNamespace = CommonData.HelpNamespace_Registration
        System.Windows.Forms.Help.ShowHelp(Me.btnHelp, HelpProvider.HelpNamespace, HelpNavigator.TopicId, "1000")
        MessageBox.Show(My.Resources.btnHelp_NotImplementedYet, "Help", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' The limit settings dialog edits _UserDataEx, which is written back to its file whatever the
    ''' dialog result; a write failure only breaks into an attached debugger.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        Dim limitRequest As New frmLimitRequest(_UserDataEx)
        limitRequest.ShowDialog()
        Try
            HandleUserData.XMLSerialize(_UserDataEx, HandleUserData.GetFileName_UserRegDatEx(), Nothing)
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the plus-key icon swaps it for the hint text, and lblPlusKey_Click swaps back.
    ''' </summary>
    Private Sub picPlusKey_Click(sender As Object, e As EventArgs) Handles picPlusKey.Click
        lblPlusKey.Visible = True
        picPlusKey.Visible = False
    End Sub

    Private Sub lblPlusKey_Click(sender As Object, e As EventArgs) Handles lblPlusKey.Click
        lblPlusKey.Visible = False
        picPlusKey.Visible = True
    End Sub

    ''' <summary>
    ''' Offline mode is stored in the shared environment, where btnEmail_Click reads it. Checking it
    ''' removes the button's image and sets the offline caption; unchecking restores the mail icon
    ''' and the caption saved in _btnEmailText.
    ''' </summary>
    Private Sub chkRegisterOffline_CheckedChanged(sender As Object, e As EventArgs) Handles chkRegisterOffline.CheckedChanged

        _GlobalEnvironment.UserWantOfflineRequest = chkRegisterOffline.Checked
        If _GlobalEnvironment.UserWantOfflineRequest Then
            btnEmail.Image = Nothing
            btnEmail.Text = My.Resources.btnEmail_Offline_Registration
        Else
            btnEmail.Image = My.Resources.Mail_16x16
            btnEmail.Text = _btnEmailText
        End If
    End Sub

    ''' <summary>
    ''' Lets other parts of the program enable or disable the online request button through an
    ''' environment event.
    ''' </summary>
    Private Sub btnRequestOnline_EnableChanged(e As EventArgs_Boolean) Handles _GlobalEnvironment.OnChanged_EnableBtnRequestOnline
        btnRequestOnline.Enabled = e.BooleanValue
    End Sub

    ''' <summary>
    ''' Visits children before their parent, restoring location and size for each named control from
    ''' the captured list.
    ''' </summary>
    Private Sub ReAssignTagContentToControl(control As Control)

        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then ReAssignTagContentToControl(ctl)
            If Not ctl Is Nothing AndAlso Not String.IsNullOrEmpty(ctl.Name) Then
                RestoreTag(ctl, ctl.Name)
            End If
        Next
        Me.Update()
    End Sub

    ''' <summary>
    ''' Uses the first entry whose name matches exactly. Controls without an entry keep their
    ''' current location and size.
    ''' </summary>
    Private Sub RestoreTag(ctl_ As Control, Ctl_Name As String)

        For Each item As ControlTagInfo In _listContrlTagInfo
            If item.Name.Equals(Ctl_Name) Then
                If Not item Is Nothing Then
                    ctl_.Location = item.Location
                    ctl_.Size = item.Size
                    Me.Update()
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Definiert die Controlls aus einer Foreach-Schleife und übergibt die Namen zur Speicherung
    ''' </summary>
    ''' <param name="control">Control als Return</param>
    ''' <remarks></remarks>
    Private Sub CreateControlTag(control As Control)
        ' Records one entry per named control on each call, so a second call would add duplicate
        ' names; RestoreTag would then use the first entry.
        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then CreateControlTag(ctl)
            If Not ctl Is Nothing AndAlso Not String.IsNullOrEmpty(ctl.Name) Then
                AssignLocationInfoToControlTag(ctl, ctl.Name)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Übergibt die kompl. Form-Control und speichert in einem Generischen List die ControlInfo und den Namen.
    ''' </summary>
    ''' <param name="ctl_">Die Form-COntrolls übergeben und in einem Generischen List speichern.</param>
    ''' <param name="Ctl_Name">Name des Controls im Namensraum.</param>
    ''' <remarks></remarks>
    Private Sub AssignLocationInfoToControlTag(ctl_ As Control, Ctl_Name As String)


        ' Ctl_ speichert und assign in der generierten Liste

        _listContrlTagInfo.Add(New ControlTagInfo With {.Name = Ctl_Name, .Location = ctl_.Location, .Size = ctl_.Size})

    End Sub


    ''' <summary>
    ''' After the consent dialog, the agent string, layout and button states are refreshed.
    ''' Activation and the online request are re-enabled only when user data exists and registration
    ''' consent is given.
    ''' </summary>
    Private Sub btnDSVGO_Click(sender As Object, e As EventArgs) Handles btnDSVGO.Click

        Using _frmDSGVO As New frmDSGVO(_DataDSVGO)
            _frmDSGVO.ShowDialog()
        End Using

        If Not _UserData Is Nothing Then
            _UserData.Agent = _GlobalEnvironment.Agent
        End If

        ReAssignTagContentToControl(Me)

        If Not _UserData Is Nothing AndAlso IsRegistrationAllowed() Then
            btnActivate.Enabled = True
            btnRequestOnline.Enabled = True
        End If
    End Sub


    Private Sub lblRegKey5_LocationChanged(sender As Object, e As EventArgs) Handles lblRegKey5.LocationChanged
        Debug.WriteLine($"lblRegKey5 Location {lblRegKey5.Location.X},{lblRegKey5.Location.Y}")
    End Sub

End Class
