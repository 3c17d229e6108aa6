' Gathers shared settings and helpers for the registration feature: the web service address,
' chosen by the IsTest and IsLocal flags, MD5 hashing of text and files, a short operating system
' label, and user GUID creation. Except for Culture, every member is Shared, so the flags set by
' one caller affect every later read of WebserviceUrl.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization

Public Class CommonData
    Private _Culture As CultureInfo
    Private Shared _isTest As Boolean
    Private Shared _isLocal As Boolean
    ''' <summary>
    ''' These three addresses are chosen in WebserviceUrl: production when IsTest is False,
    ''' otherwise test or localhost depending on IsLocal.
    ''' </summary>
    Private Shared _WebserviceUrl As String = "http://dalnono-software.example/register"
    Private Shared _WebServiceUrl_Test As String = "http://test.dalnono-software.example/register"
    Private Shared _WebServiceUrl_localhost As String = "http://dalnono.localhost:8888/register"
    ''' <summary>
    ''' The caption is read from resources once, when the type is first used, so a later change of
    ''' UI culture does not change it.
    ''' </summary>
    Private Shared ReadOnly _MessageBoxCaption As String = My.Resources.MsgBoxCaption_AutomSoftwareRegistration
    Private Shared _PackageNameForInstallation As String = "ORSO-V"
    ''' <summary>
    ''' Members are numbered explicitly, 0 to 2, so stored or transmitted numbers keep their
    ''' meaning.
    ''' </summary>
    Public Enum Gender
        male = 0
        female = 1
        none = 2
    End Enum
    Public Shared RegCode As String
    Public Shared RegGeneralKey As String

    Public Shared ReadOnly Property HelpNamespace_Registration() As String
        Get
            ' The help folder is looked up next to the executing assembly, not the entry program,
            ' so a copy of this library in another folder looks in its own Help folder.
            Dim helpFile As String = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).DirectoryName & "\Help\"
            If System.Threading.Thread.CurrentThread.CurrentUICulture.Name.StartsWith("de") Then
                helpFile &= "Registration_DE.chm"
            Else
                helpFile &= "Registration_DE.chm"
            End If
            Return helpFile
        End Get
    End Property

    Public Shared Function GetMD5Hash(_Text As String) As String
        If String.IsNullOrEmpty(_Text) Then Return String.Empty
        ' Encoding.Default is the system ANSI code page on .NET Framework, so text with non-ASCII
        ' characters hashes differently on machines with different code pages. The result is 16
        ' hyphen-separated uppercase byte pairs, 47 characters in all.
        Return BitConverter.ToString(New MD5CryptoServiceProvider().ComputeHash(Encoding.Default.GetBytes(_Text)))
    End Function
    Public Shared Function MD5FileHash(_FileName As String) As String
        Dim _md5Hash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        Try
            ' Sharing read access lets the hash be taken while another process has the file open
            ' for reading; a missing or locked file lands in the Catch and returns an empty
            ' string.
            Dim fs As New FileStream(_FileName, FileMode.Open, IO.FileAccess.Read, FileShare.Read, 8192)
            _md5Hash.ComputeHash(fs)
            fs.Close()
            ' With the hyphens removed this gives 32 hex characters, unlike the 47-character
            ' hyphenated form from GetMD5Hash, so the two hashes cannot be compared directly.
            Return Replace(BitConverter.ToString(_md5Hash.Hash), "-", "")
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function
    Shared Property IsTest() As Boolean
        Get
            Return _isTest
        End Get
        Set(ByVal value As Boolean)
            _isTest = value
        End Set
    End Property

    ''' <summary>
    ''' IsLocal only matters while IsTest is True; it is ignored for the production address.
    ''' </summary>
    Shared Property IsLocal() As Boolean
        Get
            Return _isLocal
        End Get
        Set(ByVal value As Boolean)
            _isLocal = value
        End Set
    End Property

    Shared ReadOnly Property MessageBoxCaption() As String
        Get
            Return _MessageBoxCaption
        End Get
    End Property

    Shared ReadOnly Property PackageNameForInstallation() As String
        Get
            Return _PackageNameForInstallation
        End Get
    End Property

    ''' <summary>
    ''' Every read writes an Info log entry, so each caller that reads the address adds a line to
    ''' the log.
    ''' </summary>
    Shared ReadOnly Property WebserviceUrl() As String
        Get
            Dim LogEntryEveryTimeDifferent As Boolean = True
            Dim _log As Logging = Logging.GetInstance
            Select Case (IsTest)
                Case False
                    _log.WriteLogEntry(String.Format("Assign webservice address to {0}", _WebserviceUrl), Logging.LogEntryType.Info_, "")
                    Return _WebserviceUrl
                Case True
                    Select Case (IsLocal)
                        Case False
                            _log.WriteLogEntry(String.Format("Get webservice address for test {0}", _WebServiceUrl_Test), Logging.LogEntryType.Info_, "")
                            Return _WebServiceUrl_Test
                        Case True
                            _log.WriteLogEntry(String.Format("Get webservice address for test {0}", _WebServiceUrl_localhost), Logging.LogEntryType.Info_, "")
                            Return _WebServiceUrl_localhost
                        Case Else
                    End Select
            End Select
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Culture As CultureInfo
        Get
            ' The current thread's UI culture is read again on every access; the field only keeps
            ' the last value returned.
            _Culture = Thread.CurrentThread.CurrentUICulture
            Return _Culture
        End Get
    End Property

    Public Shared Function OperatingSystem() As String
        Dim returnValue As String = String.Empty
        Dim RegCodeOS As String = String.Empty
        Try
            Dim os = New OSVersionInfo
            If os.System_Version.StartsWith("6.3") Or os.System_Version.StartsWith("10.") Then
                ' Environment.Version is the common language runtime version, not the operating
                ' system version.
                returnValue = String.Format("{0} - {1}", os.WindowsOS, System.Environment.Version.ToString)
            Else
                returnValue = String.Format("{0} - {1}", os.WindowsOS, System.Environment.Version.ToString)
            End If
            os.Dispose()
        Catch ex As Exception
            MessageBox.Show(
                String.Format("{0}{1}{2}", Environment.NewLine, ex.Message, Environment.NewLine),
                String.Format("DALNONO Software Registration - {0}", ex.GetType()),
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not String.IsNullOrEmpty(returnValue) Then
                ' For example, "Microsoft Windows 7 Service Pack 1 - 4.0.30319.42000" becomes "Win
                ' 7 SP 1 - 4.0.30319.42000" after the three replacements.
                returnValue = Replace(returnValue, "Microsoft", "").Trim
                returnValue = Replace(returnValue, "Windows", "Win").Trim
                RegCodeOS = Replace(returnValue, "Service Pack", "SP").Trim
            Else
                ' On failure the caller gets a single space rather than an empty string, after the
                ' error message box has been shown.
                RegCodeOS = " "
            End If
        End Try
        Return RegCodeOS

    End Function

    ''' <summary>
    ''' Gets the present generate unique User GUID by System.Guid.NewGuid
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks>Generate new User-ID</remarks>
    Public Shared Function Generate_GUID(_log As Logging) As String
        ' The argument is used directly, so it must not be Nothing.
        _log.WriteLogEntry("Generate new User-ID", Logging.LogEntryType.Info_)
        ' The result is the 36-character hyphenated GUID form in uppercase.
        Return Convert.ToString(System.Guid.NewGuid).ToUpper
    End Function

End Class
