Imports System.IO

''' <summary>
''' Shows the text of an offline registration request and saves it to a text file, which the user
''' sends from a computer with e-mail. Saved and FilePath tell the caller the outcome.
''' </summary>
Public Class frmDataTextRequest
    Inherits Form

    Private ReadOnly txtRequest As New TextBox With {.Name = "txtRequest", .Multiline = True, .ReadOnly = True,
        .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private ReadOnly txtFilePath As New TextBox With {.Name = "txtFilePath", .Location = New Point(8, 10), .Width = 370,
        .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top}
    Private ReadOnly btnSave As New Button With {.Name = "btnSave", .Text = My.Resources.Term_OK, .Location = New Point(388, 8),
        .Anchor = AnchorStyles.Right Or AnchorStyles.Top}
    Private ReadOnly btnCancel As New Button With {.Name = "btnCancel", .Text = My.Resources.Term_Cancel, .Location = New Point(470, 8),
        .Anchor = AnchorStyles.Right Or AnchorStyles.Top, .DialogResult = DialogResult.Cancel}

    Public Sub New(RequestText As String)
        Text = My.Resources.Msg_OfflineRegistrationRequestTitle
        ClientSize = New Size(560, 400)
        StartPosition = FormStartPosition.CenterScreen
        txtRequest.Text = RequestText.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        txtFilePath.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "RegistrationRequest.txt")
        Dim bottom As New Panel With {.Width = ClientSize.Width, .Height = 40, .Dock = DockStyle.Bottom}
        bottom.Controls.AddRange({txtFilePath, btnSave, btnCancel})
        Controls.Add(txtRequest)
        Controls.Add(bottom)
        AcceptButton = btnSave
        CancelButton = btnCancel
        ActiveControl = btnSave
        AddHandler btnSave.Click, AddressOf btnSave_Click
    End Sub

    Public ReadOnly Property Saved As Boolean

    Public ReadOnly Property FilePath As String

    ''' <summary>
    ''' Writes the request text to the file named in the box and closes; a failure is shown and the
    ''' dialog stays open.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs)
        Try
            File.WriteAllText(txtFilePath.Text, txtRequest.Text)
            _FilePath = txtFilePath.Text
            _Saved = True
            Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
