' Shared helpers for the registration data files: they build file paths in a common
' application-data subfolder, write objects to XML and read them back, and report the current
' user's Windows roles and a file's owner. XMLSerialize first deletes the target, then writes a
' new file and records the outcome in shared flags that callers read through the properties. When
' the serialize step does not succeed, it calls WroteNewFile, which reads the file's lines and
' recreates it with the same text. XMLDeSerialize returns an Object that callers cast, and it
' reports parse failures through a ByRef flag instead of throwing. All state is Shared, so
' concurrent writes update the same flags.
Option Strict On
Option Infer Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Principal
Imports System.Threading
Imports System.Security.AccessControl
Imports System.Security
Imports SellaVia.SoftReg

Public Class HandleUserData
#Region "Global Environment Instance"
    ''' <summary>
    ''' Holds the shared GlobalEnvironment instance, fetched in the constructor. None of the shared
    ''' members below use this field.
    ''' </summary>
    Private WithEvents _GlobalEnvironment As GlobalEnvironment
    Public Sub New()
        _GlobalEnvironment = GlobalEnvironment.GetInstance()
    End Sub
#End Region

#Region "Variables"

    Private Shared _FileName_UserRegData As String
    Private Shared _FileName_UserRegDataEx As String
    ''' <summary>
    ''' These error flags are only ever set to True in this class, so once raised they stay True for
    ''' the rest of the process.
    ''' </summary>
    Private Shared _error_DirectoryNotFound As Boolean
    Private Shared _error_UnauthorizedAccessException As Boolean
    Private Shared _error_IOException As Boolean
    ''' <summary>
    ''' Reset to False in each XMLSerialize call that reaches the write step, and set to True only
    ''' after Serialize returns.
    ''' </summary>
    Private Shared _SuccessfullyWritten As Boolean
    Private Shared _IsInRole As String
#End Region

