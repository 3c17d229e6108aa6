' Interprets one registration webservice answer, entirely inside the constructor, and exposes the
' outcome through Result, Success and VersionIsNotActiv. EvaluateAnswer sorts the answer by the
' text it contains. A "<serial>" answer is parsed by Evaluate_XML_Serial, which sets _success only
' when the key passes ValidatingRegEx.TestAnswerKey; "<error>" answers become user messages built
' from resources, the program name and the registration address. Error paths log the raw answer,
' and an expired answer also opens an alert mail through EmailHandling.Alert_Dalnono. Success is
' True only for a serial that passed the key test.
Imports System.Xml

Public Class ErrorHandling

    Private _success As Boolean
    Private _result As String
    Private _log As Logging = Logging.GetInstance
    ''' <summary>
    ''' Copied at construction and inserted into several user messages as the contact address.
    ''' </summary>
    Private _EmailAddressDalnono As String = GlobalEnvironment.emailDalnonoSoftwareRegistration
    Private _ThisProgram As String = String.Empty
    ''' <summary>
    ''' Becomes True only in Evaluate_chooseProgram, when the answer text holds isExpired,
    ''' isNotValid and chooseProgram together.
    ''' </summary>
    Private _VersionIsNotActiv As Boolean

    ''' <summary>
    ''' Auswertung einer Antwort vom Webservice
    ''' </summary>
    ''' <param name="_AnswerFromWebservice">Antwort vom Webervice</param>
    ''' <param name="_ProgramName"> Name des Programms, welches sich registrieren lassen will </param>
    ''' <param name="_ProgramVersion">Versionsnummer/-Ziffer</param>
    Public Sub New(_AnswerFromWebservice As String, _ProgramName As String, _ProgramVersion As String)

        ' Name and version joined by a space, e.g. "Prog 2.1", used in the not-approved and
        ' replaced-version messages.
        _ThisProgram = String.Format("{0} {1}", _ProgramName, _ProgramVersion)

        _success = False
        ' Because evaluation runs here, a "<serial>" answer that is not well-formed XML makes
        ' LoadXml throw an XmlException out of the constructor.
        _result = EvaluateAnswer(_AnswerFromWebservice, _ProgramName, _ProgramVersion)

    End Sub

    ''' <summary>
    ''' Extracts the suggested program from the root's inner XML. Example: inner XML
    ''' "&lt;request&gt;Program is not valid Please select ProgB&lt;/request&gt;" loses both literal
    ''' fragments and leaves "ProgB", which fills ReplacedByNewVersion_1. Replace compares
    ''' case-sensitively, so other spellings remain in the text.
    ''' </summary>
    Private Function EvaluateAnswer_ReplacedByNewVersion(_AnswerFromWebservice As String) As String

        Log_Error_fromEvaluation(_AnswerFromWebservice)

        Dim _XmlContent As String = Evaluate_XML_Serial(_AnswerFromWebservice)
        Dim _XmlContent_RepString As String = Replace(_XmlContent, "<request>Program is not valid Please select ", String.Empty)

        Dim _XmlContent_RepString_LastRepStr As String = Replace(_XmlContent_RepString, "</request>", String.Empty)

        Return String.Format("{0}{1}{2}{3}{4}{5}",
                             My.Resources.ReplacedByNewVersion_0, System.Environment.NewLine, System.Environment.NewLine,
                             String.Format(My.Resources.ReplacedByNewVersion_1, _XmlContent_RepString_LastRepStr), System.Environment.NewLine,
                             My.Resources.ReplacedByNewVersion_2)

    End Function

    Private Function EvaluateAnswer_NoVaildeVersionFound(_AnswerFromWebservice As String) As String

        Log_Error_fromEvaluation(_AnswerFromWebservice)

        ' This method serves both "Program Is Not valid" and "isNoProgram" answers; an answer
        ' containing both takes the earlier branch in EvaluateAnswer but still gets the
        ' not-approved text here.
        If _AnswerFromWebservice.Contains("isNoProgram") Then
            ' is not approved
            Return String.Format(My.Resources.Msg_VersionIsNoApproved, System.Environment.NewLine, _ThisProgram, _EmailAddressDalnono)

        Else
            Return String.Format("{0}{1}{2}{3}{4}{5}",
                             My.Resources.ReplacedByNewVersion_0, System.Environment.NewLine, System.Environment.NewLine,
                             My.Resources.NoValideVersionFound_0, System.Environment.NewLine,
                             My.Resources.NoValideVersionFound_1)
        End If

    End Function

    Private Function EvaluateAnswer_UnexpectedError(_AnswerFromWebservice As String) As String

        Log_Error_fromEvaluation(_AnswerFromWebservice)

        ' The message ends with the raw answer after two blank lines, following the contact
        ' address filled into UnexpectedError_1.
        Return String.Format("{0}{1}{2}{3}{4}{5}{6}",
                             My.Resources.UnexpectedError_0, System.Environment.NewLine, System.Environment.NewLine,
                             String.Format(My.Resources.UnexpectedError_1, _EmailAddressDalnono), System.Environment.NewLine, System.Environment.NewLine, _AnswerFromWebservice)

    End Function

    ''' <summary>
    ''' Answer from the Webservice
    ''' </summary>
    Private Function EvaluateAnswer_SuccessExtracted(_AnswerFromWebservice As String) As String

        _log.WriteLogEntry("Success <Serial>", Logging.LogEntryType.Info_, "")

        Return Evaluate_XML_Serial(_AnswerFromWebservice)

    End Function

    ''' <summary>
    ''' Besides returning a message, this opens the mail program through Alert_Dalnono with the text
    ''' "IsExpired" instead of the full answer; mail failures are handled inside Alert_Dalnono.
    ''' </summary>
    Private Function EvaluateAnswer_IsExpired(_AnswerFromWebservice As String, _ProgramName As String, _ProgramVersion As String) As String

        Log_Error_fromEvaluation(_AnswerFromWebservice)

        EmailHandling.Alert_Dalnono("IsExpired", _ProgramName, _ProgramVersion)

        _log.WriteLogEntry("IsExpired - Wrote alert email to dalnono", Logging.LogEntryType.Error_, "")

        Return String.Format("{0}{1}{2}", My.Resources.ReplacedByNewVersion_0, System.Environment.NewLine, My.Resources.Msg_PLeaseInformUsWithEmail)

    End Function


    ''' <summary>
    ''' Returns an empty string for a null or empty answer and for one containing neither
    ''' "&lt;serial&gt;" nor "&lt;error&gt;". "&lt;serial&gt;" is tested first, so an answer holding
    ''' both counts as a serial. Inside the error branch the tests run in the order shown, the first
    ''' match decides, and all matching is case-sensitive.
    ''' </summary>
    Private Function EvaluateAnswer(_AnswerFromWebservice As String, _ProgramName As String, _ProgramVersion As String) As String

        If Not String.IsNullOrEmpty(_AnswerFromWebservice) Then

            Debug.WriteLine(_AnswerFromWebservice.ToString)

            ' Contains yields a Boolean that is turned into "True" or "False" and converted back
            ' for the If, so each test follows the plain Contains result.
            If _AnswerFromWebservice.Contains("<serial>").ToString Then

