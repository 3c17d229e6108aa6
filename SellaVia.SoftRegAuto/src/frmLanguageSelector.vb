' Shows a language chooser whose buttons are switched on only for the culture names passed in at
' construction. A click reads the culture name from the button's Tag and reapplies the form's
' localized resources to the form and to every nested control. It then sets the thread's
' formatting and UI cultures, keeps the form's size and position, and notifies the shared
' GlobalEnvironment instance. The form closes after every click.
Imports System.ComponentModel
Imports System.Globalization

Public Class frmLanguageSelector

    Private _CurrentPosition As Point = New Point()
    Private _CountryList As List(Of String) = New List(Of String)
    Private WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance()

    Public Sub New(ByVal ExistingSatelliteAssembyDirektories As List(Of String))

        InitializeComponent()

        ' The list is kept by reference and read once, by EnableLanguages right below.
        _CountryList = ExistingSatelliteAssembyDirektories

        EnableLanguages()

    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive, so "de-de" would not enable btnDe and "es" and "ru"
    ''' must appear as those neutral names; buttons are only ever switched on here.
    ''' </summary>
    Private Sub EnableLanguages()

        If _CountryList.Contains("de-DE") Then btnDe.Enabled = True
        If _CountryList.Contains("en-GB") Then btnGb.Enabled = True
        If _CountryList.Contains("pl-PL") Then btnPl.Enabled = True
        If _CountryList.Contains("cs-CZ") Then btnCs.Enabled = True
        If _CountryList.Contains("it-IT") Then btnIT.Enabled = True
        If _CountryList.Contains("nl-NL") Then btnNL.Enabled = True
        If _CountryList.Contains("fr-FR") Then btnFR.Enabled = True
        If _CountryList.Contains("zh-CHS") Then btnCHS.Enabled = True
        If _CountryList.Contains("nb-NO") Then btnNO.Enabled = True
        If _CountryList.Contains("en-US") Then btnUs.Enabled = True
        If _CountryList.Contains("es") Then btnEs.Enabled = True
        If _CountryList.Contains("ru") Then btnRu.Enabled = True

    End Sub

    Private Sub LanguageButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDe.Click, btnGb.Click, btnPl.Click, btnCs.Click, btnIT.Click, btnNL.Click, btnFR.Click, btnCHS.Click, btnNO.Click, btnUs.Click, btnEs.Click, btnRu.Click

        ' A button without a Tag changes no culture, but the form still closes.
        If sender.tag IsNot Nothing Then
            Call Setlanguage(CStr(sender.tag))
        End If
        Call Close()

    End Sub

    Private Sub Setlanguage(ByVal Culture As String)

        ' Applying the "$this" resources can reset the form's Size and Location, so both are saved
        ' here and restored after.
        Dim _LocationSafePosition As Point = Me.Location	' Save the current location of the form before changing the language
        Dim FormOriginalSize As Size = Me.Size

        Try

            Dim ViewerResources As System.ComponentModel.ComponentResourceManager
            Dim _Culture As CultureInfo = New CultureInfo(Culture)
            ' Resources are looked up by this form's type; if anything in this block throws, the
            ' thread culture is still set below.
            ViewerResources = New System.ComponentModel.ComponentResourceManager(Me.GetType)

            ViewerResources.ApplyResources(Me, "$this", _Culture)
            ApplyRessourcesAllControls(Me, ViewerResources, _Culture)

        Catch ex As Exception

        End Try

        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(Culture)
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(Culture)

        Me.Size = FormOriginalSize
        Me.Location = _LocationSafePosition		' Restore the original location of the form after language changing

        ' Language changed event
        Call _GlobalEnvironment.OnLanguageChanged_(New EventArgs_String(Culture))
        _GlobalEnvironment.LanguageSelctedByUserDataDialog = True
        _GlobalEnvironment.LanguageSelctedByUserDataDialog = Culture

    End Sub

    Private Sub ApplyRessourcesAllControls(ByVal control As Control, ByVal resManager As ComponentResourceManager, ByVal cInfo As CultureInfo)

        ' Children are handled before their own container, and each control's resources are keyed
        ' by its Name, as in "btnDe.Text".
        For Each ctrl As Control In control.Controls
            If ctrl.Controls.Count > 0 Then
                Call ApplyRessourcesAllControls(ctrl, resManager, cInfo)
            End If

            Call resManager.ApplyResources(ctrl, ctrl.Name, cInfo)
        Next

    End Sub

End Class
