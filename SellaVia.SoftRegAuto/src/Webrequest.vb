' Sends the supplied data as a form-encoded HTTP POST to CommonData.WebserviceUrl while an
' instance is being constructed, and keeps the reply text in WebServiceAnswer. WRequest does all
' the work: it sets the IsRequestingWebservice flag of the shared GlobalEnvironment singleton to
' block overlapping requests, writes the body, reads the response, and clears the flag on each
' exit after setting it. If reading the response throws, it calls itself again with a 4000 ms
' longer timeout, as long as that stays at or below 10000 ms. Failures show up as an empty answer
' and Error_Webservice.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text

Public Class Webrequest
    ''' <summary>
    ''' Singleton shared with other code; its IsRequestingWebservice flag is what stops two requests
    ''' from running at once.
    ''' </summary>
    Private WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance

    Private Shared _error_WebException As Boolean
    Private Shared _messageText_WebExeption As String
    Private _postData As String
    Private _error_Webservice As Boolean
    Private ReadOnly _WebServiceAnswer As String
    Private ReadOnly _MsgBoxCaption As String = My.Resources.MsgBox_Caption
    Private _TimeOutForWebRequest As Integer = 6000
    Private _StopWatch As New Stopwatch
    Private _log As Logging = Logging.GetInstance
    Private _IsTimeOutOccured As Boolean
    ''' <summary>
    ''' Field initializers run in declaration order, so _GlobalEnvironment already exists when Agent
    ''' is read here; the value becomes the User-Agent header.
    ''' </summary>
    Private _AgentVersion As String = _GlobalEnvironment.Agent


    ''' <summary>
    ''' Das modul WRequest dient zum Senden und Empfangen von Daten an/von einen/-r WebServive
    ''' </summary>
    ''' <param name="POST_data">Die zu sendeten Daten</param>
    Public Sub New(POST_data As String, Optional TimeOut_ms As Integer = 6000)
        ' The request runs synchronously inside the constructor, so construction blocks until the
        ' request finishes or times out.
        _postData = POST_data
        ' Must be set before WRequest runs, because WRequest reads this field for the limit check
        ' and the request timeout.
        _TimeOutForWebRequest = TimeOut_ms
        _WebServiceAnswer = WRequest(CommonData.WebserviceUrl, "POST", _postData)
        _log.WriteLogEntry("Webservice answer", Logging.LogEntryType.Info_, "")
    End Sub

    ''' <summary>
    ''' Sendet eine Anfrage an eine WebService mit den in postData enthaltenen Daten
    ''' </summary>
    ''' <param name="URL">Die Adresse des Webservice (URL)</param>
    ''' <param name="method">Das verwendete Protokoll </param>
    ''' <param name="POSTdata">Die zu sendenden Daten als POST</param>
    Private Function WRequest(URL As String, method As String, POSTdata As String) As String
        ' Den eigentlichen POST Request zusammen stellen:

        If _GlobalEnvironment.IsRequestingWebservice Then Return String.Empty
        ' If another request already holds the flag, the method above returns an empty answer
        ' without setting Error_Webservice. Once the flag is set here, every later return must
        ' clear it again.
        _GlobalEnvironment.IsRequestingWebservice = True


        ' Disables the Expect: 100-continue handshake, so the body is sent immediately instead of
        ' waiting for an interim server reply.
        ServicePointManager.Expect100Continue = False

        ' Timeouts above 10000 ms are refused before anything is sent, e.g. New(data, 12000) gives
        ' an empty answer with Error_Webservice False.
        If _TimeOutForWebRequest > 10000 Then
            _GlobalEnvironment.IsRequestingWebservice = False
            Return String.Empty
        End If

        _log.WriteLogEntry(String.Format("Requesting web service {0}", URL), Logging.LogEntryType.Info_, "")

        ' Reset before each attempt, so the logged time covers only the current try; a recursive
        ' retry resets this same instance's stopwatch.
        _StopWatch.Reset()
        _StopWatch.Start()

        Dim responseData As String = String.Empty
        Dim hwrequest As HttpWebRequest = DirectCast(System.Net.WebRequest.Create(URL), HttpWebRequest)
        Dim proxy = hwrequest.Proxy

        Try
            With hwrequest
                .Proxy = proxy
                ' Both branches assign the default credentials, so the condition changes only the
                ' log text; if Proxy is Nothing, the NullReferenceException is caught below and
                ' the request continues without proxy credentials.
                If .Proxy.Credentials IsNot Nothing Then
                    .Proxy.Credentials = CredentialCache.DefaultCredentials
                    _log.WriteLogEntry("Assign proxy credentials", Logging.LogEntryType.Info_, "")
                Else
                    .Proxy.Credentials = CredentialCache.DefaultCredentials
                    _log.WriteLogEntry(".Proxy.Credentials Is NotNothing. Setting to .Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials ", Logging.LogEntryType.Info_, "")
                End If
            End With
        Catch ex As Exception
            _log.WriteLogEntry(String.Format("Get system web proxy: {0}", ex.Message), Logging.LogEntryType.Exception_, "")
        End Try

        ' Request data form
        With hwrequest
            .Accept = "*/*"
            .AllowAutoRedirect = True
            .UserAgent = _AgentVersion
            ' HttpWebRequest.Timeout limits both GetRequestStream and GetResponse.
            .Timeout = _TimeOutForWebRequest
            .Method = method
            .Credentials = CredentialCache.DefaultCredentials
            .ContentType = "application/x-www-form-urlencoded"
        End With
        Dim encoding As New UTF8Encoding()
        Dim bytes As Byte() = encoding.GetBytes(POSTdata)
        ' ContentLength must be the UTF-8 byte count, not the character count; "ä" is one
        ' character but two bytes.
        hwrequest.ContentLength = bytes.Length
        Try
            ' With no network, nothing is sent and no error is flagged; the response stage below
            ' is skipped too, so the result is an empty string with Error_Webservice False.
            If My.Computer.Network.IsAvailable Then
                Using newStream As Stream = hwrequest.GetRequestStream()
                    newStream.Write(bytes, 0, bytes.Length)
                    newStream.Close()
                End Using
            End If
        Catch ex As WebException
            ' Only the WebException branch stops the stopwatch and logs the elapsed time.
            ReportFinish(_StopWatch)
            _log.WriteLogEntry(String.Format("The web service is not responding. {0}", ex.Message), Logging.LogEntryType.Exception_, "")

            _error_Webservice = True
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            _log.WriteLogEntry(String.Format("The web service is not responding. {0}", ex.Message), Logging.LogEntryType.Exception_, "")
            _error_Webservice = True
        End Try

        ' A failure while sending the body ends the call with an empty answer; only the response
        ' stage is retried.
        If _error_Webservice Then
            If _TimeOutForWebRequest <= 10000 Then
                _log.WriteLogEntry(String.Format("Web request timeout after: {0} s", _StopWatch.ElapsedMilliseconds / 1000.0),
                                   Logging.LogEntryType.Info_, "")
                _GlobalEnvironment.IsRequestingWebservice = False
                Return String.Empty
            End If
        End If

        Dim responseWeb As HttpWebResponse = Nothing
        Try
            If (My.Computer.Network.IsAvailable) Then
                responseWeb = DirectCast(hwrequest.GetResponse(), HttpWebResponse)
                If responseWeb IsNot Nothing AndAlso responseWeb.StatusCode = HttpStatusCode.OK Then
                    Dim readStream2 As New StreamReader(responseWeb.GetResponseStream())
                    responseData = readStream2.ReadToEnd()
                Else
                    _error_Webservice = True
                End If
            End If
        Catch ex As Exception
            _log.WriteLogEntry(String.Format("Web service is not responding. {0}",
                                             ex.Message), Logging.LogEntryType.Exception_, "")
            ' Retry trace: starting at 6000 the timeout becomes 10000, so one retry runs; if that
            ' fails too it becomes 14000 and no further retry follows. Starting at 8000 gives
            ' 12000, so no retry runs. The flag is cleared first so the guard at entry does not
            ' block the recursive call.
            _TimeOutForWebRequest += 4000
            If _TimeOutForWebRequest <= 10000 Then
                _log.WriteLogEntry(String.Format("Web request 2nd try with timeout: {0} s",
                                                 _TimeOutForWebRequest / 1000.0), Logging.LogEntryType.Info_, "")
                _GlobalEnvironment.IsRequestingWebservice = False
                responseData = WRequest(CommonData.WebserviceUrl, "POST", _postData)
            End If
            ' Error_Webservice ends True whenever the first GetResponse throws, whatever the retry
            ' returns.
            _error_Webservice = True
        Finally
            ' Runs on every path through the response stage, including after the recursive call,
            ' so the response is closed and the guard flag released.
            If responseWeb IsNot Nothing Then
                responseWeb.Close()
            End If
            _GlobalEnvironment.IsRequestingWebservice = False
        End Try

        ReportFinish(_StopWatch)
        Return responseData
    End Function

    ''' <summary>
    ''' The timing line is skipped once a failed retry has pushed the timeout above 10000 ms.
    ''' </summary>
    Private Sub ReportFinish(_stopwatch As Stopwatch)
        _stopwatch.Stop()
        If _TimeOutForWebRequest <= 10000 Then
            _log.WriteLogEntry(String.Format("Used net time for requesting web service: {0} s", _stopwatch.ElapsedMilliseconds / 1000.0),
                               Logging.LogEntryType.Info_, "")
        End If
    End Sub

    Public Shared ReadOnly Property Error_WebException() As Boolean
        Get
            Return _error_WebException
        End Get
    End Property

    Public ReadOnly Property Error_Webservice() As Boolean
        Get
            Return _error_Webservice
        End Get
    End Property


    Public Shared ReadOnly Property MessageText_WebExeption() As String
        Get
            ' The resource text is formatted with a line break as its first argument on every
            ' read, and the shared field is overwritten each time.
            _messageText_WebExeption = String.Format(My.Resources.Msg_WebserviceDoesntRespond, Environment.NewLine)
            Return _messageText_WebExeption
        End Get
    End Property

    Public ReadOnly Property PostData As String
        Get
            Return _postData
        End Get
    End Property

    ''' <summary>
    ''' Fixed during construction; it is an empty string for every refused, skipped or failed
    ''' request.
    ''' </summary>
    Public ReadOnly Property WebServiceAnswer() As String
        Get
            Return _WebServiceAnswer
        End Get
    End Property


End Class
