Imports System.IO
Imports System.Reflection
Imports System.Threading

Public Class Logging

#Region "Declarations & Properties"

  Private Shared _Logging As Logging
  ''' <summary>
  ''' This guards lazy creation in GetInstance. An unnamed Mutex only synchronizes threads within
  ''' this process.
  ''' </summary>
  Private Shared _Mutex As New Mutex()

  Private Shared _logfileStream As Stream

  Private Shared _logFile As String = String.Empty

#End Region

#Region "Clear Logfile"


  Private Shared RegCode As String

  Public Enum LogEntryType
    Info_
    Error_
    Start_
    Stop_
    Exception_
  End Enum

  Public Sub CreateOrOpenLogFile()


    ' FileMode.Append creates the file when it is missing, so both branches open the file the same
    ' way.
    _logFile = HandleUserData.GetFileName_LogFile(_logFile)

    If Not My.Computer.FileSystem.GetFileInfo(_logFile).Exists Then
      _logfileStream = New FileStream(_logFile, FileMode.Append, FileAccess.Write)

    Else
      ' On an IOException, for instance when another process holds the file, the stream keeps its
      ' previous value. That is Nothing on the first call, and then the error entry below is
      ' written instead.
      Try
        _logfileStream = New FileStream(_logFile, FileMode.Append, FileAccess.Write)
      Catch ex As IOException
        _logfileStream = _logfileStream
      End Try
    End If

    If Not _logfileStream Is Nothing Then
      ' This name must match the one removed in StopLogging.
      Trace.Listeners.Add(New TextWriterTraceListener(_logfileStream) With {.Name = "Dalnono Registration Agent"})
      ' Each entry is flushed at once, so the file is complete even if StopLogging never runs.
      Trace.AutoFlush = True

      StartLogging()
    Else
      WriteLogEntry(String.Format("{0} - {1}", "SellaVia.SoftRegAuto.Logging.CreateOrOpenLogFile _logfileStream Is Null.", _logFile), LogEntryType.Error_)
    End If

  End Sub

#End Region

#Region "Constructors"

  Public Shared Function GetInstance() As Logging
    _Mutex.WaitOne()
    Try
      If _Logging Is Nothing Then
        _Logging = New Logging()
      End If
    Finally
      _Mutex.ReleaseMutex()
    End Try
    Return _Logging
  End Function

  Private Sub New()
  End Sub

#End Region

#Region "Start/Stop Logging"

  Public Sub StopLogging()

    WriteLogEntry("Registration procedure finished", LogEntryType.Stop_)

    Try
      Trace.Flush()
      Dim listener As TraceListener = Trace.Listeners("Dalnono Registration Agent")
      Trace.Listeners.Remove("Dalnono Registration Agent")
      If listener IsNot Nothing Then listener.Dispose()
      If _logfileStream IsNot Nothing Then
        _logfileStream.Dispose()
        _logfileStream = Nothing
      End If
    Catch ex As Exception
      If Debugger.IsAttached Then
        Debug.WriteLine(String.Format("StopLogging {0}", ex.Message))
      End If
    Finally
    End Try
  End Sub

  Public Sub StartLogging()

    ' Write header log entry
    WriteLogEntry(String.Format("Registration procedure start. Agent base on version {0}", String.Format("{0}", Assembly.GetExecutingAssembly().GetName().Version)), LogEntryType.Start_)

    Try
      WriteLogEntry(String.Format("Registration log file owner is {0}", AccessFileSystem.FileOwner(_logFile, Nothing)), LogEntryType.Info_)
    Catch ex As Exception
      WriteLogEntry(String.Format("Exception - {0} - {1}", ex.Message, _logFile), LogEntryType.Exception_)
    End Try

  End Sub

#End Region

#Region "Write to the logfile"

  Private Shared Function TimeStamp() As String

    ' This is local time with four fractional-second digits and the UTC offset in whole hours,
    ' e.g. "+1".
    Return String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now)
  End Function

  Private Shared Function ThreadID() As String
    Return Thread.CurrentThread.ManagedThreadId.ToString()
  End Function

  Public Sub WriteLogEntry(_Message As String, Optional Art As LogEntryType = LogEntryType.Info_, Optional ExceptionText As String = "")
    Dim Prefix As String = String.Empty

    Select Case Art
      Case LogEntryType.Info_
        Prefix = "[Info]"
      Case LogEntryType.Error_
        Prefix = "[Error]"
      Case LogEntryType.Start_
        Prefix = "[Start]"
        ' A blank line separates runs in the appended file.
        Trace.WriteLine(Environment.NewLine)
      Case LogEntryType.Stop_
        Prefix = "[Stop]"
      Case LogEntryType.Exception_
        Prefix = "[Exception]"
    End Select

    ' The text is appended without a separator.
    If Not String.IsNullOrEmpty(ExceptionText) Then _Message &= ExceptionText

    ' Write failures never reach the caller. With a debugger attached they are shown in a message
    ' box.
    Try
      Trace.WriteLine(String.Format("{0} [{1}] {2} {3}", TimeStamp(), ThreadID(), Prefix, _Message))
    Catch ex As Exception
      If Debugger.IsAttached Then
        MessageBox.Show(String.Format("WriteLogEntry {0}", ex.Message))
      End If
    End Try

  End Sub

#End Region

End Class
