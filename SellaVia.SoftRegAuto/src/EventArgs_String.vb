''' <summary>
''' Event argument carrying one string, set through the constructor and readable or replaceable
''' through String_Value.
''' </summary>
Public Class EventArgs_String : Inherits EventArgs

    Private _String_Value As String

    Sub New(String_ As String)
        _String_Value = String_
    End Sub

    Public Property String_Value() As String
        Get
            Return _String_Value
        End Get
        Set(ByVal value As String)
            _String_Value = value
        End Set
    End Property

End Class
