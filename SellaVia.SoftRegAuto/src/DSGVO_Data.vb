Imports System.Xml.Serialization

''' <summary>
''' The consent flags are independent: nothing here ties marketing or information consent to
''' registration consent. All flags start as False.
''' </summary>
<Serializable>
Public Class DSGVO_Data
    ''' <summary>
    ''' Nothing in this class sets this flag from the consent values, so a caller must set it when
    ''' the form is accepted.
    ''' </summary>
    Private _IsDSGVOFormClosedViaAcceptedButton As Boolean
    ''' <summary>
    ''' This flag and TimeStampLastSendingToDalnono are not linked: setting one leaves the other as
    ''' it was, so True can appear beside DateTime.MinValue.
    ''' </summary>
    Private _HasBeenSentToDalnono As Boolean
    ''' <summary>
    ''' NonSerialized affects only formatter-based serialization, where the three timestamps come
    ''' back as DateTime.MinValue. XmlSerializer ignores the attribute and still writes them through
    ''' the public properties.
    ''' </summary>
    <NonSerialized>
    Private _TimeStampLastModified As DateTime
    <NonSerialized>
    Private _TimestampDataCreated As DateTime

    <NonSerialized>
    Private _TimeStampLastSendingToDalnono As DateTime
    Private _IsConsentRegistration As Boolean
    Private _IsConsentInformation As Boolean
    Private _IsConsentMarketing As Boolean
    ''' <summary>
    ''' The setters accept any DateTime without checks, including MinValue or a value earlier than
    ''' the creation time, and keep its Kind as given.
    ''' </summary>
    Public Property TimestampDataCreated As DateTime
        Get
            Return _TimestampDataCreated
        End Get
        Set(value As DateTime)
            _TimestampDataCreated = value
        End Set
    End Property
    ''' <summary>
    ''' No other setter updates this timestamp, so a caller that changes a flag must also set it, or
    ''' it keeps its earlier value.
    ''' </summary>
    Public Property TimeStampLastModified As DateTime
        Get
            Return _TimeStampLastModified
        End Get
        Set(value As DateTime)
            _TimeStampLastModified = value
        End Set
    End Property
    Public Property TimeStampLastSendingToDalnono As DateTime
        Get
            Return _TimeStampLastSendingToDalnono
        End Get
        Set(value As DateTime)
            _TimeStampLastSendingToDalnono = value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer writes each public read-write property as an element named after the property,
    ''' so renaming one changes the stored format and older files read back as False.
    ''' </summary>
    Public Property IsConsentMarketing As Boolean
        Get
            Return _IsConsentMarketing
        End Get
        Set(value As Boolean)
            _IsConsentMarketing = value
        End Set
    End Property
    Public Property IsConsentInformation As Boolean
        Get
            Return _IsConsentInformation
        End Get
        Set(value As Boolean)
            _IsConsentInformation = value
        End Set
    End Property
    Public Property IsConsentRegistration As Boolean
        Get
            Return _IsConsentRegistration
        End Get
        Set(value As Boolean)
            _IsConsentRegistration = value
        End Set
    End Property

    Public Property IsDSGVOFormClosedViaAcceptedButton As Boolean
        Get
            Return _IsDSGVOFormClosedViaAcceptedButton
        End Get
        Set(value As Boolean)
            _IsDSGVOFormClosedViaAcceptedButton = value
        End Set
    End Property

    Public Property HasBeenSentToDalnono As Boolean
        Get
            Return _HasBeenSentToDalnono
        End Get
        Set(value As Boolean)
            _HasBeenSentToDalnono = value
        End Set
    End Property
End Class
