' Collects the names of subfolders below the running assembly's folder that look like culture
' folders, such as "de-DE", "ru" or "es", and exposes them through Result.
Imports System.Reflection

Public Class FindLanguage

    Dim _Result As New List(Of String)

    Public Sub New()
        _Result.Clear()
        ' The whole folder tree is searched during construction; a folder that cannot be read
        ' makes GetDirectories throw out of New.
        _Result = GetAllFiles(New IO.FileInfo(Assembly.GetExecutingAssembly.Location).DirectoryName)
    End Sub

    Private Function GetAllFiles(ByVal path As String) As List(Of String)

        Dim result As New List(Of String)
        ' An explicit stack replaces recursion; every subfolder is pushed, so nested folders are
        ' searched too, and results come in no sorted order.
        Dim directories = New Stack(Of String)()
        directories.Push(path)

        While (directories.Any())
            Dim currentDirectory As String = directories.Pop()

            For Each directory As String In IO.Directory.GetDirectories(currentDirectory)
                If directory.Contains("-") Or
                    directory.Contains(IO.Path.DirectorySeparatorChar & "ru") Or
                    directory.Contains(IO.Path.DirectorySeparatorChar & "es") Then
                    ' Only the last path segment is stored, e.g. "de-DE" from "...\de-DE".
                    result.Add(directory.Substring(directory.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1))
                End If
                directories.Push(directory)
            Next

        End While

        Return result

    End Function

    Public ReadOnly Property Result() As List(Of String)
        Get
            Return _Result
        End Get
    End Property

End Class
