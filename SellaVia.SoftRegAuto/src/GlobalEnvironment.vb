''' <summary>
''' Holds application-wide state shared between forms: a lazily created single instance reachable
''' through GetInstance, the product name and version from the Windows Forms Application object,
''' user and language flags, and events. Forms subscribe to the events, and other code fires them
''' through the public wrapper methods, because RaiseEvent works only inside the declaring class.
''' EventArgs_Boolean carries a changeable flag for two of those events.
''' </summary>
Public Class GlobalEnvironment
    Public Sub New()

        _ProgramName = String.Format("{0} {1}", Application.ProductName, Application.ProductVersion)

    End Sub
    Property ExitCode As Integer

    Public Event OnUserDataChanged(ByVal Sender As Object, ByVal e As EventArgs)

    Public Event OnUserInfoSubmittedViaEmail(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event OnTriggerOnlineRequest(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event OnLanguageChanged(e As EventArgs_String)
    Public Event OnChanged_EnableBtnRequestOnline(e As EventArgs_Boolean)
    Public Event OnChanged_StatusRequestInitiatedByChangedUserData(e As EventArgs_Boolean)

    Private Shared locInstance As SoftRegAuto.GlobalEnvironment
    ''' <summary>
    ''' Unnamed mutex guarding the creation of locInstance, so concurrent first calls to GetInstance
    ''' within this process create one instance.
    ''' </summary>
    Private Shared locMutex As New System.Threading.Mutex
    ''' <summary>
    ''' Shared and writable; DalnonoRegInfo writes it into the header comments of new files.
    ''' </summary>
    Public Shared emailDalnonoSoftwareRegistration As String = "software-registration@vendor.example"


    Public Shared Function GetInstance() As SoftRegAuto.GlobalEnvironment

        ' Releasing in Finally keeps the mutex from staying owned if construction throws.
        locMutex.WaitOne()
        Try

            If locInstance Is Nothing Then
                locInstance = New SoftRegAuto.GlobalEnvironment
            End If

        Finally
            locMutex.ReleaseMutex()
        End Try

        ' Read outside the lock; once set, locInstance is not replaced anywhere in this class.
        Return locInstance
    End Function


    Property IsRequestingWebservice As Boolean

    ''' <summary>
    ''' Language selected by the user in frmUserData
    ''' Note: the language of the program is only changed when user clicks OK in frmUserData
    ''' </summary>
    Property LanguageSelctedByUserDataDialog As String = "en-GB"


    Property LanguageChangedByUserDataDialog As Boolean
    Property UserWantOfflineRequest As Boolean


    Public ReadOnly Property ProgramName As String

    Property InitialFrmUserData As Boolean
    Property ListTagsUserData As List(Of ControlTagInfo) = New List(Of ControlTagInfo)()
    Property ListTagsFrmRegistration As List(Of ControlTagInfo) = New List(Of ControlTagInfo)()
    Property InitialfrmRegistration As Boolean

    Property ListTagsFrmDSGVO As List(Of ControlTagInfo) = New List(Of ControlTagInfo)()
    Property InitialfrmDSGVO_Data As Boolean

    Property Agent As String = String.Empty


#Region "Methods"

    Public Sub OnUserDataChanged_()
        RaiseEvent OnUserDataChanged(Me, EventArgs.Empty)
    End Sub
    Public Sub OnUserInfoSubmittedViaEmail_()
        RaiseEvent OnUserInfoSubmittedViaEmail(Me, EventArgs.Empty)
    End Sub
    Public Sub OnTriggerOnlineRequest_()
        RaiseEvent OnTriggerOnlineRequest(Me, EventArgs.Empty)

    End Sub
    Public Sub OnLanguageChanged_(e As EventArgs_String)
        RaiseEvent OnLanguageChanged(e)
    End Sub
    ''' <summary>
    ''' Handlers receive the caller's EventArgs_Boolean object itself, so a value a handler sets is
    ''' visible to the caller after this returns.
    ''' </summary>
    Public Sub OnChangedEnableBtnRequestOnline(e As EventArgs_Boolean)
        RaiseEvent OnChanged_EnableBtnRequestOnline(e)
    End Sub
    Public Sub OnChangedStatusRequestInitiatedByChangedUserData(e As EventArgs_Boolean)
        RaiseEvent OnChanged_StatusRequestInitiatedByChangedUserData(e)

    End Sub


#End Region

End Class
''' <summary>
''' Wraps one Boolean in EventArgs; the setter lets handlers change the value after construction.
''' </summary>
Public Class EventArgs_Boolean
    Inherits EventArgs
    Sub New(ByVal Bool As Boolean)
        _Bool = Bool

    End Sub

    Private _Bool As Boolean
    Property BooleanValue As Boolean
        Get
            Return _Bool
        End Get
        Set(ByVal value As Boolean)
            _Bool = value
        End Set
    End Property
End Class
