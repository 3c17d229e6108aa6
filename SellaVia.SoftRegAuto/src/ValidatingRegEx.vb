Imports System.Text.RegularExpressions

''' <summary>
''' Strict checks of the key layouts and the e-mail address that this library handles. The whole
''' text must match; Nothing never does.
''' </summary>
Public Class ValidatingRegEx

    ''' <summary>
    ''' Request key: two groups of four hex digits for the machine, the three hex digits of the
    ''' program id at positions 10 to 12 and a check character, e.g. "1A2B-3C4D-E2A7".
    ''' </summary>
    Public Shared Function TestRequestKey(RequestKey As String) As Boolean
        Return IsMatch(RequestKey, "^[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{3}[0-9A-Z]\z", RegexOptions.None)
    End Function

    ''' <summary>
    ''' Answer key: the request checksum and the expiry day count as seven hex digits, split after
    ''' the fourth by "-", and a check character, e.g. "3B14-E20K". Case is ignored; callers
    ''' upper-case it.
    ''' </summary>
    Public Shared Function TestAnswerKey(AnswerKey As String) As Boolean
        Return IsMatch(AnswerKey, "^[0-9A-F]{4}-[0-9A-F]{3}[0-9A-Z]\z", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' User id: a GUID in upper case with hyphens, 36 characters, as Generate_GUID makes it.
    ''' </summary>
    Public Shared Function TestGUID(GUID As String) As Boolean
        Return IsMatch(GUID, "^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}\z", RegexOptions.None)
    End Function

    ''' <summary>
    ''' E-mail address: a local part, "@" and a domain of dot-separated labels ending in a top-level
    ''' domain of at least two letters, without spaces.
    ''' </summary>
    Public Shared Function TestEmail(Email As String) As Boolean
        Return IsMatch(Email, "^[A-Za-z0-9!#$%&'*+/=?^_`{|}~-]+(\.[A-Za-z0-9!#$%&'*+/=?^_`{|}~-]+)*@([A-Za-z0-9]([A-Za-z0-9-]*[A-Za-z0-9])?\.)+[A-Za-z]{2,}\z", RegexOptions.None)
    End Function

    Private Shared Function IsMatch(Text As String, Pattern As String, Options As RegexOptions) As Boolean
        Return Text IsNot Nothing AndAlso Regex.IsMatch(Text, Pattern, Options Or RegexOptions.CultureInvariant)
    End Function

End Class
