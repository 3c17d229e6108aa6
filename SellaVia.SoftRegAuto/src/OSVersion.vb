Imports System.Management
Imports System.Environment

''' <summary>
''' This class is shared-only. The WMI query runs on the first access to Caption or Version, and its
''' result is cached.
''' </summary>
Public Class OSVersion
  Private Sub New()
    MyBase.New()
  End Sub

  Private Shared Sub init()
    Dim _Exception As Boolean

    Try
      Using objWMIService As New ManagementObjectSearcher("SELECT Caption, Version FROM Win32_OperatingSystem")
        Using objCollection As ManagementObjectCollection = objWMIService.Get()
          Dim objInstances As IEnumerable(Of ManagementObject) = objCollection.OfType(Of ManagementObject)()

          ' Get the information from the first (and only) ManagementObject returned in the collection.
          OSVersion._caption = If(objInstances.FirstOrDefault().GetPropertyValue("Caption").ToString(), "Unknown")
          ' The WMI string must parse as a Version, e.g. "10.0.19045" gives 10.0.19045.
          OSVersion._version = New Version(If(objInstances.FirstOrDefault().GetPropertyValue("Version"), "0.0.0.0").ToString())
        End Using
      End Using
    Catch ex As Management.ManagementException
      _Exception = True
      MessageBox.Show(String.Format("The WMI service was not started.{0}Therefore, no information about the operating system could be determined.", NewLine),
                      My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Catch ex As Exception
      _Exception = True
      MessageBox.Show(String.Format("{0}{1}{2}{3}The WMI service was not started or initialized.{4}{5}Please contact your system administrator to solve the problem.",
                                    ex.GetType(), NewLine, ex.Message, NewLine, NewLine, NewLine),
                      My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)

    Finally
      ' After any failure both fields are set, so the properties never return Nothing and init
      ' does not run again.
      If _Exception = True Then
        OSVersion._version = New Version(10, 0, 0, 0)
        OSVersion._caption = "Microsoft Windows"
      End If
    End Try

  End Sub

  Public Shared ReadOnly Property Caption() As String
    Get
      If OSVersion._caption Is Nothing Then init()
      Return OSVersion._caption
    End Get
  End Property

  Public Shared ReadOnly Property Version() As Version
    Get
      If OSVersion._version Is Nothing Then init()
      Return OSVersion._version
    End Get
  End Property

  Private Shared _caption As String = Nothing
  Private Shared _version As Version = Nothing
End Class
