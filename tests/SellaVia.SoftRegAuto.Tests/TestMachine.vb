Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows.Forms
Imports SellaVia.SoftReg
Imports Xunit

' The tests share this machine's registration files and the library's singletons, and open forms.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: the licence engine stand-in, the registration files in this machine's common
''' application data folder, the library's texts and a thread for forms.
''' </summary>
Friend Module TestMachine

    Public ReadOnly Engine As IHDSoftReg = SRFactory.SoftReg("E2A", "test")

    ''' <summary>The registration files as a user left them who gave an e-mail address and, when
    ''' asked, the registration consent; the library's shared state is reset.</summary>
    Public Function PrepareUser(Optional Email As String = "user@example.com", Optional Consent As Boolean = True,
                                Optional UseWebservice As Boolean = False) As UserData
        Dim data As New UserData With {.GUID = CommonData.Generate_GUID(Logging.GetInstance()), .Email = Email,
            .RequestCode = Engine.Requestkey, .Country = "DE", .UseWebservice = UseWebservice}
        HandleUserData.XMLSerialize(data, HandleUserData.GetFileName_UserReg_Dat())
        HandleUserData.XMLSerialize(New UserDataEx, HandleUserData.GetFileName_UserRegDatEx())
        HandleDSGVO.GetInstance().DataDSGVO = New DSGVO_Data With {.IsConsentRegistration = Consent, .IsDSGVOFormClosedViaAcceptedButton = True}
        HandleDSGVO.GetInstance().Write_DSGVO_Data()
        Dim environment = GlobalEnvironment.GetInstance()
        For Each field In GetType(GlobalEnvironment).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If GetType([Delegate]).IsAssignableFrom(field.FieldType) Then field.SetValue(environment, Nothing)
        Next
        environment.IsRequestingWebservice = False
        environment.LanguageChangedByUserDataDialog = False
        Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-GB")
        Return data
    End Function

    ''' <summary>A text of the library's My.Resources.</summary>
    Public Function Text(Name As String) As String
        Return New ResourceManager("SellaVia.SoftRegAuto.Resources", GetType(UserData).Assembly).GetString(Name)
    End Function

    Private ReadOnly UiWork As New Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread
    Private UiStartFailure As Exception

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (Name As IntPtr) As IntPtr

    ''' <summary>Makes sure that the forms find an X server: where the display that the test run was
    ''' given (by xvfb-run) does not answer, an Xvfb of the tests' own is started on a display that
    ''' it picks itself, and it ends with the test run's last connection.</summary>
    Private Sub EnsureDisplay()
        ' A connection that answers stays open: an X server resets when its last client leaves, and
        ' refuses the forms' connection while it does.
        If XOpenDisplay(IntPtr.Zero) <> IntPtr.Zero Then Return
        Dim server = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -nolisten tcp -terminate -screen 0 1280x1024x24") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim errors As New Text.StringBuilder
        AddHandler server.ErrorDataReceived, Sub(sender, e)
                                                 SyncLock errors
                                                     errors.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        server.BeginErrorReadLine()
        Dim failed = $"DISPLAY {Environment.GetEnvironmentVariable("DISPLAY")} does not answer and Xvfb did not start: "
        Dim number = server.StandardOutput.ReadLine()
        If Not String.IsNullOrEmpty(number) Then
            Environment.SetEnvironmentVariable("DISPLAY", ":" & number.Trim())
            Environment.SetEnvironmentVariable("XAUTHORITY", Nothing)
            ' The connection stays open, so that the server lives until the test run ends.
            Dim watch = Stopwatch.StartNew()
            Do
                If XOpenDisplay(IntPtr.Zero) <> IntPtr.Zero Then Return
                Thread.Sleep(100)
            Loop While watch.Elapsed.TotalSeconds < 20
        End If
        server.WaitForExit(5000)
        SyncLock errors
            Throw New InvalidOperationException(failed & errors.ToString())
        End SyncLock
    End Sub

    ''' <summary>Runs a test on the one STA thread of the forms, as on the program's message loop
    ''' thread (Mono's forms synchronisation context belongs to the first thread that uses it), and
    ''' passes its failure on.</summary>
    Public Sub OnUiThread(Test As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      Try
                                          EnsureDisplay()
                                          SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                      Catch ex As Exception
                                          UiStartFailure = ex
                                      End Try
                                      For Each work In UiWork.GetConsumingEnumerable()
                                          work()
                                      Next
                                  End Sub) With {.IsBackground = True}
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            UiWork.Add(Sub()
                           Try
                               If UiStartFailure IsNot Nothing Then Throw New InvalidOperationException($"the forms could not start on DISPLAY {Environment.GetEnvironmentVariable("DISPLAY")}", UiStartFailure)
                               Test()
                           Catch ex As Exception
                               failure = ex
                           Finally
                               done.Set()
                           End Try
                       End Sub)
            If Not done.Wait(TimeSpan.FromMinutes(1)) Then Throw New TimeoutException("UI test did not end")
        End Using
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Finds a control of a form by its name.</summary>
    Public Function Find(Of T As Control)(Parent As Control, Name As String) As T
        Return CType(Parent.Controls.Find(Name, True).Single(), T)
    End Function

End Module

''' <summary>
''' Answers the dialogs that the library opens on the UI thread while a test runs there: it records
''' the text of each message box and closes it, hands the forms it is told of to their handler, and
''' closes any other form that is not left to the test.
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    Private ReadOnly _timer As New System.Windows.Forms.Timer With {.Interval = 100}
    Private ReadOnly _handlers As New Dictionary(Of Type, Action(Of Form))
    Private ReadOnly _seen As New HashSet(Of Form)
    Private ReadOnly _answering As New HashSet(Of Form)
    Private ReadOnly _left As New HashSet(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Opened As New List(Of Type)

    Public Sub New()
        AddHandler _timer.Tick, AddressOf Answer
        _timer.Start()
    End Sub

    Public Sub Leave(Form As Form)
        _left.Add(Form)
    End Sub

    Public Sub Handle(Of T As Form)(Handler As Action(Of T))
        _handlers(GetType(T)) = Sub(f) Handler(CType(f, T))
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            If _left.Contains(form) OrElse Not form.TopLevel OrElse Not form.Visible OrElse _answering.Contains(form) Then Continue For
            If _seen.Add(form) Then
                Opened.Add(form.GetType())
                Dim messageText = form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                If messageText IsNot Nothing Then Messages.Add(CStr(messageText.GetValue(form)))
            End If
            ' Answered again on each tick while it stays open, since a close can come too early.
            _answering.Add(form)
            Try
                If _handlers.ContainsKey(form.GetType()) Then
                    _handlers(form.GetType())(form)
                Else
                    form.Close()
                End If
            Finally
                _answering.Remove(form)
            End Try
        Next
    End Sub

    ''' <summary>Runs the message loop until the condition holds or the time is up.</summary>
    Public Function WaitUntil(Condition As Func(Of Boolean), Optional Seconds As Integer = 20) As Boolean
        Dim watch = Stopwatch.StartNew()
        While Not Condition() AndAlso watch.Elapsed.TotalSeconds < Seconds
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

End Class

''' <summary>
''' Starts the registration web service stand-in with its script for the tests that need it and
''' ends it afterwards.
''' </summary>
<CollectionDefinition("web service")>
Public Class WebServiceCollection
    Implements ICollectionFixture(Of WebServiceFixture)
End Class

Public Class WebServiceFixture
    Implements IDisposable

    Private ReadOnly _server As Process

    Public Sub New()
        Dim root = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(root.FullName, "GARSARIX.slnx"))
            root = root.Parent
        End While
        _server = Process.Start(New ProcessStartInfo("bash", $"""{Path.Combine(root.FullName, "stubs", "SoftRegWebService", "serve")}"" ""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SoftRegWebService.exe")}""") With {.UseShellExecute = False})
        Dim watch = Stopwatch.StartNew()
        Do
            Try
                Using client As New TcpClient("127.0.0.1", 8888)
                    Exit Do
                End Using
            Catch ex As SocketException
                If watch.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException("the web service stand-in did not start")
                Thread.Sleep(200)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
    End Sub

End Class
