' Builds the form-encoded body for a registration request from a UserData object and the agent
' value of the GlobalEnvironment instance.
Imports SellaVia.SoftRegAuto.GlobalEnvironment

Public Class BuildWebRequest
    Private ReadOnly _requestData As String

    Private _UserData As UserData
    Private WithEvents _GlobalEnvironment As GlobalEnvironment

    Public Sub New(ByVal UserData As Object)
        _GlobalEnvironment = GetInstance()

        ' CType throws InvalidCastException when the argument is not a UserData, so the
        ' constructor fails before any request text exists.
        _UserData = CType(UserData, UserData)
        ' The field order is fixed. Nothing values format as empty text, and every value is
        ' URL-encoded, so that "&", "+" or "=" in it stay part of its field.
        Dim values() As Object = {
                _GlobalEnvironment.Agent, _UserData.GUID, _UserData.RequestCode, _UserData.Email, _UserData.Company,
                _UserData.Gender, _UserData.Firstname, _UserData.Lastname, _UserData.Street, _UserData.Postcode,
                _UserData.Town, _UserData.Country, _UserData.Phone, _UserData.Marketing, _UserData.Os,
                _UserData.Language}
        _requestData = _
            String.Format(
                "agent={0}&guid={1}&request={2}&email={3}&company={4}&gender={5}&firstname={6}&lastname={7}&street={8}&postcode={9}&town={10}&country={11}&telephone={12}&marketing={13}&os={14}&language={15}",
                values.Select(Function(value) CObj(Net.WebUtility.UrlEncode(Convert.ToString(value)))).ToArray())
    End Sub

    Public ReadOnly Property RequestData() As String
        Get
            ' Trim only affects leading or trailing whitespace, which the encoded fields do not
            ' produce.
            Return _requestData.Trim()
        End Get
    End Property
End Class
