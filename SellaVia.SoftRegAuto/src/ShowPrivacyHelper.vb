Imports System.Globalization
Imports System.Threading

''' <summary>
''' All work runs in the constructor. Creating an instance opens the policy page or the local
''' dialog.
''' </summary>
Public Class ShowPrivacyHelper : Implements IDisposable

  ' Instantiate an object of Connection class
  Private _Connection As New Connection()

  Private _list As List(Of WebLink) = Nothing

  Private WithEvents _HandelDSGVO As HandleDSGVO = HandleDSGVO.GetInstance

  Private _FileNameWebLinks As String = String.Empty

  Private Sub DetermineIsOnline()

    Dim TestFirstTime As Boolean = True

    ' Determine if the device is online.
    Select Case _Connection.IsOnline
      Case False
        ShowLocalfrmDataPrivacy()
        Exit Select
      ' TestFirstTime is always True, so this case is the online branch and Case Else is never
      ' reached.
      Case TestFirstTime
        _FileNameWebLinks = HandleDSGVO.GetFilename_WebLinkList

        If Not IO.File.Exists(_FileNameWebLinks) Then

          BuildWebLinkList()

        Else
          Dim WebLinks = New WebLinkList
          ' The stored version must parse as a Version, or New throws out of the constructor.
          Dim CurrentVersion As New Version(WebLinks.ReadFromFile)
          Dim AssemblyVersion As Version = Reflection.Assembly.GetExecutingAssembly.GetName().Version

          ' An older file is rebuilt and rewritten with the current version. An equal one uses the
          ' built-in list without writing. A newer one keeps the stored list.
          Select Case CurrentVersion.CompareTo(AssemblyVersion)
            Case Is < 0
              WebLinks.BuildLinkList()
              _list = _list
              _list = GetLinkList(WebLinks)
              WebLinks.Build()
            Case 0
              WebLinks.BuildLinkList()
              _list = GetLinkList(WebLinks)
            Case Else
              WebLinks.ReadFromFile()
              _list = GetLinkList(WebLinks)
          End Select

        End If

        CallWebSiteForPrivacyPolicy()

        Exit Select
      Case Else
        Exit Select
    End Select

  End Sub

  Private Function GetLinkList(_WebLinks As WebLinkList) As List(Of WebLink)
    _list = _WebLinks.ListWebLinks
    Return _list
  End Function

  Private Sub BuildWebLinkList()
    Dim A_LinkList = New WebLinkList
    A_LinkList.BuildLinkList()
    _list = A_LinkList.ListWebLinks
    A_LinkList.Build()
  End Sub

  ''' <summary>
  ''' The lookup order is the exact UI culture name first, then the "es", "ru" or "zh" prefix, then
  ''' a fixed fallback page. Any exception, including one from a Nothing list, falls back to the
  ''' local dialog.
  ''' </summary>
  Private Sub CallWebSiteForPrivacyPolicy()
    ' The device is online. Perform your task.

    Dim currentCultureInfo As CultureInfo = Thread.CurrentThread.CurrentUICulture

    Try
      For Each link As WebLink In _list
        ' String.Equals is ordinal and case-sensitive, so entries must use the casing
        ' CultureInfo.Name returns.
        If link.CultureName.Equals(currentCultureInfo.Name) Then
          System.Diagnostics.Process.Start(link.y)
          Exit Sub
        End If
      Next

      For Each link As WebLink In _list
        If currentCultureInfo.Name.StartsWith("es") Then
          If link.CultureName.StartsWith("es") Then
            System.Diagnostics.Process.Start(link.y)
            Exit Sub
          End If
        ElseIf currentCultureInfo.Name.StartsWith("ru") Then
          If link.CultureName.StartsWith("ru") Then
            System.Diagnostics.Process.Start(link.y)
            Exit Sub
          End If
        ElseIf currentCultureInfo.Name.StartsWith("zh") Then
          If link.CultureName.StartsWith("zh") Then
            System.Diagnostics.Process.Start(link.y)
            Exit Sub
          End If
        End If
      Next

      Process.Start("http://www.company.example/uk/657/company/tc/")


    Catch ex As Exception
      ShowLocalfrmDataPrivacy()

    End Try

  End Sub

  ''' <summary>
  ''' Creates a new Instance of this class with default values
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Public Sub New()

    DetermineIsOnline()

  End Sub

  Private Shared Sub ShowLocalfrmDataPrivacy()

    ' The dialog is modal, and Using disposes the form once it closes.
    Using _DataPrivacy = New frmDataPrivacy()
      _DataPrivacy.ShowDialog()
    End Using
  End Sub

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