#Region " One of the guarantees that a serial answer is provided - identification <serial> "

                Return EvaluateAnswer_SuccessExtracted(_AnswerFromWebservice)

#End Region

            ElseIf _AnswerFromWebservice.Contains("<error>").ToString.ToLower Then

#Region " One of the guarantees that a error provided - identification <error> "

                If _AnswerFromWebservice.Contains("program Not In db").ToString Then
                    ' program not in db

                    Log_Error_fromEvaluation(_AnswerFromWebservice)

                    Return String.Format("{0}{1}{2}{3}",
                                         My.Resources.Msg_Error_ProgramNotInDB_0, System.Environment.NewLine, System.Environment.NewLine,
                                         My.Resources.Msg_Error_ProgramNotInDB_1)

                ElseIf _AnswerFromWebservice.Contains("chooseProgram").ToString Then

                    ' chooseProgram is tested before isExpired, so an answer containing both goes
                    ' here and sends no alert mail.
                    Return Evaluate_chooseProgram(_AnswerFromWebservice)

                ElseIf _AnswerFromWebservice.Contains("isExpired").ToString Then

                    Return EvaluateAnswer_IsExpired(_AnswerFromWebservice, _ProgramName, _ProgramVersion)

                ElseIf _AnswerFromWebservice.Contains("Program Is Not valid").ToString Then

                    Return EvaluateAnswer_NoVaildeVersionFound(_AnswerFromWebservice)

                ElseIf _AnswerFromWebservice.Contains("Program Is Not valid Please").ToString Then

                    Return EvaluateAnswer_ReplacedByNewVersion(_AnswerFromWebservice)

                ElseIf _AnswerFromWebservice.Contains("isNoProgram").ToString Then

                    Return EvaluateAnswer_NoVaildeVersionFound(_AnswerFromWebservice)

                Else

                    ' Any other "<error>" answer gets the generic message that includes the raw
                    ' text.
                    Return EvaluateAnswer_UnexpectedError(_AnswerFromWebservice)

                End If

