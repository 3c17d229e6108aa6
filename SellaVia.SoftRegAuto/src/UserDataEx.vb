''' <summary>
''' Category and Description control how a PropertyGrid groups and explains each setting. With
''' BinaryFormatter, the private field names below are part of the stored form, so renaming them
''' affects reading stored settings.
''' </summary>
<Serializable()>
Public Class UserDataEx

  <ComponentModel.Category("Time threshold"), ComponentModel.Description("Ist die Warnschwelle vor dem Ablauf der Registrierung Benutzer definiert?")>
  Public Property IsLimitUserDefined() As Boolean
    Set(value As Boolean)
      _IsLimitUserDefined = value
    End Set
    Get
      Return _IsLimitUserDefined
    End Get
  End Property

  ''' <summary>
  ''' Any Integer is accepted, including zero or negatives. No range is enforced here. The default
  ''' is 30 days.
  ''' </summary>
  <ComponentModel.Category("Time threshold"), ComponentModel.Description("Warnschwelle vom Benutzer definiertes Limit in Tagen vor dem Ablauf der Registrierung")>
  Public Property LimitDaysUserDefined() As Integer
    Set(value As Integer)
      _LimitDaysUserDefined = value
    End Set
    Get
      Return _LimitDaysUserDefined
    End Get
  End Property

  <ComponentModel.Category("Time threshold"), ComponentModel.Description("Den Benutzer vor einer erneuten Registrierungsanforderung fragen")>
  Public Property PromtUserBeforeCheck() As Boolean
    Set(value As Boolean)
      _PromtUserBeforeCheck = value
    End Set
    Get
      Return _PromtUserBeforeCheck
    End Get
  End Property

  <ComponentModel.Category("Data privacy"), ComponentModel.Description("Bestätigung der geänderten Datenschutz Erklärung is erfolgt")>
  Public Property NewDataPolicyAcknowledged() As Boolean
    Set(value As Boolean)
      _NewDataPolicyAcknowledged = value
    End Set
    Get
      Return _NewDataPolicyAcknowledged
    End Get
  End Property

  <ComponentModel.Category("Information change"), ComponentModel.Description("Der Benutzer hat die Marketing Information geändert.")>
  Public Property UserHasChangedMarketingFlag() As Boolean
    Set(value As Boolean)
      _UserHasChangedMarketingFlag = value
    End Set
    Get
      Return _UserHasChangedMarketingFlag
    End Get
  End Property

  <ComponentModel.Category("Information change"), ComponentModel.Description("Die Änderung der Marketing Information wurde an DALNONO versandt")>
  Public Property ChangedMarketingInfoWasSubmittedToDalnono() As Boolean
    Set(value As Boolean)
      If _ChangedMarketingInfoWasSubmittedToDalnono = value Then Exit Property
      _ChangedMarketingInfoWasSubmittedToDalnono = value
    End Set
    Get
      Return _ChangedMarketingInfoWasSubmittedToDalnono
    End Get
  End Property

  ''' <summary>
  ''' New instances start with all flags False.
  ''' </summary>
  Private _NewDataPolicyAcknowledged As Boolean
  Private _UserHasChangedMarketingFlag As Boolean
  Private _ChangedMarketingInfoWasSubmittedToDalnono As Boolean
  Private _IsLimitUserDefined As Boolean

  Private _LimitDaysUserDefined As Integer = 30

  Private _PromtUserBeforeCheck As Boolean

End Class
