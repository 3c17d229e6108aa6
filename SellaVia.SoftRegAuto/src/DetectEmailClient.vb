' Finds the program registered for mailto links by reading the mailto keys under HKEY_CLASSES_ROOT
' when an instance is created, and exposes whether one was found and its command text.
Imports Microsoft.Win32
Imports System.Diagnostics

Public Class DetectEmailClient
    Private _ClientFound As Boolean
    Private _EmailClient As String = String.Empty
    Public Sub New()
        GetEmailClientNameFromRegistry()
    End Sub
    Private Sub GetEmailClientNameFromRegistry()
        Dim filename As String = String.Empty
        Dim defaultclientName As String = String.Empty
        Dim openMailKey As RegistryKey = Nothing
        Try
            openMailKey = Registry.ClassesRoot.OpenSubKey("mailto")
            If openMailKey IsNot Nothing Then
                Try
                    ' A mailto key with no default value makes GetValue return Nothing, and
                    ' ToString then throws, so ClientFound stays False.
                    defaultclientName = openMailKey.GetValue("").ToString
                    openMailKey.Close()

                    openMailKey = Registry.ClassesRoot.OpenSubKey("mailto\shell\open\command")
                    If openMailKey IsNot Nothing Then
                        filename = (openMailKey.GetValue("")).ToString
                        ' Only the quotes are removed, so the stored text is the whole command
                        ' line with its arguments, e.g. "C:\Apps\mail.exe" /m "%1" becomes
                        ' C:\Apps\mail.exe /m %1.
                        filename = filename.Replace("""", "")
                        _ClientFound = True
                        _EmailClient = filename
                    Else
                    End If
                Catch ex As Exception
                    Dim procs As Process() = Diagnostics.Process.GetProcessesByName("devenv")
                    ' The process count is used as a Boolean, so any running devenv process,
                    ' however many, triggers the break.
                    If (procs.Length) Then
                        Debugger.Break()
                    End If
                End Try
            End If
        Catch ex As Exception
            Dim procs As Process() = Diagnostics.Process.GetProcessesByName("devenv")
            If (procs.Length) Then
                Debugger.Break()
            End If
        Finally
            ' The first key was already closed and the variable then reassigned, so this closes
            ' whichever key is still held, or does nothing when the second open returned Nothing.
            If openMailKey IsNot Nothing Then
                openMailKey.Close()
            End If
        End Try
    End Sub
    Public ReadOnly Property ClientFound As Boolean
        Get
            Return _ClientFound
        End Get
    End Property

    Public ReadOnly Property EmailClient As String
        Get
            Return _EmailClient
        End Get
    End Property
End Class
