' Holds a user's registration, address and admin data as a serializable record, almost entirely
' through plain get/set properties over private fields. The Category and Description attributes
' group and label the properties when an instance is shown in a property grid. Only two members do
' more than store a value: Marketing normalises its input, and PlusKeyID is excluded from
' serialization. Dates, codes and IDs are kept as unvalidated strings, so any format rules belong
' to the code that fills them.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design

''' <summary>
''' Every field without NonSerialized is written by binary serialization, including the implicit
''' backing field of the Agent auto-property.
''' </summary>
<Serializable>
Public Class UserData

    ''' <summary>
    ''' Marketing starts at 1, which the Marketing description defines as "yes"; every string field
    ''' starts as Nothing.
    ''' </summary>
    Public Sub New()
        _marketing = 1
    End Sub

    Private _guid As String
    Private _language As String
    Private _email As String
    Private _country As String
    Private _company As String
    Private _firstname As String
    Private _lastname As String
    Private _postcode As String
    Private _town As String
    Private _street As String
    Private _Phone As String
    Private _marketing As Integer
    Private _gender As String
    Private _remark As String
    ''' <summary>
    ''' Both timestamps are stored as strings, so no date format or ordering between them is
    ''' enforced here.
    ''' </summary>
    Private _dateCreated As String
    Private _dateLastModified As String
    Private _requestCode As String
    Private _os As String
    Private _useWebservice As Boolean
    ''' <summary>
    ''' Excluded from serialization, so after deserialization this list is Nothing; the constructor
    ''' does not create it either, so readers of PlusKeyID must handle Nothing.
    ''' </summary>
    <NonSerialized> Private _PlusKeyID As List(Of String)
    Private _NewDataPolicyAcknowledged As Boolean
    Private _UserHasChangedMarketingFlag As Boolean
    Private _ChangedMarketingInfoWasSubmitted As Boolean

#Region "public-Properties"


    ''' <summary>
    ''' No explicit backing field; the value is still serialized with the other fields.
    ''' </summary>
    <Category("Admin")>
    <Description("Versionsnummer (Assembly) der Library SellaVia.SoftRegAuto")>
    Public Property Agent As String

    ''' <summary>
    ''' Timestamp - Zeitpunkt an dem die UserData.dat erzeugt wurde
    ''' </summary>
    <Category("Admin")>
    <Description("Timestamp - Zeitpunkt an dem die UserData.dat erzeugt wurde")>
    Public Property DateCreated() As String
        Get
            Return _dateCreated
        End Get
        Set(value As String)
            _dateCreated = value
        End Set
    End Property

    ''' <summary>
    ''' Timestamp - Zeitpunkt an dem die UserData.dat zuletzt serialisiert wurde
    ''' </summary>
    <Category("Admin")>
    <Description("Timestamp - wird bei jedem Serialisieren der Daten neu gesetzt.")>
    Public Property DateLastModified() As String
        Get
            Return _dateLastModified
        End Get
        Set(value As String)
            _dateLastModified = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; no check of program ID or check character happens in this class.
    ''' </summary>
    <Category("Registration")>
    <Description("Produktschlüssel - Seriennummer der Festplatte mit Program-ID und Prüfzeichen")>
    Public Property RequestCode() As String
        Get
            Return _requestCode
        End Get
        Set(value As String)
            _requestCode = value
        End Set
    End Property
    ''' <summary>
    ''' Only stores the identifier; nothing here generates it or checks that it is a valid GUID.
    ''' </summary>
    <Category("Registration")>
    <Description("GUID als User-ID")>
    Public Property GUID() As String
        Get
            Return _guid
        End Get
        Set(value As String)
            _guid = value
        End Set
    End Property

    <Category("Registration")>
    <Description(" Sprache [CurrentUICulture.TwoLetterISOLanguageName.ToLower] für die Bestätigungs e-mail des Webservice")>
    Public Property Language() As String
        Get
            Return _language
        End Get
        Set(value As String)
            _language = value
        End Set
    End Property

    <Category("Admin")>
    <Description("Betriebssystem inkl. ServicePack des Kunden")>
    Public Property Os() As String
        Get
            Return _os
        End Get
        Set(value As String)
            _os = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Email Adresse des Anwenders")>
    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(value As String)
            _email = value
        End Set
    End Property

    <Category("Registration")>
    <Description("Land des Anwenders im 2 LetterCode ISO3166")>
    Public Property Country() As String
        Get
            Return _country
        End Get
        Set(value As String)
            _country = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Firma des Anwenders")>
    Public Property Company() As String
        Get
            Return _company
        End Get
        Set(value As String)
            _company = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Vorname des Anwenders")>
    Public Property Firstname() As String
        Get
            Return _firstname
        End Get
        Set(value As String)
            _firstname = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Nachname des Anwenders")>
    Public Property Lastname() As String
        Get
            Return _lastname
        End Get
        Set(value As String)
            _lastname = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Postleitzahl bzw. Zustellbezirk etc. der Postanschrift des Anwenders")>
    Public Property Postcode() As String
        Get
            Return _postcode
        End Get
        Set(value As String)
            _postcode = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Stadt bzw. Ort der Postanschrift des Anwenders")>
    Public Property Town() As String
        Get
            Return _town
        End Get
        Set(value As String)
            _town = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Strasse mit Nr. der Postanschrift des Anwenders")>
    Public Property Street() As String
        Get
            Return _street
        End Get
        Set(value As String)
            _street = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Telefon-nr. des Anwenders")>
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            _Phone = value
        End Set
    End Property

    <Category("Adresse")>
    <Description(" Marketing (Zustimmung für weitere Informationen wie mailings etc.  1 für Ja)")>
    Public Property Marketing() As Integer
        Get
            Return _marketing
        End Get
        Set(value As Integer)
            ' Negative input is stored as its absolute value, e.g. -1 becomes 1; Integer.MinValue
            ' has no positive counterpart, so Math.Abs throws OverflowException for it.
            _marketing = Math.Abs(value)
        End Set
    End Property

    <Category("Adresse")>
    <Description("Anrede des Kunden")>
    Public Property Gender() As String
        Get
            Return _gender
        End Get
        Set(value As String)
            _gender = value
        End Set
    End Property

    <Category("Adresse")>
    <Description("Bemerkungen (zur Zeit nicht genutzt)")>
    Public Property Remark() As String
        Get
            Return _remark
        End Get
        Set(value As String)
            _remark = value
        End Set
    End Property

    <Category("Admin")>
    <Description("Automatische Regstrierung erlaubt)")>
    Public Property UseWebservice As Boolean
        Get
            Return _useWebservice
        End Get
        Set(value As Boolean)
            _useWebservice = value
        End Set
    End Property

    ''' <summary>
    ''' The Editor attribute lets a property grid edit the list with the standard CollectionEditor.
    ''' </summary>
    <Category("Registration")>
    <Description("Liste der ProgIDs, welche einen PlusKey erhalten haben)")>
    <Editor(GetType(CollectionEditor), GetType(UITypeEditor))>
    Public Property PlusKeyID() As List(Of String)
        Get
            Return _PlusKeyID
        End Get
        Set(value As List(Of String))
            ' Stores the caller's list reference itself, so later changes to that list show
            ' through this property.
            _PlusKeyID = value
        End Set
    End Property


#End Region

End Class
