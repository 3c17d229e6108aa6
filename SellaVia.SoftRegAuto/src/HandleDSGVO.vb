' Keeps one shared instance that holds the consent record (DSGVO_Data) and loads or saves it as
' XML in a common application-data subfolder, along with a separate web-link list. Read_DSGVO_Data
' fills DataDSGVO from DSGVO.xml and replaces an unreadable file with a new one holding default
' values. Write_DSGVO_Data saves whatever DataDSGVO holds at that moment, so reads and edits
' should come before a write. Both file names are rebuilt on every call through
' GetPathForDirectoryAllUsers, which also creates the folder. All XML work is passed to
' HandleUserData, which logs most failures and shows its own dialogs for some of them.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Imports SellaVia.SoftReg

Public Class HandleDSGVO
#Region "Singleton"
    Private Shared _instance As HandleDSGVO
    ''' <summary>
    ''' Guards creation of the single instance so that concurrent first calls from several threads
    ''' all receive the same object.
    ''' </summary>
    Private Shared _mutex As New Mutex()

    Public Shared Function GetInstance() As HandleDSGVO
        _mutex.WaitOne()
        Try
            If _instance Is Nothing Then _instance = New HandleDSGVO()
        Finally
            _mutex.ReleaseMutex()
        End Try
        Return _instance
    End Function
#End Region
#Region "Variables"
    Private Shared _FileName_DataDSGVO As String
    Private Shared _FileName_WebLinkData As String
    ''' <summary>
    ''' Belongs to the single instance. Read_DSGVO_Data may replace it, and
    ''' DSGVO_Data_AssignDefaultValues edits it in place.
    ''' </summary>
    Private _dataDSGVO As DSGVO_Data = New DSGVO_Data()
    Private _log As Logging = Logging.GetInstance()
    Private Shared _messageBoxTitleDSGVO As String = "DALNONO Software Registration DSGVO"
#End Region

#Region "Properties"
    Property DataDSGVO() As DSGVO_Data
        Set(value As DSGVO_Data)
            _dataDSGVO = value
        End Set
        Get
            Return _dataDSGVO
        End Get
    End Property

#End Region

