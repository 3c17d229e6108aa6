' Runs a program's registration start-up. The five-argument constructor copies the registration
' object's program id, general key and test/local flags into CommonData, then logs the user role.
' It then either loads and refreshes the XML user-data file, or builds default data when the file
' is missing. In that case it also sets the thread culture, saves the file and shows a welcome
' message and the user-data dialog. Get_AgentVersion reads consent flags through the HandleDSGVO
' singleton, writes an agent string into both the user data and GlobalEnvironment, and saves the
' file each time. Most helpers work on the shared UserData property rather than a parameter.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports SellaVia.SoftReg

Public Class InitAutoSoftReg
    Implements IDisposable

    ''' <summary>
    ''' Both are process-wide singletons, so the agent text stored in GlobalEnvironment here is what
    ''' any other holder of that instance sees.
    ''' </summary>
    Private WithEvents _HandelDSGVO As HandleDSGVO = HandleDSGVO.GetInstance
    Private WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance
    Private _connection As Connection = Nothing
    Private ReadOnly _FileName_UserRegData As String
    Private ReadOnly _Culture As CultureInfo
    Private _log As Logging = Logging.GetInstance
    ''' <summary>
    ''' Starts empty; the constructor replaces it with the caller's country list, which is then
    ''' handed unchanged to the user-data dialog.
    ''' </summary>
    Private _ListOfSatelliteAssemlies As New List(Of String)()

    ''' <summary>
    ''' Does no work: the file name stays Nothing and no data is loaded; only the five-argument
    ''' constructor runs the registration flow.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fills a fresh GUID, OS text, request code, creation time and agent string into UserData.
    ''' Errors are shown in a message box and not rethrown, so the caller continues with whatever
    ''' fields were already set. When UserData is Nothing it only shows a message pointing the user
    ''' to the log file.
    ''' </summary>
    Private Sub AssignDefaultDataToUserData(_SoftReg As IHDSoftReg)
        If _UserData IsNot Nothing Then

            Try
                With UserData
                    .GUID = CommonData.Generate_GUID(_log)
                    .Os = CommonData.OperatingSystem().ToString
                    .RequestCode = _SoftReg.Requestkey.ToString
                    ' Plain ToString uses the thread culture's date format. From NewUserDataFile
                    ' this runs before the culture is changed, so the culture in effect at entry
                    ' decides the stored text.
                    .DateCreated = Now.ToUniversalTime.ToString
                    ' Also saves the file, so the defaults above are persisted at this point.
                    Get_AgentVersion(UserData)
                End With
            Catch ex As Exception
                MessageBox.Show(String.Format("{0}{1}{2}", Environment.NewLine, ex.Message, Environment.NewLine),
                                     String.Format("Dalnono Software Registration - {0}", ex.GetType),
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Else
            MessageBox.Show(String.Format(
                "An unexpected error occured.{0}To solve this problem we pleased you to send us the software registration log file.{0}" &
                "It is a simple text file and it is located in 'c:\ProgramData\Dalnono\SoftReg.log'", Environment.NewLine), "Dalnono - Software Registration",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: defaults first, then culture, then save, then the dialogs. This puts the file
    ''' on disk with default values before the user sees anything.
    ''' </summary>
    Private Sub NewUserDataFile(_SoftReg As IHDSoftReg)
        _log.WriteLogEntry("The user data file was not found", Logging.LogEntryType.Error_)
        AssignDefaultDataToUserData(_SoftReg)

        UserData.UseWebservice = True
        ' An empty culture name means the invariant culture; both thread cultures are then forced
        ' to en-GB.
        If String.IsNullOrEmpty(Thread.CurrentThread.CurrentCulture.Name) Then
            _log.WriteLogEntry(String.Format("CurrentUICulture name {0}", "Invariant language"), Logging.LogEntryType.Error_)
            _log.WriteLogEntry(String.Format("Set CurrentUICulture to {0}", "en-GB"), Logging.LogEntryType.Error_)
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
            Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-GB")
        Else
            ' Otherwise the thread follows the installed UI culture. For example, an installed
            ' de-DE with a current en-US switches both CurrentCulture and CurrentUICulture to
            ' de-DE; if they already match, nothing changes.
            Dim tmpJEDEC = Globalization.CultureInfo.InstalledUICulture
            If tmpJEDEC.Name <> Thread.CurrentThread.CurrentCulture.Name Then
                Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(tmpJEDEC.Name)
                Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(tmpJEDEC.Name)
            Else
            End If
        End If
        _log.WriteLogEntry(String.Format("CurrentUICulture name {0}", Thread.CurrentThread.CurrentUICulture.Name), Logging.LogEntryType.Info_)
        _log.WriteLogEntry(String.Format("CurrentCulture name {0}", Thread.CurrentThread.CurrentCulture.Name), Logging.LogEntryType.Info_)

        HandleUserData.XMLSerialize(UserData, _FileName_UserRegData, _log)
        ShowWelcomeMessage()
        ShowUserDataForm()

        _log.WriteLogEntry(String.Format("Assign a new user-id {0}", UserData.GUID), Logging.LogEntryType.Info_)
        _log.WriteLogEntry("A new UserReg.dat file was created", Logging.LogEntryType.Info_)
    End Sub

    Private Sub ShowWelcomeMessage()
        MessageBox.Show(String.Format(My.Resources.Msg_WelcomeAndDisplayDatadialog, Environment.NewLine),
                        My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub ShowUserDataForm()
        ' The Using block disposes the dialog when it closes; the form gets the extended data and
        ' the country list as well as UserData.
        Using frmUserData As New frmUserData(UserData, UserDataEx, _ListOfSatelliteAssemlies)
            UserData = frmUserData.UserData
            frmUserData.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Acts only when the log file's owner name contains "Admin" and the process runs as
    ''' administrator. It then rewrites the log file, and rewrites UserReg.dat only if that file's
    ''' owner also contains "Admin". A failure on the log file shows a message and returns before
    ''' UserReg.dat is touched.
    ''' </summary>
    Private Sub TryToChangeFileOwnerIfAccessIsDenied()
        Dim isUpdated As Boolean
        Dim fileName_LogFile As String = String.Empty
        ' The empty string is passed in and the resolved log path is returned in its place.
        fileName_LogFile = HandleUserData.GetFileName_LogFile(fileName_LogFile)

        If AccessFileSystem.FileOwner(fileName_LogFile, _log).Contains("Admin") = True Then
            Select Case AccessFileSystem.IsAdministrator
                Case False
                Case True
                    '---------------------------------------------------------------------
                    'Here we are right to overwrite the failing file of UserReg.dat and
                    'UserData.dat
                    '---------------------------------------------------------------------
                    'We try to overwrite the logfile
                    '---------------------------------------------------------------------
                    Try
                        isUpdated = HandleUserData.WroteNewFile(fileName_LogFile, Nothing)
                        '-----------------------------------------------------------------------------
                        'We don' check isUpdated, because we try to overwrite the SofReg.log file
                        '-----------------------------------------------------------------------------
                    Catch ex As Exception
                        MessageBox.Show(String.Format(My.Resources.Msg_InsufficientAccessRights, Environment.NewLine,
                                        ex.Message), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    '---------------------------------------------------------------------
                    'We try to overwrite the UserReg.dat
                    '---------------------------------------------------------------------
                    Try
                        Dim fileName_UserReg As String = String.Empty
                        fileName_UserReg = HandleUserData.GetFileName_UserReg_Dat()
                        If AccessFileSystem.FileOwner(fileName_UserReg, _log).Contains("Admin") = True Then
                            isUpdated = HandleUserData.WroteNewFile(fileName_UserReg, Nothing)
                        End If
                    Catch ex As Exception
                        MessageBox.Show(String.Format(My.Resources.Msg_InsufficientAccessRights, Environment.NewLine,
                                        ex.Message), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select
        Else
            'Nothing to do, reset the ACL of our File is not possible.
        End If
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue is set on every call, whatever disposing is, so logging is stopped at most
        ' once.
        If Me.disposedValue = False Then
            If disposing Then
                ' Exceptions from StopLogging are swallowed so disposal does not throw from here.
                Try
                    _log.StopLogging()
                Catch ex As Exception

                End Try
            End If
        End If
        Me.disposedValue = True
    End Sub


    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' The CommonData values are set before any path is resolved or file read. The rest of the
    ''' constructor picks one of three outcomes: refresh an existing readable file, rebuild an
    ''' unreadable one, or create a missing one through NewUserDataFile.
    ''' </summary>
    Public Sub New(ByVal _SoftReg As IHDSoftReg, ByVal _ProgramName As String, _Countrylist As List(Of String),
                   Optional _IsTest As Boolean = False, Optional _IsLocal As Boolean = False)

        Application.EnableVisualStyles()
        CommonData.RegCode = _SoftReg.ProgramID
        CommonData.RegGeneralKey = _SoftReg.GeneralKey
        CommonData.IsLocal = _IsLocal
        CommonData.IsTest = _IsTest
        _ListOfSatelliteAssemlies = _Countrylist
        SoftReg = _SoftReg

        _FileName_UserRegData = HandleUserData.GetFileName_UserReg_Dat
        '--------------------------------------------------------------------------------------
        'By calling HandleSoftwareRegistration.GetUserRole the user role is written 
        'to SoftReg.log
        'Get user right
        '--------------------------------------------------------------------------------------
        Dim tmpListOfUserStatus As New List(Of String)
        Dim vUserRole_ As String = String.Empty
        tmpListOfUserStatus = HandleUserData.GetUserRole

        ' Each role is followed by a space, e.g. {"User","Admin"} gives "User Admin "; a Nothing
        ' or empty list leaves the text empty.
        If tmpListOfUserStatus IsNot Nothing AndAlso tmpListOfUserStatus.Any Then
            For Each _vList In tmpListOfUserStatus
                vUserRole_ += String.Format("{0} ", _vList)
            Next
        End If
        _log.WriteLogEntry(String.Format("UserRole is: {0}", vUserRole_))

        _log.WriteLogEntry(String.Format("Begin registration procedure for {0} with the Programm-ID {1}", _ProgramName, CommonData.RegCode))
        _log.WriteLogEntry("Process file UserReg.dat")
        '-------------------------------------------------------------------------------------------------------------------------------------------
        'If the file does not exist a new file will be created. To force this procedure only delete File UserReg.dat
        'In the default there are two files: 'UserReg.dat and 'UserData.dat
        '------------------------------------------------------------------------------------------------------------
        If My.Computer.FileSystem.GetFileInfo(_FileName_UserRegData.ToString()).Exists = True Then
            'Read the DataObject
            Try
                ' A read failure is logged and UserData set to Nothing, so the rebuild branch
                ' below handles both a throw and a Nothing result.
                UserData = HandleUserData.XMLDeSerialize(Of UserData)(_FileName_UserRegData, False)
            Catch ex As Exception
                _log.WriteLogEntry(String.Format("Try to read UserReg.dat {0}", ex.Message), Logging.LogEntryType.Exception_)
                UserData = Nothing
            End Try

            ' The Else branch runs when XMLDeSerialize returns Nothing or throws; in both cases
            ' UserData is Nothing here.
            If UserData IsNot Nothing Then
                Get_AgentVersion(UserData)

                With UserData
                    .Os = CommonData.OperatingSystem().ToString
                    .RequestCode = _SoftReg.Requestkey
                    ' Fixed custom pattern with four fraction digits and the hour offset; "/" and
                    ' ":" are still the culture's date and time separators.
                    .DateLastModified = String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now)
                    .Agent = _GlobalEnvironment.Agent

                    ' Both checks run in sequence, so a missing id is replaced and the new id is
                    ' validated as well.
                    If .GUID Is Nothing Then CreateNewUserID(False)
                    If ValidatingRegEx.TestGUID(.GUID) = False Then CreateNewUserID(True)
                End With

                _log.WriteLogEntry(CommonData.OperatingSystem().ToString)
                _log.WriteLogEntry("Updating data object")
                _log.WriteLogEntry(String.Format("Operating system version {0}", CommonData.OperatingSystem()))

                ' Saves the refreshed OS, request code, modified time and agent.
                HandleUserData.XMLSerialize(UserData, _FileName_UserRegData, _log)
            Else
                _log.WriteLogEntry("An errror occured during xmlDeSerializing. UserData is nothing.", Logging.LogEntryType.Error_)

                ' A fresh object is needed because UserData is Nothing here and
                ' AssignDefaultDataToUserData would otherwise only show its error message.
                UserData = New UserData
                AssignDefaultDataToUserData(_SoftReg)
                HandleUserData.XMLSerialize(UserData, _FileName_UserRegData, _log)
                Get_AgentVersion(UserData)
                _log.WriteLogEntry(CommonData.OperatingSystem().ToString)

                UserData.Os = CommonData.OperatingSystem().ToString
                _log.WriteLogEntry("UserDat file was created.")

            End If
        Else
            NewUserDataFile(_SoftReg)
            ' Logging is stopped only on this path; the other branches leave the logger running.
            _log.StopLogging()
        End If

    End Sub

    ''' <summary>
    ''' reason False means the id was missing, True that it failed validation. The new id is saved
    ''' immediately, before the constructor's later save.
    ''' </summary>
    Private Sub CreateNewUserID(reason As Boolean)
        UserData.GUID = CommonData.Generate_GUID(_log)
        HandleUserData.XMLSerialize(UserData, _FileName_UserRegData, _log)
        Select Case reason
            Case False
                _log.WriteLogEntry("UserData rewrite - user-id not found", Logging.LogEntryType.Error_)
            Case True
                _log.WriteLogEntry("UserData rewrite - user-id invalid", Logging.LogEntryType.Error_)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the text "Agent &lt;assembly version&gt; R I M", each flag marked (x) for consent and
    ''' (-) otherwise. For example, registration and information consent without marketing gives
    ''' "Agent v R(x) I(x) M(-)". If reading the consent data throws, all three flags stay empty,
    ''' leaving the version followed by three spaces.
    ''' </summary>
    Private Sub Get_AgentVersion(_userData As UserData)
        Dim _consentR As String = String.Empty
        Dim _consentI As String = String.Empty
        Dim _consentM As String = String.Empty

        Try
            _HandelDSGVO.Read_DSGVO_Data()
            _consentR = If(_HandelDSGVO.DataDSGVO.IsConsentRegistration, "R(x)", "R(-)")
            _consentI = If(_HandelDSGVO.DataDSGVO.IsConsentInformation, "I(x)", "I(-)")
            _consentM = If(_HandelDSGVO.DataDSGVO.IsConsentMarketing, "M(x)", "M(-)")
        Catch e As Exception
        Finally
            ' Finally runs whether or not the consent read failed, so the agent is always set,
            ' mirrored to GlobalEnvironment and saved.
            _userData.Agent = String.Format("Agent {0} {1} {2} {3}", Reflection.Assembly.GetExecutingAssembly.GetName.Version, _consentR, _consentI, _consentM)
            _GlobalEnvironment.Agent = _userData.Agent
            ' Saves the UserData property rather than the parameter; every shown caller passes
            ' UserData, so they are the same object.
            HandleUserData.XMLSerialize(UserData, _FileName_UserRegData, _log)
        End Try

    End Sub

    Public Property Connection() As Connection
        Get
            Return _connection
        End Get
        Set(ByVal Value As Connection)
            _connection = Value
        End Set
    End Property

    Public ReadOnly Property FileName_UserRegData() As String
        Get
            Return _FileName_UserRegData
        End Get
    End Property

    Public Property SoftReg As IHDSoftReg
    ''' <summary>
    ''' Starts as a new instance, so AssignDefaultDataToUserData finds data unless deserialization
    ''' has set this to Nothing.
    ''' </summary>
    Public Property UserData As New UserData
    Public Property UserDataEx As New UserDataEx

End Class

''' <summary>
''' Serializable country record holding a two-letter code, an index and the name in German, English
''' and French.
''' </summary>
<Serializable()>
Public Class ISO3166
    Public Property TwoLetterCode As String
    Public Property Index As Integer
    Public Property Country_DE As String
    Public Property Country_EN As String
    Public Property Country_FR As String

End Class
