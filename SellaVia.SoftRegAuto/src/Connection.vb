' Decides whether online registration is possible when an instance is created. The constructor
' first checks that the network is up and a public host name resolves, then pings the web service
' host, and only then sets the shared UseAutomaticRegistration flag and, if DisplayOnlineMessage
' is set, asks the user. The results are fixed at construction; a new instance is needed to
' measure again.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Public Class Connection
    ''' <summary>
    ''' Shared across all instances, and only ever set to True here, so once one instance finds the
    ''' service online the flag stays True for the process.
    ''' </summary>
    Private Shared _UseAutomaticRegistration As Boolean
    ''' <summary>
    ''' The address depends on CommonData.IsTest and IsLocal at construction time, and reading it
    ''' writes a log entry.
    ''' </summary>
    Private ReadOnly _UrlWebSerice As String = CommonData.WebserviceUrl
    Private ReadOnly _NetworkInternetStatus As Boolean
    Private ReadOnly _IsOnline As Boolean
    ''' <summary>
    ''' Defaults to False, so no dialog appears unless a caller turns it on before constructing.
    ''' </summary>
    Private Shared _DisplayOnlineMessage As Boolean
    Private _log As Logging = Logging.GetInstance
    Public Sub New()
        _NetworkInternetStatus = Connected()
        _log.WriteLogEntry(
            String.Format("Network Internet status verified: {0}", _NetworkInternetStatus))
        If _NetworkInternetStatus Then
            ' The ping only runs after name resolution succeeded; otherwise _IsOnline keeps its
            ' default False.
            _IsOnline = CheckWebServiceIsOnline()
            _log.WriteLogEntry(
                String.Format("Ping Web-Service: {0}", _IsOnline))
        End If
        If _IsOnline Then
            _UseAutomaticRegistration = True
            _log.WriteLogEntry(
                String.Format("Online registration is possible: {0}", _IsOnline))
            If DisplayOnlineMessage Then DisplayMessage_RequestViaWebservice()
        Else
        End If
    End Sub


    Public Shared Function isConnected() As Boolean
        Try
            If My.Computer.Network.IsAvailable Then
                Dim ips = Dns.GetHostAddresses("www.google.com")
                If (ips(0).ToString.Length > 6) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False

            End If
        Catch e2 As SocketException
            Return False
        Catch e As Exception
            Return False
        End Try

    End Function

    Public Function CheckWebServiceIsOnline(Optional ByVal ShowMsg As Boolean = True) As Boolean
        ' A Static local in an instance method keeps its value per instance, and its initializer
        ' runs only on the first call.
        Static authorityFailed As Boolean = Not ShowMsg
        Dim returnValue As Boolean = False
        Try
            If My.Computer.Network.IsAvailable Then
                Try
                    Using myping As New NetworkInformation.Ping
                        Dim uripath As Uri = New Uri(_UrlWebSerice)
                        Dim pingreply As NetworkInformation.PingReply
                        ' Host omits any port, as in host:8888, so the name alone is resolved. A
                        ' PingException derives from InvalidOperationException, so False is
                        ' returned without a message. A host that drops ICMP echo also reads as
                        ' offline.
                        pingreply = myping.Send(uripath.Host)
                        If pingreply.Status.Equals(NetworkInformation.IPStatus.Success) Then
                            returnValue = True
                        ElseIf pingreply.Status.Equals(NetworkInformation.IPStatus.TimedOut) Then
                        End If
                    End Using
                Catch ex3 As InvalidOperationException
                    authorityFailed = True
                    Return returnValue
                Catch ex2 As Exception
                    ' Errors other than InvalidOperationException show a message box whatever
                    ' ShowMsg says, and then False is returned.
                    MessageBox.Show(ex2.Message, My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return returnValue
    End Function
    Private Shared Sub DisplayMessage_RequestViaWebservice()
        ' The resource text is formatted with a line break as its {0} argument, and the caption
        ' adds the product name.
        If MessageBox.Show(String.Format(My.Resources.PleaseRequestRegistrationViaWebservice, Environment.NewLine),
                                   String.Format("{0} - Software Registrierung", Application.ProductName), MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Information) = DialogResult.Yes Then _UseAutomaticRegistration = True
    End Sub

    ''' <summary>
    ''' Tells if user wants to display a message via Webservice
    ''' </summary>
    ''' <returns>Boolean (false default)</returns>
    Public Shared Property DisplayOnlineMessage() As Boolean
        Get
            Return _DisplayOnlineMessage
        End Get
        Set(value As Boolean)
            _DisplayOnlineMessage = value
        End Set
    End Property

    Private Shared Function Connected() As Boolean
        Return isConnected()
    End Function

    Public ReadOnly Property IsOnline As Boolean
        Get
            Return _IsOnline
        End Get
    End Property

    Public ReadOnly Property NetWorkStatus As Boolean
        Get
            Return _NetworkInternetStatus
        End Get
    End Property

    ''' <summary>
    ''' This reads the shared flag, so it can be True because an earlier instance found the service
    ''' online, even when this instance did not.
    ''' </summary>
    Public ReadOnly Property UseAutomaticRegistration As Boolean
        Get
            Return _UseAutomaticRegistration
        End Get
    End Property
End Class
