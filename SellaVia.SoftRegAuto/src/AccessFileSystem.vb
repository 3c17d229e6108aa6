' Provides process-wide helpers for files under the common application data folder, plus one XML
' settings document held in shared fields. Load builds a per-program path of the form
' "<CommonApplicationData>\Dalnono\<entry program name>.dat" and creates the folder. It then loads
' that file as XML, or starts a new document with a DOCUMENT root, and makes sure a Registration
' child element exists. The remaining methods stand alone: they look up a file owner, read a
' registration file as text, give a build timestamp and check for administrator rights.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Security.Principal

''' <summary>
''' Shared state: Load must run before FileName, PathProgramDataDalnono or the XML document are
''' used. Until then both properties return Nothing.
''' </summary>
Public Class AccessFileSystem

    ''' <summary>
    ''' One document is shared by the whole process, so calling Load again reloads this same object
    ''' for every caller.
    ''' </summary>
    Private Shared m_XMLDoc As New XmlDocument()
    ''' <summary>
    ''' Holds the Registration element under the root; Load sets it and creates the element when the
    ''' document has none.
    ''' </summary>
    Private Shared m_XmlNodeUSER As XmlNode = Nothing
    Private Shared _FileName As String
    Private Shared _PathProgramDataDalnono As String
    Private Shared m_UserName As String

    ''' <summary>
    ''' Get the build-date of the file dll or exe
    ''' </summary>
    Public Shared Function BuildDate() As DateTime
        ' This is the file's last write time on disk, not a time stored inside the assembly, so
        ' copying or touching the file changes the result.
        Return System.IO.File.GetLastWriteTime(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function
    Public Shared Function IsAdministrator() As Boolean
        ' On a machine with UAC, an administrator running without elevation gets False, because
        ' only the roles in the current token are checked.
        Dim wp = New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Return wp.IsInRole(WindowsBuiltInRole.Administrator)

    End Function
    Public Shared Function FileOwner(ByVal RegFileName As String, Optional _log As Logging = Nothing) As String

        Dim fi As System.IO.FileInfo
        ' GetAccessControl sits outside the Try below, so errors while reading the ACL reach the
        ' caller instead of being logged.
        fi = My.Computer.FileSystem.GetFileInfo(RegFileName.ToString)

        If fi.Exists Then
            Dim acl As System.Security.AccessControl.FileSecurity = fi.GetAccessControl()
            Try
                ' Translating to NTAccount gives a readable "DOMAIN\User" name; if the owner's SID
                ' cannot be mapped, the error is logged and an empty string is returned.
                Dim sid = acl.GetOwner(GetType(System.Security.Principal.NTAccount))
                Return sid.Value.ToString
            Catch ex As Exception
                If _log IsNot Nothing Then
                    _log.WriteLogEntry(ex.Message, Logging.LogEntryType.Exception_, "")
                End If
                If fi IsNot Nothing Then
                    fi = Nothing
                End If
                Return String.Empty
            End Try
        Else
            ' Callers must tell this literal text apart from a real owner name, because both come
            ' back as ordinary strings.
            Return "File not found"
        End If
    End Function
    ''' <summary>
    ''' Gets the content of an Registration-file like userfile.dat or licensefile.dat
    ''' Default is TXT-Format ( .dat-Registration-Files)
    ''' </summary>
    Public Shared Function GetContentOfRegistrationFile(ByVal RegFileName As String) As String
        Dim fi As System.IO.FileInfo
        fi = My.Computer.FileSystem.GetFileInfo(RegFileName.ToString)
        If fi.Exists() Then
            ' StreamReader detects a byte order mark and otherwise decodes as UTF-8, so
            ' ANSI-encoded .dat files with non-ASCII characters may not read back unchanged.
            Using sr As New StreamReader(RegFileName)
                If sr IsNot Nothing Then
                    Dim content As String = sr.ReadToEnd
                    sr.Close()
                    Return content
                Else
                    Return String.Empty
                End If
            End Using
        Else
            Return String.Empty
        End If
    End Function
    Public Shared Sub Load()
        Try
            Dim fi As System.IO.FileInfo
            If Not Assembly.GetEntryAssembly() Is Nothing Then
                ' CodeBase is a file URI, so LocalPath turns it back into a plain path; only the
                ' file name is used later.
                fi = New System.IO.FileInfo(New Uri(Assembly.GetEntryAssembly().CodeBase).LocalPath)
            Else
                ' With no entry assembly, as under some test hosts, the name "Test.dat" leads to
                ' the settings file "Test.dat".
                fi = New System.IO.FileInfo("Test.dat")
            End If

            _FileName = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData).Trim
            ' This adds exactly one separator, so "C:\ProgramData" becomes "C:\ProgramData\"
            ' before the folder name is appended.
            If _FileName(_FileName.Length - 1) <> Path.DirectorySeparatorChar Then _FileName = _FileName & Path.DirectorySeparatorChar
            _FileName = _FileName & String.Format("{0}{1}", "Dalnono", Path.DirectorySeparatorChar)
            ' The folder path is captured here, before the file name is appended to the same
            ' variable.
            _PathProgramDataDalnono = _FileName
            If Not Directory.Exists(_FileName) Then Directory.CreateDirectory(_FileName)
            ' Replace removes every occurrence of the extension text, not just the last one:
            ' "Setup.exe" gives "Setup.dat", and "a.exe.tool.exe" gives "a.tool.dat".
            _FileName = _FileName & String.Format("{0}.dat", fi.Name.Replace(fi.Extension, ""))
        Catch ex As Exception
            Debug.WriteLine(String.Format("{0}: {1}", "Setting.Load", ex.Message))
        End Try
        m_UserName = "Registration"
        Try
            If My.Computer.FileSystem.GetFileInfo(_FileName.ToString).Exists Then
                ' If the file exists but is not well-formed XML, the Catch below replaces it in
                ' memory with an empty document; Load itself never writes the file.
                m_XMLDoc.Load(_FileName)
            Else
                AddHeaderForXMLFile()
            End If
        Catch
            AddHeaderForXMLFile()
        End Try

        ' The XPath is the bare element name, so only a direct child of the root called
        ' Registration is matched.
        m_XmlNodeUSER = m_XMLDoc.DocumentElement.SelectSingleNode(m_UserName)
        'if the user node is nothing, then add it.
        If (m_XmlNodeUSER Is Nothing) Then
            m_XmlNodeUSER = m_XMLDoc.DocumentElement.AppendChild(m_XMLDoc.CreateElement(m_UserName))
        End If
    End Sub

    Private Shared Sub AddHeaderForXMLFile()
        Dim xml As String = "<?xml version='1.0' encoding='ISO-8859-1'?><DOCUMENT ></DOCUMENT>"
        ' The single quotes are turned into double quotes before parsing, which gives a document
        ' whose only content is an empty DOCUMENT root.
        m_XMLDoc.LoadXml(xml.Replace("'", """"))
    End Sub

    Public Shared ReadOnly Property FileName As String
        Get
            Return _FileName
        End Get
    End Property

    Public Shared ReadOnly Property PathProgramDataDalnono As String
        Get
            Return _PathProgramDataDalnono
        End Get
    End Property

End Class
