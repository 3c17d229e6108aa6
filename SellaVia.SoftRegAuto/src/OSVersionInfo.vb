''' <summary>
''' Values are captured once, in the constructor. Only System_Version reads OSVersion again on each
''' access.
''' </summary>
Public Class OSVersionInfo
  Implements IDisposable

  Private _System_Version As String = String.Empty

  Public ReadOnly Property System_Version() As String
    Get
      _System_Version = OSVersion.Version.ToString

      Return _System_Version
    End Get

  End Property

  Public ReadOnly Property WindowsOS() As String
    Get
      Return _WindowsOS
    End Get
  End Property

  Public ReadOnly Property WindowsOS_Long() As String
    Get
      Return _WindowsOS_Long
    End Get
  End Property

  Private _WindowsOS As String = String.Empty
  Private _WindowsOS_Long As String = String.Empty
  Private _Machine_User As String = String.Empty
  Private _CLRVersion As String = String.Empty

  Public Sub New()
    MyBase.New()
    GetInfo()
  End Sub

  Private Sub GetInfo()
    Try

      Dim OSBit As String = CStr(IIf(Environment.Is64BitOperatingSystem, "x64", "x86"))

      ' Environment.OSVersion can report 6.2 on these systems unless the application manifest
      ' declares them, so the WMI version is used here. _WindowsOS_Long stays empty on this
      ' branch.
      If OSVersion.Version.ToString.StartsWith("6.3") Or OSVersion.Version.ToString.StartsWith("10.") Then
        ' For example, "Microsoft Windows 10 Pro" at version 10.0.19045 on 64-bit gives "Windows
        ' 10 Pro Build: 10.0.19045 x64".
        _WindowsOS = String.Format("{0} Build: {1} {2}", My.Computer.Info.OSFullName.ToString.Replace("Microsoft", "").Trim, OSVersion.Version.ToString, OSBit)
      Else
        _WindowsOS = Environment.OSVersion.ToString.Replace("Microsoft", "").Trim
        _WindowsOS_Long = String.Format("{0} {1}", My.Computer.Info.OSFullName.ToString.Replace("Microsoft", "").Trim, OSBit)
      End If


      _Machine_User = String.Format("{0}\{1}", Environment.MachineName, Environment.UserName)

      ' The empty first argument leaves a leading space, e.g. " 4.0.30319.42000".
      _CLRVersion = String.Format("{0} {1}", "", Environment.Version)

    Catch ex As Exception
      ' A failure leaves the remaining fields as empty strings.
      MessageBox.Show(String.Format("{0}{1}{2}", Environment.NewLine, ex.Message, Environment.NewLine),
                      String.Format("DALNONO Software Registration - {0}", ex.GetType()),
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
    End Try
  End Sub

  Public ReadOnly Property Machine_User() As String
    Get
      Return _Machine_User
    End Get
  End Property

  Public ReadOnly Property CLRVersion() As String
    Get
      Return _CLRVersion
    End Get
  End Property

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
  End Sub
#End Region

End Class
