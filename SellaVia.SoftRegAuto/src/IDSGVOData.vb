''' <summary>
''' Declares consent flags, a flag for closing via the accept button, first-read and last-modified
''' timestamps, and a sent flag.
''' </summary>
Public Interface IDSGVOData
    Property IsConsentInformation As Boolean
    Property IsConsentMarketing As Boolean
    Property IsConsentRegistration As Boolean
    Property IsDSGVOFormClosedViaAcceptedButton As Boolean
    Property TimestampFirstRead As DateTime
    Property TimeStampLastModified As DateTime
    Property WasSendToDalnono As Boolean

End Interface