#Region "Methods"
    Public Shared Function IsAdministrator() As Boolean
        Dim id As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal As WindowsPrincipal = New WindowsPrincipal(id)
        ' Checks the current token's membership directly, without changing the thread principal
        ' the way WindowsBuiltInRole does.
        Return principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Never returns Nothing. The list holds one text line per role found, or the single exception
    ''' message if the role lookup threw; an empty list means no built-in role matched.
    ''' </summary>
    Public Shared Function GetUserRole() As List(Of String)
        Dim userRoles As String() = Nothing
        Dim listRoles As List(Of String) = New List(Of String)

        Try
            userRoles = WindowsBuiltInRole()
        Catch ex As Exception
            listRoles.Add(ex.Message)
        End Try

        If userRoles IsNot Nothing AndAlso userRoles.Any Then
            For Each roleName As String In userRoles
                listRoles.Add(roleName)
            Next
        End If

        Return listRoles
    End Function

    Private Shared Function WindowsBuiltInRole() As String()
        Dim userRights As List(Of String) = New List(Of String)

        Dim domain As AppDomain = Thread.GetDomain()

        ' The cast below needs Thread.CurrentPrincipal to be a WindowsPrincipal, and this policy
        ' makes the application domain supply one for the current user.
        domain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)

        Dim info As WindowsPrincipal = CType(Thread.CurrentPrincipal, WindowsPrincipal)

        Dim builtInRoles As Array = [Enum].GetValues(GetType(WindowsBuiltInRole))

        Dim role As Object
        Dim strId As String = String.Empty
        Dim resultRole As Boolean

        ' Tests every WindowsBuiltInRole value. A held role adds a line such as "Administrator -
        ' True.", a role not held adds nothing, and a role whose check throws adds a "Could not
        ' obtain role" line.
        For Each role In builtInRoles
            Try
                strId = String.Format("{0} - {1}.", role, info.IsInRole(CType(role, WindowsBuiltInRole)))
                resultRole = info.IsInRole(CType(role, WindowsBuiltInRole))

                If resultRole = True Then
                    userRights.Add(strId)
                End If
            Catch
                strId = String.Format("{0}: Could not obtain role for this RID.", role)
                userRights.Add(strId)
            End Try
        Next role

        Return userRights.ToArray
    End Function

    ''' <summary>
    ''' Gets the file path of the "All Users folder"
    ''' </summary>
    ''' <param name="_FileName">The complete file name with extension</param>
    Private Shared Function GetPathForDirectoryAllUsers(_FileName As String) As String

        ' The argument is overwritten at once, so callers get the same folder path whatever they
        ' pass.
        _FileName = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).Trim

        If _FileName.Chars(_FileName.Length - 1) <> Path.DirectorySeparatorChar Then _FileName &= Path.DirectorySeparatorChar

        _FileName = _FileName & String.Format("{0}{1}", "Dalnono", Path.DirectorySeparatorChar)

        If Not Directory.Exists(_FileName) Then
            Directory.CreateDirectory(_FileName)
        End If

        Return _FileName
    End Function

    ''' <summary>
    ''' Get Filename UserReg.dat
    ''' </summary>
    Public Shared Function GetFileName_UserReg_Dat() As String
        ' Rebuilt from scratch on each call to give the UserReg.dat path in the common subfolder.
        ' The shared field only keeps the last result.
        _FileName_UserRegData = GetPathForDirectoryAllUsers(_FileName_UserRegData)
        _FileName_UserRegData = _FileName_UserRegData & "UserReg.dat"
        Return _FileName_UserRegData
    End Function
    Public Shared Function GetFileName_UserRegDatEx() As String
        _FileName_UserRegDataEx = GetPathForDirectoryAllUsers(_FileName_UserRegDataEx)
        _FileName_UserRegDataEx = _FileName_UserRegDataEx & "UserRegEx.dat"
        Return _FileName_UserRegDataEx
    End Function

    ''' <summary>
    ''' Only the return value carries the path; the caller's variable is unchanged because the
    ''' argument is passed ByVal.
    ''' </summary>
    Public Shared Function GetFileName_LogFile(_logFile As String) As String
        _logFile = GetPathForDirectoryAllUsers(_logFile)
        _logFile = _logFile & "SoftReg.log"
        Return _logFile
    End Function

    ''' <summary>
    ''' An empty file name is logged and returns Nothing without setting IsException. IsException is
    ''' only ever set to True, so callers should start it at False.
    ''' </summary>
    Public Shared Function XMLDeSerialize(Of T)(FileName As String, Optional ByRef IsException As Boolean = False) As Object
        Dim obj As Object = Nothing

        Dim _log As Logging = Logging.GetInstance()

        If String.IsNullOrEmpty(FileName) Then
            _log.WriteLogEntry($"XMLDeSerialize {FileName} The file does not exist.", Logging.LogEntryType.Error_)
            Return obj
        Else
            Dim _serializer As XmlSerializer = New XmlSerializer(GetType(T))
            ' Opened before the Try, so a missing or locked file throws to the caller instead of
            ' setting IsException.
            Dim fs As FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)

            Try
                obj = _serializer.Deserialize(fs)
            Catch ex As InvalidOperationException
                IsException = True
                Dim innerex As String = ex.InnerException?.ToString
                If String.IsNullOrEmpty(innerex) Then innerex = ""
                _log.WriteLogEntry($"XMLDeSerialize {FileName} {ex.Message} {Environment.NewLine}- {innerex}", Logging.LogEntryType.Exception_)
            Catch ex As Exception
                IsException = True
                Dim innerex As String = ex.InnerException?.ToString
                If String.IsNullOrEmpty(innerex) Then innerex = ""
                _log.WriteLogEntry($"XMLDeSerialize {FileName} {ex.Message} {Environment.NewLine}- {innerex}", Logging.LogEntryType.Exception_)
            Finally
                fs.Close()
            End Try

            Return obj
        End If

    End Function

    Public Shared Function FileOwner(RegFileName As String) As String
        Dim itemFile As FileInfo = My.Computer.FileSystem.GetFileInfo(RegFileName.ToString)
        If (itemFile.Exists) Then
            Dim fsecurity As FileSystemSecurity = itemFile.GetAccessControl()
            Dim owner As IdentityReference = fsecurity.GetOwner(GetType(NTAccount))

            Return $"{owner.Value}"
        Else
            Return "File not found"
        End If
    End Function

    ''' <summary>
    ''' Generates a message box when the user does not have write permission.
    ''' </summary>
    ''' <param name="ex">The information of the cause of error has occurred.</param>
    Private Shared Sub MsgBox_IdentityNotMappedException(ex As Exception)
        ' Shown for any failure to delete the old file in XMLSerialize, whatever the exception
        ' type.
        Dim msgCaption As String = "Dalnono - Software Registration"
        Dim msgText As String = String.Format("There is a problem with the access rights to the files of the DALNONO software registration. " &
                                    "To solve the problem, please request an ""RegFix"" from our support team." &
                                    "{0}E-mail: {1}", Environment.NewLine, GlobalEnvironment.emailDalnonoSoftwareRegistration)

        MessageBox.Show($"{msgText}{Environment.NewLine}{Environment.NewLine}{ex.Message}", msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub

    ''' <summary>
    ''' Order matters here. The old file is deleted first so that FileMode.Create starts from a new
    ''' file. A failed delete only shows a message, and the write is still attempted.
    ''' </summary>
    Public Shared Sub XMLSerialize(_Obj As Object, FileName As String, Optional _log As Logging = Nothing)
        Dim _xmlSerializer As XmlSerializer = New XmlSerializer(_Obj.GetType())
        Dim _UTF8Encoder As UTF8Encoding = New UTF8Encoding()

        If String.IsNullOrEmpty(FileName) Then
            If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize  - file: {FileName} failed with fileNameIsNullOrEmpty", Logging.LogEntryType.Error_)
            MessageBox.Show($"Can not write the required registration file {FileName}, caused by requested filename is nothing.{Environment.NewLine}",
                            "Dalnono - Software Registration", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If _Obj IsNot Nothing Then
            'Try to delete the file, without checking if it is a permanently protected file (my.computer...)
            Try
                ' FileInfo.Delete raises no error when the file is missing, so only real delete
                ' failures, such as denied access, reach the handler.
                My.Computer.FileSystem.GetFileInfo(FileName).Delete()
            Catch ex As Exception
                If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize IsNotAdmin - file: {FileName} failed with {ex.Message}", Logging.LogEntryType.Exception_)
                MsgBox_IdentityNotMappedException(ex)
            End Try
            If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize FileMode.create IsAdmin {IsAdministrator} - file: {FileName}", Logging.LogEntryType.Info_)
            _SuccessfullyWritten = False
            ' Created outside the inner Try, so a failure to open the file passes up to the
            ' caller.
            Using fs As New FileStream(FileName, FileMode.Create)
                If _xmlSerializer IsNot Nothing Then
                    Try
                        _xmlSerializer.Serialize(fs, _Obj)
                        ' This shared flag is reset before each write, so only this write's
                        ' outcome decides whether WroteNewFile runs.
                        _SuccessfullyWritten = True
                        If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize FileMode.create - file: {FileName} successfully writen or created. ", Logging.LogEntryType.Info_)
                    Catch ex As DirectoryNotFoundException
                        _error_DirectoryNotFound = True
                        If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize FileMode.create - file: {FileName} failed with {ex.Message} ", Logging.LogEntryType.Exception_)
                        ' A DirectoryNotFoundException leaves at once, so WroteNewFile is skipped.
                        ' The other two handled errors fall through to it.
                        Exit Sub
                    Catch ex As UnauthorizedAccessException
                        _error_UnauthorizedAccessException = True
                        If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize FileMode.create - file: {FileName} failed with {ex.Message} ", Logging.LogEntryType.Exception_)
                    Catch ex As IOException
                        _error_IOException = True
                        If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize FileMode.create - file: {FileName} failed with {ex.Message} ", Logging.LogEntryType.Exception_)
                    Finally
                        fs.Close()
                    End Try

                Else
                    If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerializer is null - file: {FileName}", Logging.LogEntryType.Error_)
                End If
            End Using
            ' Runs whenever Serialize did not complete. The return value of WroteNewFile is
            ' discarded here.
            If _SuccessfullyWritten = False Then WroteNewFile(FileName, _log)
        Else
            If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize  - file: {FileName} failed with the object data is null.", Logging.LogEntryType.Error_)
        End If
    End Sub

    ''' <summary>
    ''' Recreates FileName from its own text: each line is read, the file is deleted, and the lines
    ''' are written back, each followed by Environment.NewLine. Returns False when this completes
    ''' and True when any step throws, which is logged if a logger is given. For example, a file
    ''' holding "a" and "b" with no final newline comes back as "a", newline, "b", newline.
    ''' </summary>
    Public Shared Function WroteNewFile(FileName As String, Optional _log As Logging = Nothing) As Boolean
        Try
            ' Read the file data in lines in a list.
            Dim _fileLines As New List(Of String)
            Using sw As StreamReader = New StreamReader(FileName)
                Dim _lineRead As String = sw.ReadLine()

                Do While Not _lineRead Is Nothing
                    _fileLines.Add(_lineRead)
                    _lineRead = sw.ReadLine()
                Loop

                sw.Close()
            End Using

            ' Try to delete the file, without checking if it is a permanently protected file (my.computer...)
            My.Computer.FileSystem.GetFileInfo(FileName).Delete()

            ' Write the old data back to the same file.
            Using _sw As New StreamWriter(FileName)
                ' The StreamWriter uses its default UTF-8 encoding, whatever encoding the file was
                ' read in.
                For Each _line As String In _fileLines
                    _sw.WriteLine(_line)
                Next

                _sw.Close()
            End Using

            Return False
        Catch ex As Exception
            If _log IsNot Nothing Then _log.WriteLogEntry($"XMLSerialize.WroteNewFile - file: {FileName} failed with {ex.Message} ", Logging.LogEntryType.Exception_)
            Return True
        End Try
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Reports an error from any earlier XMLSerialize call in this process, not just the latest
    ''' one.
    ''' </summary>
    Public Shared ReadOnly Property Error_DirectoryNotFound As Boolean
        Get
            Return _error_DirectoryNotFound
        End Get
    End Property

    Public Shared ReadOnly Property Error_UnauthorizedAccessException As Boolean
        Get
            Return _error_UnauthorizedAccessException
        End Get
    End Property

    ''' <summary>
    ''' Reflects only the most recent XMLSerialize call that reached the write step.
    ''' </summary>
    Public Shared ReadOnly Property SuccessfullyWritten As Boolean
        Get
            Return _SuccessfullyWritten
        End Get
    End Property
#End Region

End Class