#End Region

            End If

        Else
            Return String.Empty
        End If

        Return String.Empty

    End Function

    Private Sub Log_Error_fromEvaluation(_AnswerWebService As String)
        _log.WriteLogEntry(String.Format("Error evaluating answer from webservice: {0}", _AnswerWebService), Logging.LogEntryType.Error_, "")
    End Sub

    Public ReadOnly Property Result() As String
        Get
            ' On success the serial is handed out in upper case; otherwise the stored text is
            ' returned unchanged.
            Select Case _success
                Case False
                    Return _result
                Case True
                    Return _result.ToUpper
            End Select
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property Success() As Boolean
        Get
            Return _success
        End Get
    End Property

    ''' <summary>
    ''' Returns the root element's inner XML, e.g. "ABC-123" for
    ''' "&lt;serial&gt;ABC-123&lt;/serial&gt;". Parse errors are not caught here, and _success is
    ''' only ever set to True, never back to False.
    ''' </summary>
    Private Function Evaluate_XML_Serial(Text As String) As String

        Dim xdoc As New XmlDocument()
        xdoc.LoadXml(Text)

        Dim SerialNumber As String = xdoc.DocumentElement.InnerXml

        ' validate the answer key response
        If ValidatingRegEx.TestAnswerKey(SerialNumber) = True Then
            _success = True
        End If

        _log.WriteLogEntry(String.Format("Processing Evaluate_XML_Serial: {0}", SerialNumber), Logging.LogEntryType.Info_, "")

        Return SerialNumber

    End Function

    ''' <summary>
    ''' Reads the root's InnerText, which joins all text nodes, and strips the marker words to get
    ''' the suggested program. Example: "isExpiredisNotValidchooseProgramProgB" takes the first
    ''' branch, leaves "ProgB", sets _VersionIsNotActiv and returns at once. The other branches fall
    ''' through to the Select below, and an unrecognised text is only logged, leaving the program
    ''' name empty.
    ''' </summary>
    Private Function Evaluate_chooseProgram(XML_Text_ As String) As String

        ' standard version should be replaced

        If Not String.IsNullOrEmpty(XML_Text_) Then

            Dim xdoc As New XmlDocument

            Try

                xdoc.LoadXml(XML_Text_)

            Catch ex As Exception

                _log.WriteLogEntry(String.Format("Evaluate_chooseProgram [X1] {0}{1}{2}", ex.Message, Environment.NewLine, XML_Text_), Logging.LogEntryType.Exception_, "")

                ' A parse failure is logged with the raw text and yields an empty message.
                Return String.Empty

            End Try

            Dim _newVersion As String = xdoc.DocumentElement.InnerText
            Dim _ProgrammName As String = String.Empty

            Try

                If Not String.IsNullOrEmpty(_newVersion) Then

                    If _newVersion.Contains("isExpired") AndAlso
                        _newVersion.Contains("isNotValid") AndAlso
                        _newVersion.Contains("chooseProgram") Then

                        ' new program version is available, replaced by other version

                        _ProgrammName = Replace(_newVersion, "isExpiredisNotValidchooseProgram", String.Empty)

                        _log.WriteLogEntry("Evaluate_chooseProgram [1] <isExpired> <isNotValid> <chooseProgram>", Logging.LogEntryType.Error_, "")

                        _VersionIsNotActiv = True

                        Return String.Format(My.Resources.Msg_ReplacedByOtherVersion,
                                             System.Environment.NewLine, _ThisProgram, _ProgrammName, _EmailAddressDalnono)

                    ElseIf _newVersion.Contains("isNotValid") AndAlso
                        _newVersion.Contains("chooseProgram") Then

                        ' new program version is available, replaced by other version

                        _ProgrammName = Replace(_newVersion, "isNotValidchooseProgram", String.Empty)

                        _log.WriteLogEntry("Evaluate_chooseProgram [2] <isNotValid> <chooseProgram>", Logging.LogEntryType.Error_, "")

                    ElseIf _newVersion.Contains("isExpired") AndAlso
                        _newVersion.Contains("chooseProgram") Then

                        ' new program version is available, replaced by other version

                        _ProgrammName = Replace(_newVersion, "isExpiredchooseProgram", String.Empty)

                        _log.WriteLogEntry("Evaluate_chooseProgram [3] <isExpired> <chooseProgram>", Logging.LogEntryType.Error_, "")

                    Else
                        _log.WriteLogEntry(String.Format("Evaluate_chooseProgram [4] {0} ", _newVersion), Logging.LogEntryType.Error_, "")
                    End If
                End If

            Catch ex As Exception

                _log.WriteLogEntry(String.Format("Evaluate_chooseProgram [X2] {0}{1}{2}", ex.Message, Environment.NewLine, XML_Text_), Logging.LogEntryType.Exception_, "")

                Return String.Empty

            End Try

            Select Case _VersionIsNotActiv
                Case False

                    ' Reached after the second to fourth branches or an empty text, so the program
                    ' name filled in may be empty.
                    Return String.Format(My.Resources.Msg_ReplacedByOtherVersion,
                                               System.Environment.NewLine, _ThisProgram, _ProgrammName, _EmailAddressDalnono)

                Case True
                    Return String.Format(My.Resources.Msg_VersionIsNoApproved,
                                         System.Environment.NewLine, _ThisProgram, _EmailAddressDalnono)

            End Select

        End If

        Return String.Empty

    End Function

    Public ReadOnly Property VersionIsNotActiv() As Boolean
        Get
            Return _VersionIsNotActiv
        End Get
    End Property

End Class
