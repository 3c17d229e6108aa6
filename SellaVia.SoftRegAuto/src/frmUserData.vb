' A dialog that collects a user's registration data (name, address, e-mail, salutation, country),
' lets the user switch the UI language while it is open, and saves the data as XML. The
' constructor copies the passed data objects into the controls and fills the country and
' salutation combos. OnLoad reads the DSGVO data and runs validation. OnShown either records every
' named control's position into a list shared through GlobalEnvironment or restores positions from
' it. Apply is the gate to OK: it needs a valid e-mail, and OK writes the controls back into
' UserData, serializes both data objects, notifies GlobalEnvironment and closes. Language buttons
' reapply localized resources, switch the thread cultures, rebuild the combos and put OK back
' behind Apply.
#Region "Imports"
Imports System
Imports System.ComponentModel
Imports SellaVia.SoftReg
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Threading
Imports System.Resources
Imports System.Windows.Forms

#End Region


Public Class frmUserData
#Region "Event Declarations"
    ''' <summary>
    ''' Raised by Setlanguage with the new culture name, after the form's resources and the thread
    ''' cultures have been switched.
    ''' </summary>
    Public Event OnLanguageChanged(ByVal e As EventArgs_String)
#End Region


#Region "Variables Declarations"
    ''' <summary>
    ''' Shared singleton that holds the layout list, the language flags set by this dialog and the
    ''' change notifications called from OK and Setlanguage.
    ''' </summary>
    Private WithEvents _GlobalEnvironment As GlobalEnvironment = GlobalEnvironment.GetInstance()

    Private _FormIsInitialized As Boolean
    ''' <summary>
    ''' DSGVO data taken from _HandelDSGVO; it is re-read in OnLoad, btnDSGVO_Click and
    ''' EvaluateErrorPrividerDSGVO, and its accepted flag decides whether Apply may be enabled.
    ''' </summary>
    Private _DataDSVGO As DSGVO_Data
    Private _HandelDSGVO As HandleDSGVO = HandleDSGVO.GetInstance()

    ''' <summary>
    ''' Offset of the cursor from the form's top-left corner, in screen pixels, captured on mouse
    ''' down and kept for the whole drag.
    ''' </summary>
    Private _CurrentPosition As Point = Nothing
    ''' <summary>
    ''' Button pressed at the last mouse down; OnMouseUp resets it to None, so movement only drags
    ''' the form while the left button is held.
    ''' </summary>
    Private _MouseButton As MouseButtons = MouseButtons.None


    ''' <summary>
    ''' The same list object as GlobalEnvironment.ListTagsUserData, not a copy: entries added here
    ''' land in the shared list, which is why OnShown in a later instance finds them. VB runs field
    ''' initializers in declaration order, so _GlobalEnvironment is already set when this line runs.
    ''' </summary>
    Private _list As List(Of SoftRegAuto.ControlTagInfo) = _GlobalEnvironment.ListTagsUserData
    ''' <summary>
    ''' Country table; Fill_CountryCombo replaces it and adds one combo item per row in table order,
    ''' so combo index i is row _iso(i). WroteDataToUserData relies on that match. It stays empty
    ''' when _UserData is Nothing.
    ''' </summary>
    Private _iso As List(Of SoftRegAuto.ISO3166) = New List(Of SoftRegAuto.ISO3166)
    ''' <summary>
    ''' Mirrors cboCountry.SelectedIndex through the SelectedIndexChanged handler and is used
    ''' directly as an index into _iso.
    ''' </summary>
    Private _CountryIndex As Integer

    Private _UserData As SoftRegAuto.UserData
    Private _UserDataEx As SoftRegAuto.UserDataEx

    Private _DialogIsInitalized As Boolean

    Private _log As Logging = Logging.GetInstance()
    ''' <summary>
    ''' Set to True by Apply once the e-mail passes validation; nothing in this class resets it to
    ''' False.
    ''' </summary>
    Private _EmailProvided As Boolean

    ''' <summary>
    ''' Culture names of the available satellite assembly folders; the constructor replaces the
    ''' initial list with the passed one, and EnableLanguages tests it for exact names.
    ''' </summary>
    Private _CountryList As New List(Of String)
    ''' <summary>
    ''' True unless UserData.Marketing is No, so any other enum value also counts as True.
    ''' </summary>
    Private _StatusInformationCheckBox As Boolean


#End Region


#Region "Construktor"
    ''' <summary>
    ''' UserData_ must not be Nothing, because Marketing is read before any null check, although the
    ''' fill methods guard against Nothing. _CountryList must be assigned before EnableLanguages
    ''' reads it. Both combos are filled only after the text boxes.
    ''' </summary>
    Public Sub New(ByVal UserData_ As SoftRegAuto.UserData, ByVal UserDataEx_ As SoftRegAuto.UserDataEx, ByVal ExistingSatelliteAssembyDirektories As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()


        UserData = UserData_
        UserDataEx = UserDataEx_

        _StatusInformationCheckBox = If(UserData.Marketing = EnumAllowMarketing.No, False, True)

        _CountryList = ExistingSatelliteAssembyDirektories

        ' Only switches buttons on; a button whose culture folder is absent keeps its designer
        ' Enabled state.
        EnableLanguages()

        Fill_InputFieldsFromDataObject()
        Fill_CountryCombo()
        Fill_SalutationCombo()

        _FormIsInitialized = True

    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' Copies only non-Nothing strings, so a field that is Nothing leaves the control's designer
    ''' text in place. With no _UserData at all, nothing is copied, but _DialogIsInitalized is still
    ''' set.
    ''' </summary>
    Private Sub Fill_InputFieldsFromDataObject()
        If _UserData IsNot Nothing Then
            With _UserData
                If (.GUID IsNot Nothing) Then
                    lblVal_UserID.Text = .GUID
                End If
                If (.Company IsNot Nothing) Then
                    txtval_Company.Text = .Company
                End If
                If (.Email IsNot Nothing) Then
                    txtval_Email.Text = .Email
                End If
                If (.Firstname IsNot Nothing) Then
                    txtval_FirstName.Text = .Firstname
                End If
                If (.Lastname IsNot Nothing) Then
                    txtval_LastName.Text = .Lastname
                End If
                If (.Phone IsNot Nothing) Then
                    txtval_Phone.Text = .Phone
                End If
                If (.Postcode IsNot Nothing) Then
                    txtval_Postcode.Text = .Postcode
                End If
                If (.Street IsNot Nothing) Then
                    txtval_Street.Text = .Street
                End If
                If (.Town IsNot Nothing) Then
                    txtval_Town.Text = .Town
                End If

                ' The check box always follows UseWebservice, because a Boolean has no Nothing
                ' case to skip.
                chkAutomatedRegistrationAllowed.Checked = .UseWebservice
            End With
        End If

        _DialogIsInitalized = True

    End Sub

    ''' <summary>
    ''' Items are appended in a fixed order: 0 blank, 1 male, 2 female. WroteDataToUserData maps the
    ''' indexes back the same way. Callers that refill must clear first, as
    ''' ChangeCountryDependingOnLanguage does, or the terms are duplicated. The terms are read from
    ''' My.Resources, which follows the current UI culture, so a refill after a language switch
    ''' gives translated terms. A Gender other than the three listed values leaves the combo without
    ''' a selection.
    ''' </summary>
    Private Sub Fill_SalutationCombo()

        With cboSalutaion
            With .Items
                .Add("")
                .Add(My.Resources.Term_Salutaion_male)
                .Add(My.Resources.Term_Salutaion_female)

            End With

            If _UserData Is Nothing Then
                ' Initialer Start ohne UserData
                .SelectedIndex = 2 'Item Female
            Else
                Select Case _UserData.Gender
                    Case "male"
                        .SelectedIndex = 1
                    Case "female"
                        .SelectedIndex = 2
                    Case "none"
                        .SelectedIndex = 0
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds country names from the column that matches the current UI culture: a name containing
    ''' "de-" gives German, otherwise "fr-" gives French, otherwise English. A neutral "de" without
    ''' a hyphen therefore gets English names. When _UserData.Country is empty, a code is guessed
    ''' from the UI culture, and the matching row is then selected with FindIndex. If the code is
    ''' not in the table, FindIndex returns -1 and nothing is selected. With _UserData Nothing, the
    ''' combo and _iso stay empty.
    ''' </summary>
    Private Sub Fill_CountryCombo()
        If _UserData IsNot Nothing Then
            _iso = New ISO3166Table().TableISO3166

            Dim deutsch As Boolean = System.Threading.Thread.CurrentThread.CurrentUICulture.Name.Contains("de-")
            Dim französisch As Boolean = System.Threading.Thread.CurrentThread.CurrentUICulture.Name.Contains("fr-")

            If deutsch = False Then
                If französisch = False Then
                    For Each country In _iso
                        cboCountry.Items.Add(country.Country_EN)
                    Next
                Else
                    If französisch = True Then
                        For Each country In _iso
                            cboCountry.Items.Add(country.Country_FR)
                        Next
                    End If
                End If
            Else
                If deutsch = True Then
                    For Each country In _iso
                        cboCountry.Items.Add(country.Country_DE)
                    Next
                End If
            End If

            ' The order of tests matters. "de-DE", "de-AT" and "de-CH" are checked individually,
            ' and "en-US" is checked before the general "en-", so en-US gives US while en-AU gives
            ' GB. An empty name, as with the invariant culture, also gives GB. A culture such as
            ' "de-LU" or "it-IT" matches none of these and falls to the Else branch.
            If String.IsNullOrEmpty(_UserData.Country) Then
                Dim LanguageAlter As String = System.Globalization.CultureInfo.CurrentUICulture.Name

                _log.WriteLogEntry(String.Format("Determining the language of the current user setting of OS = {0}", LanguageAlter), Logging.LogEntryType.Info_, "")

                If LanguageAlter.Contains("de-DE") Then
                    _UserData.Country = "DE"

                ElseIf LanguageAlter.Contains("de-AT") Then
                    _UserData.Country = "AT"

                ElseIf LanguageAlter.Contains("de-CH") Then
                    _UserData.Country = "CH"

                ElseIf LanguageAlter.Contains("pl-") Then
                    _UserData.Country = "PL"

                ElseIf LanguageAlter.Contains("cs-") Then
                    _UserData.Country = "CZ"

                ElseIf LanguageAlter.Contains("en-US") Then
                    _UserData.Country = "US"

                ElseIf LanguageAlter.Contains("en-") Then
                    _UserData.Country = "GB"

                ElseIf LanguageAlter.Contains("sv-") Then
                    _UserData.Country = "SE"

                ElseIf LanguageAlter.Contains("nb-") Then
                    _UserData.Country = "NO"

                ElseIf LanguageAlter.Contains("es-") Then
                    _UserData.Country = "ES"

                ElseIf String.IsNullOrEmpty(LanguageAlter) Then
                    _UserData.Country = "GB"

                Else
                    ' Selects the first table row but leaves _UserData.Country empty. The
                    ' SelectedIndexChanged handler still sets _CountryIndex to 0, so a later save
                    ' writes that row's code.
                    cboCountry.SelectedIndex = 0

                    Return

                End If
            End If
            'Alternativ: Interpretiert Land aus der Spracheinstellung des Betriebssystems (Notlösung)


            'Here we use an predicate to find a given country
            cboCountry.SelectedIndex = _iso.FindIndex(AddressOf FindIndexByGivenCountry)

        End If

    End Sub

    ''' <summary>
    ''' Predicate for List.FindIndex: it compares each row's TwoLetterCode with _UserData.Country,
    ''' so callers set Country before searching.
    ''' </summary>
    Private Function FindIndexByGivenCountry(ByVal Country As SoftRegAuto.ISO3166) As Boolean
        If Country.TwoLetterCode = _UserData.Country Then
            Return True
        Else
            Return False
        End If
    End Function


#End Region


#Region "Properties"
    Public ReadOnly Property EmailProvided() As Boolean
        Get
            Return _EmailProvided
        End Get
    End Property

    Public Property UserData() As SoftRegAuto.UserData
        Get
            Return _UserData
        End Get
        Set(ByVal value As SoftRegAuto.UserData)
            _UserData = value

        End Set
    End Property

    ''' <summary>
    ''' Runs after OnLoad. On the first show, when the flag is unset and the shared list is empty,
    ''' it records each named control's Location and Size. Otherwise it restores them from the list.
    ''' Restoring undoes layout changes that resource reapplication and validation make later.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)

        ' Both conditions must hold to record; if the flag is False but the list already has
        ' entries, the code restores instead.
        If Not _GlobalEnvironment.InitialFrmUserData AndAlso Not _GlobalEnvironment.ListTagsUserData.Any() Then
            CreateControlTag(Me)
            _GlobalEnvironment.InitialFrmUserData = True
        Else
            ReAssignTagContentToControl(Me)
        End If

    End Sub

    ''' <summary>
    ''' Hides the privacy button on primary screens up to 768 px high, shows the horizontal DPI and
    ''' centers the form. It then loads the DSGVO data and validates the children so the error
    ''' providers show their state at once. Apply starts enabled only if the DSGVO form was closed
    ''' earlier through its accept button.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' A height of exactly 768, as on a 1366x768 screen, also hides the button.
        If Not (Screen.PrimaryScreen.Bounds.Height > 768) Then
            btnDataPrivacy.Visible = False
        End If

        Dim Grafik As Graphics = Me.CreateGraphics
        ' For example, 96 at 100 % display scaling and 144 at 150 %.
        Dim Wert As Integer = CInt(Grafik.DpiX)
        LabelDeviceDPI.Text = Wert.ToString()

        ' Integer centering on the primary screen: a 1920-wide screen and an 800-wide form give
        ' Left = (1920 - 800) \ 2 = 560.
        Location = New Point((Screen.PrimaryScreen.Bounds.Width - Width) \ 2, (Screen.PrimaryScreen.Bounds.Height - Height) \ 2)

        If _HandelDSGVO IsNot Nothing Then
            _HandelDSGVO.Read_DSGVO_Data()

            _DataDSVGO = _HandelDSGVO.DataDSGVO

            ' With CausesValidation on, ValidateChildren below also runs btnDSGVO's Validating
            ' handler, which sets the consent error.
            btnDSGVO.CausesValidation = True

            ' Also raises Validating on the e-mail box, so an empty address is marked red before
            ' the user types.
            Me.ValidateChildren()

            If _DataDSVGO IsNot Nothing AndAlso _DataDSVGO.IsDSGVOFormClosedViaAcceptedButton Then
                btnApply.Enabled = True
            End If

        End If


    End Sub

#End Region


#Region "Form_OnMouseDown/OnMouseMoved/OnMouseUp"

    ''' <summary>
    ''' Wired to the form, the header label and three panels, so dragging any of them moves the
    ''' form. For example, a cursor at (500,300) over a form at (400,250) stores the offset
    ''' (100,50).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, _
        lblHeader_1.MouseDown, panelTop.MouseDown, panelBottom.MouseDown, Panel_RequiredData.MouseDown
        ' Stores where the pointer sits from the form's top-left corner. While the left button is
        ' held, the form's top-left follows the cursor minus this offset.
        _MouseButton = e.Button
        ' Forces a repaint before the offset is captured.
        Me.Update()

        _CurrentPosition.X = Cursor.Position.X - Me.Left
        _CurrentPosition.Y = Cursor.Position.Y - Me.Top

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, _
        lblHeader_1.MouseMove, panelTop.MouseMove, panelBottom.MouseMove, Panel_RequiredData.MouseMove
        ' Only a left-button drag moves the form. Continuing the example, moving the cursor to
        ' (520,310) places the form at (420,260). Other buttons are ignored.
        Select Case _MouseButton
            Case Windows.Forms.MouseButtons.Left

                Me.Top = Cursor.Position.Y - _CurrentPosition.Y
                Me.Left = Cursor.Position.X - _CurrentPosition.X

                Me.Update()

            Case Windows.Forms.MouseButtons.None
                Me.Update()
            Case Else

        End Select
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub OnMouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, _
        lblHeader_1.MouseUp, panelTop.MouseUp, panelBottom.MouseUp, Panel_RequiredData.MouseUp
        ' Ends the drag, so later mouse moves no longer move the form.
        _MouseButton = MouseButtons.None

    End Sub


#End Region


#Region "Private Function/Sub"
    ''' <summary>
    ''' Copies the trimmed control values back into _UserData. It is called by OK, by leaving the
    ''' e-mail box, by Setlanguage and by the DSGVO button, so the object tracks the edits as they
    ''' happen. It requires a non-Nothing _UserData and a _CountryIndex within _iso, because the
    ''' index is used directly.
    ''' </summary>
    Private Sub WroteDataToUserData()

        With _UserData
            .Email = txtval_Email.Text.Trim()
            .Country = _iso(_CountryIndex).TwoLetterCode
            .Company = txtval_Company.Text.Trim()
            .Firstname = txtval_FirstName.Text.Trim()
            .Lastname = txtval_LastName.Text.Trim()
            .Postcode = txtval_Postcode.Text.Trim()
            .Street = txtval_Street.Text.Trim()
            .Town = txtval_Town.Text.Trim()
            .Phone = txtval_Phone.Text.Trim()
            ' Stores only the two-letter language, lowercased, for example "de" for both de-DE and
            ' de-AT.
            .Language = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.ToLower
            .UseWebservice = chkAutomatedRegistrationAllowed.Checked

        End With

        ' Mirrors the item order of Fill_SalutationCombo; an index of -1 leaves Gender unchanged.
        Select Case cboSalutaion.SelectedIndex
            Case 1
                _UserData.Gender = "male"
            Case 2
                _UserData.Gender = "female"
            Case 0
                _UserData.Gender = "none"

        End Select

        ' The stored text comes from CStr of a Date, so its layout follows the thread's current
        ' culture.
        _UserData.DateLastModified = CStr(CDate(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now)))

    End Sub

    ''' <summary>
    ''' Re-runs validation and proceeds only if the e-mail panel carries no error. It then marks the
    ''' e-mail as provided and hands over from Apply to OK; this is the only place OK is enabled.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Me.ValidateChildren()

        ' Only the e-mail error is checked here; the DSGVO condition is applied earlier, when
        ' Apply is enabled.
        If ErrorProviderEmail.GetError(PanelEmail) <> String.Empty Then
            Return
        Else
            _EmailProvided = True
        End If

        btnOk.Enabled = True
        btnApply.Enabled = False

    End Sub

    ''' <summary>
    ''' Order: write the controls into _UserData, serialize UserData with logging and UserDataEx
    ''' without, notify GlobalEnvironment of the data and language change, record the chosen
    ''' culture, close. The culture name comes from CurrentCulture, which Setlanguage keeps equal to
    ''' CurrentUICulture.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        WroteDataToUserData()
        HandleUserData.XMLSerialize(Me.UserData, HandleUserData.GetFileName_UserReg_Dat(), _log)
        HandleUserData.XMLSerialize(Me.UserDataEx, HandleUserData.GetFileName_UserRegDatEx(), Nothing)

        _GlobalEnvironment.OnUserDataChanged_()

        _GlobalEnvironment.OnLanguageChanged_(New EventArgs_String(Thread.CurrentThread.CurrentCulture.Name))
        _GlobalEnvironment.LanguageChangedByUserDataDialog = True
        _GlobalEnvironment.LanguageSelctedByUserDataDialog = System.Threading.Thread.CurrentThread.CurrentCulture.Name

        Me.Close()
    End Sub

    ''' <summary>
    ''' With an empty e-mail, the reason text is shown as a question. Cancel keeps the dialog open,
    ''' and OK closes it. A filled e-mail closes at once. Neither path saves anything.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If String.IsNullOrEmpty(txtval_Email.Text) Then
            Dim result As DialogResult = MessageBox.Show(String.Format(My.Resources.UserData_EmailAdress, Environment.NewLine), My.Resources.UserData_EmailAddress_Caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.Cancel Then
                Exit Sub

            End If

        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Focus handlers for the input fields follow one pattern: GotFocus shades the field with
    ''' InactiveBorder and LostFocus restores Window. The e-mail box differs on LostFocus.
    ''' </summary>
    Private Sub cboCountry_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCountry.GotFocus
        cboCountry.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub cboCountry_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCountry.LostFocus
        cboCountry.BackColor = SystemColors.Window
    End Sub

    ''' <summary>
    ''' Changing the country disables OK until Apply is pressed again; an OK that was enabled
    ''' hands over to Apply.
    ''' </summary>
    Private Sub cboCountry_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCountry.SelectedIndexChanged
        _CountryIndex = cboCountry.SelectedIndex
        ' Example: with Apply off and OK on, both become Apply on and OK off. With both off, both
        ' stay off, so a change cannot enable Apply by itself.
        btnApply.Enabled = btnApply.Enabled OrElse btnOk.Enabled
        btnOk.Enabled = False

    End Sub

    Private Sub txtval_Company_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Company.GotFocus
        txtval_Company.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_Company_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Company.LostFocus
        txtval_Company.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_Email_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtval_Email.GotFocus
        txtval_Email.BackColor = SystemColors.InactiveBorder
    End Sub

    ''' <summary>
    ''' Leaving the e-mail box saves all fields into _UserData right away and always moves focus to
    ''' the DSGVO button instead of the next tab stop.
    ''' </summary>
    Private Sub txtval_Email_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Email.LostFocus
        WroteDataToUserData()
        btnDSGVO.Focus()
    End Sub

    Private Sub txtval_FirstName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_FirstName.GotFocus
        txtval_FirstName.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_FirstName_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_FirstName.LostFocus
        txtval_FirstName.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_LastName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_LastName.GotFocus
        txtval_LastName.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_LastName_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_LastName.LostFocus
        txtval_LastName.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_Phone_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Phone.GotFocus
        txtval_Phone.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_Phone_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Phone.LostFocus
        txtval_Phone.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_Postcode_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Postcode.GotFocus
        txtval_Postcode.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_Postcode_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Postcode.LostFocus
        txtval_Postcode.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_Street_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Street.GotFocus
        txtval_Street.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_Street_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Street.LostFocus
        txtval_Street.BackColor = SystemColors.Window
    End Sub

    Private Sub txtval_Town_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Town.GotFocus
        txtval_Town.BackColor = SystemColors.InactiveBorder
    End Sub

    Private Sub txtval_Town_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtval_Town.LostFocus
        txtval_Town.BackColor = SystemColors.Window
    End Sub


    ''' <summary>
    ''' Never sets e.Cancel, so focus may leave an invalid box. It only sets the panel colour and
    ''' the error text: empty gives "required", a failed pattern gives "pattern", and a valid
    ''' address clears the error and turns the panel blue.
    ''' </summary>
    Private Sub txtval_Email_Validating(sender As Object, e As CancelEventArgs) Handles txtval_Email.Validating
        If String.IsNullOrEmpty(txtval_Email.Text) Then
            PanelEmail.BackColor = Color.Red
            ErrorProviderEmail.SetError(PanelEmail, My.Resources.Error_EmailRequired)
        Else
            If Not (ValidatingRegEx.TestEmail(txtval_Email.Text)) Then
                PanelEmail.BackColor = Color.Red
                ErrorProviderEmail.SetError(PanelEmail, My.Resources.Error_EmailPattern)
            Else
                PanelEmail.BackColor = Color.CornflowerBlue
                ErrorProviderEmail.SetError(PanelEmail, String.Empty)

            End If
        End If


    End Sub

    ''' <summary>
    ''' The same checks run on every keystroke, and they also tint the text box light red on error
    ''' or light blue when valid. The error is cleared first because the valid branch sets no
    ''' message of its own.
    ''' </summary>
    Private Sub txtval_Email_TextChanged(sender As Object, e As EventArgs) Handles txtval_Email.TextChanged
        ErrorProviderEmail.SetError(PanelEmail, String.Empty)
        If String.IsNullOrEmpty(txtval_Email.Text) Then
            ErrorProviderEmail.SetError(PanelEmail, My.Resources.Error_EmailRequired)


            PanelEmail.BackColor = Color.Red
            txtval_Email.BackColor = Color.FromArgb(247, 233, 235)
        Else
            If Not (ValidatingRegEx.TestEmail(txtval_Email.Text)) Then
                PanelEmail.BackColor = Color.Red
                txtval_Email.BackColor = Color.FromArgb(247, 233, 235)

                ErrorProviderEmail.SetError(PanelEmail, My.Resources.Error_EmailPattern)
            Else
                PanelEmail.BackColor = Color.CornflowerBlue
                txtval_Email.BackColor = Color.FromArgb(230, 236, 247)
            End If
        End If
        ' An invalid address takes OK back until Apply accepts a valid one.
        If ErrorProviderEmail.GetError(PanelEmail) <> String.Empty Then
            btnApply.Enabled = btnApply.Enabled OrElse btnOk.Enabled
            btnOk.Enabled = False
        End If

    End Sub

    Private Sub btnApply_EnabledChanged(sender As Object, e As EventArgs) Handles btnApply.EnabledChanged

    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Dim myThread As New Thread(New ThreadStart(AddressOf CopyTextToClipboard))
        myThread.TrySetApartmentState(ApartmentState.STA)

        ' CopyTextToClipboard runs here on the thread that handles the click.
        CopyTextToClipboard()

    End Sub

    ''' <summary>
    ''' Copies the shown user ID. A ThreadStateException, raised by the clipboard when the calling
    ''' thread is not STA, is logged separately. Any other failure, such as an empty ID, which
    ''' Clipboard.SetText rejects, is logged generically, and nothing is shown to the user.
    ''' </summary>
    Private Sub CopyTextToClipboard()

        Try
            Clipboard.SetText(lblVal_UserID.Text)

        Catch ex As System.Threading.ThreadStateException
            _log.WriteLogEntry("Can't copy user-id to clipboard. ThreadStateException", Logging.LogEntryType.Error_, "")

        Catch
            _log.WriteLogEntry("Can't copy user-id to clipboard.", Logging.LogEntryType.Error_, "")

        End Try

    End Sub

    Private Sub btnDataPrivacy_Click(sender As Object, e As EventArgs) Handles btnDataPrivacy.Click

        ' No member is called on the helper; whatever it does happens in its construction and
        ' disposal.
        Using dp As New ShowPrivacyHelper
        End Using

    End Sub

    Private Shared Sub btnInfo_Email_Click(sender As Object, e As EventArgs) Handles btnInfo_Email.Click
        Message_ReasonForUsingEmailAddress()

    End Sub

    ''' <summary>
    ''' Shows the same resource text as the cancel prompt, with only an OK button; the {0}
    ''' placeholder in the resource receives a line break.
    ''' </summary>
    Private Shared Sub Message_ReasonForUsingEmailAddress()
        MessageBox.Show(String.Format(My.Resources.UserData_EmailAdress, Environment.NewLine), My.Resources.UserData_EmailAddress_Caption, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub chkAllwaysUseAutomatedRegistratiion_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutomatedRegistrationAllowed.CheckedChanged


    End Sub


#End Region


#Region "LanguageButtons"

    ''' <summary>
    ''' Saves the typed values first so the combos rebuilt later from _UserData keep them. It
    ''' reapplies localized resources to the form and every control, ignores failures there, and
    ''' switches both thread cultures. It then notifies GlobalEnvironment and the event's listeners
    ''' and updates the DPI label. If a layout snapshot exists, it restores positions and relocates
    ''' buttons for high DPI. Finally it puts OK back behind Apply.
    ''' </summary>
    Private Sub Setlanguage(ByVal Culture As String)
        _log.WriteLogEntry(String.Format("frmUserData Language Changed to {0}", Culture), Logging.LogEntryType.Info_, "")

        WroteDataToUserData()

        Try
            Dim ci As New CultureInfo(Culture)
            Dim rm As New ComponentResourceManager(Me.[GetType])
            ' The form's own resources ("$this") bring back the designer's ClientSize, so the size
            ' is kept.
            Dim formSize As Size = Me.Size
            ' The form's own resources ("$this") also carry the form's text, so this call updates
            ' the form itself, not only its children.
            rm.ApplyResources(Me, "$this", ci)
            Me.Size = formSize
            ApplyRessourcesAllControls(Me, rm, ci)


        Catch ex As Exception
            'Nothing can be done verry sorry this language was not supported
        End Try

        ' Both cultures must be set before the click handlers call
        ' ChangeCountryDependingOnLanguage, because My.Resources and Fill_CountryCombo read them.
        Thread.CurrentThread.CurrentCulture = New CultureInfo(Culture)
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(Culture)

        _GlobalEnvironment.OnLanguageChanged_(New EventArgs_String(Culture))

        _GlobalEnvironment.LanguageChangedByUserDataDialog = True
        _GlobalEnvironment.LanguageSelctedByUserDataDialog = Culture


        EnableLanguages()
        RaiseEvent OnLanguageChanged(New EventArgs_String(Culture))


        Dim canvas = Me.CreateGraphics()
        Dim dpiX As Double = canvas.DpiX
        LabelDeviceDPI.Text = dpiX.ToString()

        ' The snapshot positions are put back after the resources, which can reset locations and
        ' sizes, have been applied.
        If _GlobalEnvironment.InitialFrmUserData Then
            ReAssignTagContentToControl(Me)

            WorkAround_ReLocateLanguageButtons()

        End If

        ' Any language switch requires pressing Apply again before OK.
        btnApply.Enabled = True
        btnOk.Enabled = False

    End Sub
    ''' <summary>
    ''' Walks depth-first, so children receive their resources before their container. Each control
    ''' is looked up by its Name, and controls without entries in the resources are left as they
    ''' are.
    ''' </summary>
    Private Sub ApplyRessourcesAllControls(ByVal control As Control, ByVal resManager As ComponentResourceManager, ByVal cInfo As CultureInfo)
        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then
                ApplyRessourcesAllControls(ctl, resManager, cInfo)
            End If

            resManager.ApplyResources(ctl, ctl.Name, cInfo)

        Next
    End Sub

    ''' <summary>
    ''' Matching is exact: "ru" enables btnRu but "ru-RU" would not, and the same applies to the
    ''' neutral "es".
    ''' </summary>
    Private Sub EnableLanguages()

        If _CountryList.Contains("de-DE") Then
            btnDe.Enabled = True
        End If

        If _CountryList.Contains("en-GB") Then
            btnGb.Enabled = True
        End If

        If _CountryList.Contains("pl-PL") Then
            btnPl.Enabled = True
        End If

        If _CountryList.Contains("cs-CZ") Then
            btnCs.Enabled = True
        End If

        If _CountryList.Contains("it-IT") Then
            btnIT.Enabled = True
        End If

        If _CountryList.Contains("nl-NL") Then
            btnNL.Enabled = True
        End If

        If _CountryList.Contains("fr-FR") Then
            btnFR.Enabled = True
        End If

        If _CountryList.Contains("zh-CHS") Then
            btnCHS.Enabled = True
        End If

        If _CountryList.Contains("ru") Then
            btnRu.Enabled = True
        End If

        If _CountryList.Contains("nb-NO") Then
            btnNO.Enabled = True
        End If

        If _CountryList.Contains("en-US") Then
            btnUs.Enabled = True
        End If

        If _CountryList.Contains("es") Then
            btnEs.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Each language button first switches the culture, then rebuilds the combos in that language
    ''' and forces the country to a fixed code, overwriting the user's earlier choice; btnCHS, for
    ''' example, sets zh-CN and CN.
    ''' </summary>
    Private Sub btnDe_Click(sender As Object, e As EventArgs) Handles btnDe.Click
        Setlanguage("de-DE")

        ChangeCountryDependingOnLanguage("DE")

    End Sub

    Private Sub btnGb_Click(sender As Object, e As EventArgs) Handles btnGb.Click
        Setlanguage("en-GB")

        ChangeCountryDependingOnLanguage("GB")
    End Sub

    Private Sub btnPl_Click(sender As Object, e As EventArgs) Handles btnPl.Click
        Setlanguage("pl-PL")

        ChangeCountryDependingOnLanguage("PL")

    End Sub

    Private Sub btnCs_Click(sender As Object, e As EventArgs) Handles btnCs.Click
        Setlanguage("cs-CZ")

        ChangeCountryDependingOnLanguage("CZ")

    End Sub

    Private Sub btnIT_Click(sender As Object, e As EventArgs) Handles btnIT.Click
        Setlanguage("it-IT")

        ChangeCountryDependingOnLanguage("IT")

    End Sub

    Private Sub btnNL_Click(sender As Object, e As EventArgs) Handles btnNL.Click
        Setlanguage("nl-NL")

        ChangeCountryDependingOnLanguage("NL")

    End Sub

    Private Sub btnFR_Click(sender As Object, e As EventArgs) Handles btnFR.Click
        Setlanguage("fr-FR")

        ChangeCountryDependingOnLanguage("FR")

    End Sub

    Private Sub btnCHS_Click(sender As Object, e As EventArgs) Handles btnCHS.Click
        Setlanguage("zh-CN")

        ChangeCountryDependingOnLanguage("CN")

    End Sub

    Private Sub btnRu_Click(sender As Object, e As EventArgs) Handles btnRu.Click
        Setlanguage("ru-RU")

        ChangeCountryDependingOnLanguage("RU")

    End Sub

    Private Sub btnNO_Click(sender As Object, e As EventArgs) Handles btnNO.Click
        Setlanguage("nb-NO")

        ChangeCountryDependingOnLanguage("NO")

    End Sub

    Private Sub btnUs_Click(sender As Object, e As EventArgs) Handles btnUs.Click
        Setlanguage("en-US")

        ChangeCountryDependingOnLanguage("US")

    End Sub

    Private Sub btnEs_Click(sender As Object, e As EventArgs) Handles btnEs.Click
        Setlanguage("es-ES")

        ChangeCountryDependingOnLanguage("ES")

    End Sub

    ''' <summary>
    ''' Refills the combos only if they already have items; an empty country combo means _UserData
    ''' was Nothing when the form was built. After the refill, the given code replaces the country
    ''' and the combo is re-selected; a code missing from the table gives -1 and no selection. The
    ''' user ID label is set again from _UserData, since resource reapplication can overwrite it. It
    ''' requires _UserData to be non-Nothing.
    ''' </summary>
    Private Sub ChangeCountryDependingOnLanguage(ByVal CountryTwoLetterCode As String)
        If cboCountry.Items.Count > 0 Then
            cboCountry.Items.Clear()

            Fill_CountryCombo()

        End If

        If cboSalutaion.Items.Count > 0 Then
            cboSalutaion.Items.Clear()

            Fill_SalutationCombo()

        End If

        _UserData.Country = CountryTwoLetterCode

        cboCountry.SelectedIndex = _iso.FindIndex(AddressOf FindIndexByGivenCountry)

        lblVal_UserID.Text = _UserData.GUID

    End Sub

#End Region


#Region "Properties UserData"
    Public Property UserDataEx() As UserDataEx
        Get
            Return _UserDataEx
        End Get
        Set(ByVal value As UserDataEx)
            _UserDataEx = value

        End Set
    End Property
#End Region


#Region "Workaround for the Dataprivacy Button"


    ''' <summary>
    ''' Chooses offsets by horizontal DPI. 120 to 139 (125 % scaling) uses top 10 and bottom 50, 140
    ''' and above (for example 144 at 150 %) uses top 15 and bottom 60, and below 120, as at 96,
    ''' nothing is moved. The language buttons are aligned on the top row. The privacy, OK and
    ''' Cancel buttons are chained on the bottom row, and the side borders are stretched to the form
    ''' height.
    ''' </summary>
    Private Sub WorkAround_ReLocateLanguageButtons()
        ' Der Button Data Privacy erhält einen umbruch durch den DPI. Graustufenanzeige bei Laufzeit Erhöhung. Linke seite ist richtig.
        ' Feine sache Windows 8 / 8.1 in diesen Laufzeiten noch nicht fertig.
        ' Problematik gilt besonders für 1366x768.
        ' Unelgant gelöst. Weiß kein anderer Lösungsansatz.

        Dim canvas = Me.CreateGraphics()
        Dim UpperBorder As Integer
        Dim LowerBorder As Integer
        Dim DeltaX As Integer

        Dim ok As Boolean

        Dim dpiX As Double = canvas.DpiX


        If dpiX >= 120 AndAlso (dpiX <= 139) Then
            ok = True
            UpperBorder = 10
            LowerBorder = 50
            DeltaX = 20

        ElseIf dpiX >= 140 Then
            ok = True
            UpperBorder = 15
            LowerBorder = 60
            DeltaX = 10

        End If


        If ok Then
            '-----------Change Height------------------
            btnDe.Location = New System.Drawing.Point(btnDe.Location.X, UpperBorder)
            btnGb.Location = New System.Drawing.Point(btnGb.Location.X, UpperBorder)
            btnPl.Location = New System.Drawing.Point(btnPl.Location.X, UpperBorder)
            btnCs.Location = New System.Drawing.Point(btnCs.Location.X, UpperBorder)
            btnFR.Location = New System.Drawing.Point(btnFR.Location.X, UpperBorder)
            btnNL.Location = New System.Drawing.Point(btnNL.Location.X, UpperBorder)
            btnIT.Location = New System.Drawing.Point(btnIT.Location.X, UpperBorder)
            btnRu.Location = New System.Drawing.Point(btnRu.Location.X, UpperBorder)
            btnCHS.Location = New System.Drawing.Point(btnCHS.Location.X, UpperBorder)
            btnNO.Location = New System.Drawing.Point(btnNO.Location.X, UpperBorder)
            btnUs.Location = New System.Drawing.Point(btnUs.Location.X, UpperBorder)
            btnEs.Location = New System.Drawing.Point(btnEs.Location.X, UpperBorder)

            btnDataPrivacy.Location = New System.Drawing.Point(btnDataPrivacy.Location.X, LowerBorder)

            ' Must follow the privacy button's move because its Right is read. For example, a
            ' Right of 300 puts OK at 310, and an 80-wide OK puts Cancel at 400.
            btnOk.Location = New System.Drawing.Point(btnDataPrivacy.Right + 10, LowerBorder)
            btnCancel.Location = New System.Drawing.Point(btnOk.Right + 10, LowerBorder)

            Me.Invalidate()
            Me.Update()
            '-----------Change Width------------------

            btnApply.Location = New System.Drawing.Point(btnEs.Location.X, LowerBorder)

            PanelBorderRight.Size = New System.Drawing.Size(4, Me.Height)
            panelBorderLeft.Size = New System.Drawing.Size(4, Me.Height)

            LabelStarCountry.Location = New Point(0 + 66, 44)

            panelBottom.BackColor = Color.WhiteSmoke

            Me.Update()

        End If
    End Sub
#End Region


#Region "Heal Broken Control Positions and ReAssign Last Saved Position"
    ''' <summary>
    ''' Restores every named control depth-first from the snapshot list. It then fixes the country
    ''' combo's height scaled from 24 px at 96 DPI: 30 at 120 and 36 at 144.
    ''' </summary>
    Private Sub ReAssignTagContentToControl(control As Control)
        'Inspire by http://stackoverflow.com/questions/5112038/c-sharp-recursively-iterate-through-winforms-controls-on-form

        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then
                ReAssignTagContentToControl(ctl)
            End If

            If (ctl IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(ctl.Name)) Then
                Me.RestoreTag(ctl, ctl.Name)
            End If
        Next

        Dim canvas = Me.CreateGraphics()
        Dim dpiX As Double = canvas.DpiX

        cboCountry.Height = CInt(24 * (dpiX / 96))
        cboCountry.AutoSize = False
        Me.Update()


    End Sub
    ''' <summary>
    ''' Linear search in which the first entry with the same name wins, so duplicate names resolve
    ''' to the earliest recorded entry. Controls with no entry are left untouched. Size was stored
    ''' as a Point and is converted back with CType.
    ''' </summary>
    Private Sub RestoreTag(ByVal ctl_ As Control, ByVal Ctl_Name As String)
        For Each ctrlInfo_ As SoftRegAuto.ControlTagInfo In _list
            If ctrlInfo_.Name.Equals(Ctl_Name) Then
                If ctrlInfo_ IsNot Nothing Then
                    ctl_.Location = ctrlInfo_.Location
                    ctl_.Size = CType(ctrlInfo_.Size, System.Drawing.Size)
                    Me.Update()

                End If

                Exit For
            End If
        Next
    End Sub
#End Region


    ''' <summary>
    ''' Records each named control depth-first, children before their container, into the shared
    ''' list; unnamed controls are skipped.
    ''' </summary>
    Private Sub CreateControlTag(ByVal control As Control)
        For Each ctl As Control In control.Controls
            If ctl.Controls.Count > 0 Then
                CreateControlTag(ctl)
            End If

            If (ctl IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(ctl.Name)) Then
                AssignLocationInfoToControlTag(ctl, ctl.Name)
            End If
        Next
    End Sub

    Private Sub AssignLocationInfoToControlTag(ByVal ctl_ As Control, ByVal Ctl_Name As String)


        ' Size is stored as a Point through CType: a 120x23 control is kept as Point(120, 23) and
        ' converted back in RestoreTag.
        _list.Add(New ControlTagInfo() With {
            .Name = Ctl_Name, _
            .Location = ctl_.Location, _
            .Size = CType(ctl_.Size, System.Drawing.Point)
        })


    End Sub

    Private Sub GroupBox_OptionalData_Enter(sender As Object, e As EventArgs) Handles GroupBox_OptionalData.Enter

    End Sub

#Region "EU-DSGVO Configuration and Related Stuff"

    ''' <summary>
    ''' Saves the fields first so the Email check below sees the box's current text. After the modal
    ''' DSGVO form closes, Apply is enabled only if it was accepted and an e-mail exists. The
    ''' consent error is then re-evaluated and the snapshot layout is restored.
    ''' </summary>
    Private Sub btnDSGVO_Click(sender As Object, e As EventArgs) Handles btnDSGVO.Click
        WroteDataToUserData()
        _DataDSVGO = _HandelDSGVO.DataDSGVO

        If _DataDSVGO IsNot Nothing Then
            Using dsgvoForm As New frmDSGVO(_DataDSVGO)
                dsgvoForm.ShowDialog()
            End Using

            If _DataDSVGO.IsDSGVOFormClosedViaAcceptedButton AndAlso (Not String.IsNullOrEmpty(_UserData.Email)) Then
                btnApply.Enabled = True

            End If
        End If


        EvaluateErrorPrividerDSGVO()
        'We must call again ReAssignTagContentToControl since the vallidating event changed the layout of the dialog.

        ReAssignTagContentToControl(Me)
    End Sub


    ''' <summary>
    ''' Clears the error only when DSGVO data exists and IsConsentRegistration is set. Apply, by
    ''' contrast, depends on the accepted flag, so the two can disagree.
    ''' </summary>
    Private Sub EvaluateErrorPrividerDSGVO()

        _DataDSVGO = _HandelDSGVO.DataDSGVO

        If _DataDSVGO IsNot Nothing Then
            If _DataDSVGO.IsConsentRegistration Then
                ErrorProviderDSGVO.SetError(btnDSGVO, String.Empty)
            Else
                ErrorProviderDSGVO.SetError(btnDSGVO, My.Resources.ErrorProviderConsentNotObtained)
            End If
        Else
            ErrorProviderDSGVO.SetError(btnDSGVO, My.Resources.ErrorProviderConsentNotObtained)
        End If

    End Sub


    ''' <summary>
    ''' Wired to Validating, so it runs whenever btnDSGVO is validated, including the
    ''' ValidateChildren call in OnLoad.
    ''' </summary>
    Private Sub btnDSGVO_Validated(sender As Object, e As EventArgs) Handles btnDSGVO.Validating
        EvaluateErrorPrividerDSGVO()
    End Sub


#End Region


End Class