#Region "MessageBox"
    Public Shared Sub Msg_NoRegistrationWithoutConsent()
        ' The resource text is used as a format string, so any {0} placeholder in it becomes a
        ' line break.
        MessageBox.Show(String.Format(My.Resources.Msg_NoRegistrationWithoutConsent, Environment.NewLine), My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub
#End Region

#Region "FileNames"
    ''' <summary>
    ''' Gets the file path of the "All Users folder"
    ''' </summary>
    ''' <param name="_FileName">The complete file name with extension</param>
    Private Shared Function GetPathForDirectoryAllUsers(_FileName As String) As String

        ' The incoming value is discarded; the result is always the common application-data
        ' folder plus "Dalnono\", e.g. C:\ProgramData\Dalnono\.
        _FileName = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).Trim

        ' A separator is added only when the folder path lacks one, so the subfolder is neither
        ' glued to the folder name nor preceded by a doubled separator.
        If _FileName.Chars(_FileName.Length - 1) <> Path.DirectorySeparatorChar Then _FileName &= Path.DirectorySeparatorChar

        _FileName = _FileName & String.Format("{0}{1}", "Dalnono", Path.DirectorySeparatorChar)

        ' The folder is created during any path lookup that finds it missing, so callers can open
        ' files there without creating the folder themselves.
        If Not Directory.Exists(_FileName) Then
            Directory.CreateDirectory(_FileName)
        End If

        Return _FileName
    End Function


    ''' <summary>
    ''' The path is rebuilt on each call, so the returned value is always a single file name
    ''' such as ...\Dalnono\DSGVO.xml.
    ''' </summary>
    Public Shared Function GetFileName_DataDSGVO() As String
        _FileName_DataDSGVO = GetPathForDirectoryAllUsers(_FileName_DataDSGVO)
        _FileName_DataDSGVO = _FileName_DataDSGVO & "DSGVO.xml"
        Return _FileName_DataDSGVO
    End Function

    ''' <summary>
    ''' Same pattern as GetFileName_DataDSGVO, with the name ending in WebLinkList.xml.
    ''' </summary>
    Public Shared Function GetFilename_WebLinkList() As String
        _FileName_WebLinkData = GetPathForDirectoryAllUsers(_FileName_WebLinkData)
        _FileName_WebLinkData = _FileName_WebLinkData & "WebLinkList.xml"
        Return _FileName_WebLinkData
    End Function
#End Region

#Region "Write Data"
    ''' <summary>
    ''' Write the DSGVO Data to xml file in all users directory
    ''' </summary>
    Public Function Write_DSGVO_Data() As Boolean
        ' True means no exception escaped XMLSerialize. Errors that XMLSerialize catches itself,
        ' such as an IOException while serializing, are only logged there, so
        ' HandleUserData.SuccessfullyWritten shows the real outcome.
        If DataDSGVO IsNot Nothing Then
            Try
                HandleUserData.XMLSerialize(DataDSGVO, GetFileName_DataDSGVO, _log)

                Return True
            Catch ex As Exception
                ' Reached for errors that XMLSerialize does not catch, for example when the target
                ' file cannot be created.
                MessageBox.Show($"Write_DSGVO_Data{Environment.NewLine}{Environment.NewLine}{ex.Message}", _messageBoxTitleDSGVO,
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Else
            Return False
        End If
    End Function


    Public Shared Function Write_WebLink_Data(DataWebLinks As WebLinkData) As Boolean
        If DataWebLinks IsNot Nothing Then
            Try
                ' No logger is passed, so XMLSerialize writes no log entries for this file.
                HandleUserData.XMLSerialize(DataWebLinks, GetFilename_WebLinkList(), Nothing)

                Return True
            Catch ex As Exception
                MessageBox.Show($"Write_WebLink_Data{Environment.NewLine}{Environment.NewLine}{ex.Message}", _messageBoxTitleDSGVO,
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Else
            Return False
        End If
    End Function
#End Region

#Region "Read Data"
    Public Shared Function Read_WebLink_Data() As WebLinkData
        Dim dataWebLink As New WebLinkData

        ' A missing file yields a new, empty WebLinkData instead of Nothing.
        If File.Exists(GetFilename_WebLinkList()) Then
            Try
                dataWebLink = CType(HandleUserData.XMLDeSerialize(Of WebLinkData)(GetFilename_WebLinkList()), WebLinkData)

            Catch ex As Exception
                ' Parse errors are caught and logged inside XMLDeSerialize, which then returns
                ' Nothing. This handler sees errors such as the file failing to open, and it only
                ' breaks into an attached debugger.
                If Debugger.IsAttached Then Debugger.Break()
            End Try
        End If

        Return dataWebLink
    End Function

    ''' <summary>
    ''' There are three outcomes. A readable file replaces DataDSGVO. A file that fails to parse is
    ''' deleted, given default values and written back. A missing file leaves the current object
    ''' with defaults applied but writes nothing.
    ''' </summary>
    Public Sub Read_DSGVO_Data()
        Try
            _log.WriteLogEntry($"Read_DSGVO_Data Check for DSGVO.xml exist", Logging.LogEntryType.Info_)
            If File.Exists(GetFileName_DataDSGVO) Then
                Try
                    _log.WriteLogEntry($"Try to deserialize existing file DSGVO.xml", Logging.LogEntryType.Info_)
                    ' Starts as False and is only ever set to True by XMLDeSerialize, when the XML
                    ' could not be parsed.
                    Dim isException As Boolean
                    DataDSGVO = CType(HandleUserData.XMLDeSerialize(Of DSGVO_Data)(GetFileName_DataDSGVO, isException), DSGVO_Data)

                    If isException = True Then
                        _log.WriteLogEntry($"File DSGVO.xml deleting. Try to create a new one.", Logging.LogEntryType.Info_)
                        File.Delete(GetFileName_DataDSGVO)

                        ' Replaces the Nothing that the failed deserialization stored, so the
                        ' defaults below have an object to write into.
                        _dataDSGVO = New DSGVO_Data

                        DSGVO_Data_AssignDefaultValues()

                        If Write_DSGVO_Data() Then
                            _log.WriteLogEntry($"File DSGVO.xml was successfully recreated.", Logging.LogEntryType.Info_)
                        End If
                    End If

                Catch ex As Exception
                    ' An error while opening or deleting the file ends the method here. If
                    ' deserialization threw, DataDSGVO is left as it was; if File.Delete threw,
                    ' DataDSGVO is already Nothing.
                    _log.WriteLogEntry($"Try to read existing file DSGVO.xml {ex.Message}", Logging.LogEntryType.Exception_)
                    Exit Sub
                End Try
            Else
                _log.WriteLogEntry($"File DSGVO.xml not exist. Try to create a new one.", Logging.LogEntryType.Info_)
                DSGVO_Data_AssignDefaultValues()
            End If
        Catch ex As Exception
            _log.WriteLogEntry($"Try to read existing file DSGVO.xml {ex.Message}", Logging.LogEntryType.Exception_)
            ' Outer failures, such as the existence check throwing, fall back to defaults on the
            ' current object without writing a file.
            DSGVO_Data_AssignDefaultValues()
            Exit Sub
        End Try
    End Sub

    Private Sub DSGVO_Data_AssignDefaultValues()
        _log.WriteLogEntry($"DSGVO Data assign timestamp and default values", Logging.LogEntryType.Info_)

        ' The current time is formatted with four fractional-second digits and the UTC offset,
        ' then parsed back by CDate, so the stored value is whatever that parse yields.
        _dataDSGVO.TimestampDataCreated = CDate(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now()))

        _dataDSGVO.IsConsentInformation = False
        _dataDSGVO.IsConsentMarketing = False
        _dataDSGVO.IsConsentRegistration = False
    End Sub
#End Region

End Class
