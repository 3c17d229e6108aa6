Imports SellaVia.SoftReg
Imports System.Windows.Forms

''' <summary>
''' Checks answer keys against the request key captured at construction. Every rejection shows its
''' own message box before False is returned, so callers need not report the failure again.
''' </summary>
Public Class Verify

    Private ReadOnly _RequestCode As String
    Private SoftReg As SellaVia.SoftReg.IHDSoftReg
    Private _IsClassicGeneralKey As Boolean

    Public Sub New(ByVal _softReg As SellaVia.SoftReg.IHDSoftReg)
        ' Read once here: the stored request key does not follow later changes to the registration
        ' object.
        Me._RequestCode = _softReg.Requestkey
        me.SoftReg = _softReg
    End Sub
#Region "Verify Methods"
    ''' <summary>
    ''' Check the lifetime of the key.
    ''' </summary>
    ''' <param name="_AnswerKey">The AnswerKey.</param>
    ''' <returns>
    ''' False: Routineparameter not valid, Reg-Prozess will 
    ''' be interrupted</returns>
    ''' <remarks></remarks>
    Private Shared Function Check_Expired(ByVal _AnswerKey As String) As Boolean
        Dim TempReg As New SellaVia.SoftReg.SoftwareRegistration()
        ' A negative result means the key has expired by that many days. For example, -5 shows 5
        ' in the message.
        Dim check As Int32 = TempReg.TageRestlaufzeit(_AnswerKey)
        If check < 0 Then
            MessageBox.Show(String.Format(My.Resources.Msg_SoftReg_Check_Expired_0, Math.Abs(check)) &
                            Environment.NewLine & Environment.NewLine & My.Resources.Msg_SoftReg_Check_Expired_1 & Environment.NewLine & My.Resources.Msg_SoftReg_Check_Expired_2,
                            "Dalnono autom. software registration",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
            Return False
                ElseIf check < 3 Then
                    Return True
                Else
                    Return True
        End If
    End Function
    ''' <summary>
    ''' Checks the CheckDigit of a given AnswerKey
    ''' </summary>
    ''' <param name="_Answer">The AnswerKey</param>
    ''' <returns>True: KEY is valid</returns>
    Public Function Verify(ByVal _Answer As String) As Boolean
        ' Keys matching the pattern are uppercased, then checked for checksum before expiry. Any
        ' other input must equal the general key exactly, with no case folding.
        If ValidatingRegEx.TestAnswerKey(_Answer) Then
            _Answer = _Answer.ToUpper().ToString()
            ' Check Checksum
            If Me.Check_CheckDigit(Me._RequestCode, _Answer) = False Then
                Return False
            End If
            ' Check Expired
            If Me.Check_Expired(_Answer) = False Then
                Return False
            End If
            Return True
        Else
            ' Check for generalkey
            If Not _Answer.Equals(SellaVia.SoftReg.CommonData.RegGeneralKey) Then
                ' Hint that not a valid key was given
                MessageBox.Show(
                    String.Format(My.Resources.Msg_SoftReg_HintForCorrectKeyPattern, Environment.NewLine, _Answer),
                    Application.ProductName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                Return False
            Else
                ' Never reset to False, so it stays True for this instance after any later call.
                Me._IsClassicGeneralKey = True
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Checks the CheckDigit for validity
    ''' </summary>
    ''' <param name="_RequestKey">the RequestKey of the client</param>
    ''' <param name="_AnswerKey">the AnswerKey of the client</param>
    ''' <returns>
    ''' False: CD is worng, Reg-Prozess will be interrupted</returns>
    ''' <remarks></remarks>
    Private Shared Function Check_CheckDigit(_RequestKey As String, _AnswerKey As String) As Boolean
        ' The general key bypasses the checksum for any request key.
        If _AnswerKey.Equals(SellaVia.SoftReg.CommonData.RegGeneralKey) Then
            Return True
        End If
        Dim tmpReg As New SellaVia.SoftReg.SoftwareRegistration
        Select Case tmpReg.VerifyRegKey(_RequestKey, _AnswerKey)
            Case SellaVia.SoftReg.SoftwareRegistration.RegKeyVerifikation.FehlerCheckSum
                MessageBox.Show(
                    String.Format("{0}{1}{2}",
                                  My.Resources.Msg_SoftReg_Check_CheckDigit_0,
                                  Environment.NewLine,
                                  My.Resources.Msg_SoftReg_Check_CheckDigit_1),
                    My.Resources.MsgBox_Caption,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
                Return False
            Case SellaVia.SoftReg.SoftwareRegistration.RegKeyVerifikation.OK
                Return True
            ' Every result other than OK or FehlerCheckSum gets the generic failure text.
            Case Else
                MessageBox.Show(
                    String.Format("{0}{1}{2}",
                                  My.Resources.Msg_SoftReg_Check_Failed,
                                  Environment.NewLine,
                                  My.Resources.Msg_SoftReg_Check_CheckDigit_1),
                    My.Resources.MsgBox_Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Indicates if an classic general key was used
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsClassicGeneralKey As Boolean
        Get
            Return Me._IsClassicGeneralKey
        End Get
    End Property
#End Region
End Class
