''' <summary>
''' Every code passed to Pruefsumme_Code may have at most 12 characters once "+" is removed, one
''' prime weight per position.
''' </summary>
Public Class PlusKey
  Implements IPlusKeyPortable

#Region "Types"

  Const _Const_Hex As Integer = 16
  Private ReadOnly _primes() As Integer

#End Region

#Region "Data"

#Region "Constructors"

  Private StartDate As Date = New Date(1970, 1, 1)

#End Region

  Private _PlusKey As String
  Private _RequestKey As String
  Private _Result As String
  Private _ProgramIdCheckOk As Boolean
  Private _CheckDigitOk As Boolean
  Private _PlusKeyFailed As Boolean

#End Region

  Private _ExpiresDate As Date
  Private _RegID As String = String.Empty
  Private _PlusKey_FromRegID_ExpiresDate As String

#Region "Plus Key from ExpiresDate and RegID"

  Public Sub New(RegID As String, ExpiresDate_ As Date)

    _primes = New Integer() {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}

    _RegID = RegID

    _ExpiresDate = ExpiresDate_

    ' small modification regarding leap years
    Dim _Datum As Integer = (_ExpiresDate - StartDate).Days - 1

    ' Pluskey part 2
    Dim p2 = _Datum.ToString("X8").Substring(4, 4)

    ' Pluskey part 1
    Dim x As String = String.Format("{0:x}", Integer.Parse(RegID, System.Globalization.NumberStyles.HexNumber) Xor Integer.Parse("FFF", System.Globalization.NumberStyles.HexNumber)).ToUpper()

    ' RegID must be hex of at most three digits. The result is left-padded to three characters.
    If x.Length = 2 Then x = String.Format("0{0}", x)
    If x.Length = 1 Then x = String.Format("00{0}", x)

    ' complement Pluskey part 2
    Dim _pp2 As String = String.Format("{0:x}", Integer.Parse(p2, System.Globalization.NumberStyles.HexNumber) Xor Integer.Parse("FFFF", System.Globalization.NumberStyles.HexNumber)).ToUpper()

    ' final PlusKey
    Dim _PlusKey As String = String.Format("{0}{1}", x, _pp2)

    ' Worked example: RegID "123" gives 123 Xor FFF = "EDC". A day count of 20000 (4E20) gives
    ' 4E20 Xor FFFF = "B1DF". For "EDCB1DF" the weighted sum is
    ' 14·3+13·5+12·7+11·11+1·13+13·17+15·19 = 831, and 831 Mod 36 = 3. The result is "EDCB+1DF3".
    Dim _Checkdigit_ As String = CheckDigitCode(_PlusKey)

    _PlusKey_FromRegID_ExpiresDate = String.Format("{0}+{1}{2}", _PlusKey.Substring(0, 4), _PlusKey.Substring(4, 3), _Checkdigit_)

    ' The self-check only throws with a debugger attached. Otherwise the key is kept unchecked.
    If Not CheckDigitProofed(_PlusKey_FromRegID_ExpiresDate) Then
      If Debugger.IsAttached Then
        Throw New Exception(String.Format("Warning - Pluskey Generation failed for RegID = {0} with Expires date {1}. The checkdigit is wrong. (FALSE)", RegID, ExpiresDate_))
      End If
    End If

  End Sub

#End Region

#Region "Plus Key from Requestkey and PlusKey"

  Public Sub New(RequestKey As String, PlusKey As String)
    _primes = New Integer() {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}

    _RequestKey = RequestKey
    _PlusKey = PlusKey

    ' Any exception while reformatting, such as a short or non-hex key, sets _PlusKeyFailed
    ' instead of throwing.
    SetPlusKey()

    If Not _PlusKeyFailed Then
      If CheckPlusKey() Then
        ' The result joins the request checksum in hex, the four decoded date digits and a new
        ' check digit. _Result stays Nothing when a check fails.
        Dim _Request As String = String.Format("{0}{1}{2}", CalcCheckSumRequestKey(), _PlusKey.Substring(3, 1), _PlusKey.Substring(5, 3))
        _Result = String.Format("{0}-{1}{2}", _Request.Substring(0, 4), _Request.Substring(4, 3), CheckDigitCode(_Request))
      End If
    Else
      ' PlusKey Error
      _ProgramIdCheckOk = False
      _CheckDigitOk = False
    End If

  End Sub

  Private Sub SetPlusKey()
    Try
      ' The check character is checked on the key as typed. Then this replaces the encoded date
      ' (characters 3 and 5–7, skipping the "+") with the decoded date and a fresh check digit.
      _CheckDigitOk = CheckDigitProofed(_PlusKey)
      _PlusKey = String.Format("{0}{1}",
                               String.Format("{0}{1}", _PlusKey.Substring(0, 3), EncodeDate(_PlusKey)).ToUpper(),
                               CheckDigitCode(String.Format("{0}{1}", _PlusKey.Substring(0, 3), EncodeDate(_PlusKey)).ToUpper()))

      ' A decoded date shorter than four hex digits makes this Substring throw, which marks the
      ' key failed.
      _PlusKey = String.Format("{0}+{1}", _PlusKey.Substring(0, 4), _PlusKey.Substring(4, 4))
    Catch ex As Exception
      _PlusKeyFailed = True
    End Try

  End Sub

  Private ReadOnly Property PlusKeyFailed() As Boolean
    Get
      Return _PlusKeyFailed
    End Get
  End Property

  Public ReadOnly Property ProgramIdCheckOk() As Boolean Implements IPlusKeyPortable.ProgramIdCheckOk
    Get
      Return _ProgramIdCheckOk
    End Get
  End Property

  Public ReadOnly Property CheckDigitOk() As Boolean Implements IPlusKeyPortable.CheckDigitOk
    Get
      Return _CheckDigitOk
    End Get
  End Property

  Public ReadOnly Property Get_AuthorisationKeyFromPlusKey() As String Implements IPlusKeyPortable.Get_AuthorisationKeyFromPlusKey
    Get
      Return _Result
    End Get
  End Property

  ''' <summary>
  ''' This returns True only when both checks pass. Both flags are set either way, the check
  ''' digit's by SetPlusKey.
  ''' </summary>
  Private Function CheckPlusKey() As Boolean
    If _PlusKeyFailed Then Return False

    _ProgramIdCheckOk = VerifyCorrektProgramID()

    If _ProgramIdCheckOk AndAlso _CheckDigitOk Then
      CheckPlusKey = _CheckDigitOk
    End If

  End Function

  Private Function CalcCheckSumRequestKey() As String

    Dim _Pruefsumme As Integer
    ' The request key is read as 4, 4 and 3 characters, with separators at positions 4 and 9.
    _Pruefsumme = Pruefsumme_Code(String.Format("{0}{1}{2}", _RequestKey.Substring(0, 4), _RequestKey.Substring(5, 4), _RequestKey.Substring(10, 3)))

    Dim _Pruefsumme_Hex As String = Convert.ToString(CInt(_Pruefsumme), _Const_Hex).ToUpper()

    CalcCheckSumRequestKey = _Pruefsumme_Hex

  End Function

  ''' <summary>
  ''' This compares the first three characters, Xor FFF and padded to three, case-sensitively with
  ''' characters 10–12 of the request key. ProductKey is uppercase, so those characters must be
  ''' uppercase hex.
  ''' </summary>
  Public Function VerifyCorrektProgramID() As Boolean Implements IPlusKeyPortable.VerifyCorrektProgramID

    ' Get encoded product key from PlusKey
    Dim EncodedProductKey = _PlusKey.Substring(0, 3)
    ' Unencode product key
    Dim ProductKey As String = String.Format("{0:x}",
                                             Integer.Parse(EncodedProductKey, System.Globalization.NumberStyles.HexNumber) _
                                             Xor Integer.Parse("FFF", System.Globalization.NumberStyles.HexNumber)).ToUpper()
    If ProductKey.Length = 2 Then
      ProductKey = String.Format("0{0}", ProductKey)
    End If

    If ProductKey.Length = 1 Then
      ProductKey = String.Format("00{0}", ProductKey)
    End If

    ' Verify correct Product key
    VerifyCorrektProgramID = ProductKey.Equals(_RequestKey.Substring(10, 3))

  End Function

  Private Shared Function EncodeDate(Answer_Key As String) As String

    ' Get encoded date from PlusKey
    Dim EncodedDATE = String.Format("{0}{1}", Answer_Key.Substring(3, 1), Answer_Key.Substring(5, 3))
    ' Unencode date
    Dim DATE_ As String = String.Format("{0:x}",
                                        Integer.Parse(EncodedDATE, System.Globalization.NumberStyles.HexNumber) _
                                        Xor Integer.Parse("FFFF", System.Globalization.NumberStyles.HexNumber))

    EncodeDate = DATE_

  End Function

  Private Function Pruefsumme_Code(Code As String) As Integer
    Dim Pruefsumme As Integer
    Dim i As Integer

    Code = Replace(Code, "+", "", 1, -1, CompareMethod.Text)
    For i = 0 To Code.Length - 1
      ' Digits weigh their value and A–F their hex value 10–15. Any other character makes the
      ' whole sum -1.
      If IsNumeric(Code.Substring(i, 1)) Then
        Pruefsumme += _primes(i) * Val(Code.Substring(i, 1))
        ' A = 65, B = 66, C = 67, D = 68, E = 69, F = 70
      Else
        Dim _test As Integer = Convert.ToInt32(Convert.ToChar(Code.Substring(i, 1).ToUpper))
        If _test < 65 Or _test > 70 Then Return -1
        Pruefsumme += _primes(i) * Convert.ToInt32(Convert.ToUInt32(Code.Substring(i, 1), _Const_Hex))
      End If
    Next
    Pruefsumme_Code = Pruefsumme
  End Function

  Private Function CheckDigitCode(Code As String) As String
    Dim Pruefzahl As Integer
    ' Values 0–9 stay digits, and 10–35 become "A"–"Z" via Chr(value + 55). A sum of -1 stays -1
    ' under Mod and yields "-1", which never equals a single check character.
    Pruefzahl = Pruefsumme_Code(Code) Mod 36
    If Pruefzahl <= 9 Then
      CheckDigitCode = Pruefzahl
    Else
      Pruefzahl += 55
      CheckDigitCode = Chr(Pruefzahl)
    End If

  End Function

  Private Function CheckDigitProofed(Answer_Key As String) As Boolean
    Dim Check_Number As String
    Dim Key As String

    Key = Replace(Answer_Key, "+", String.Empty)
    ' The last character is the check digit. Any "+" is removed before the split.
    Check_Number = Right(Key, 1)
    Key = Left(Key, Len(Key) - 1)
    If Check_Number.Equals(CheckDigitCode(Key)) Then
      CheckDigitProofed = True
    Else
      Return False
    End If

  End Function

#End Region

  Public ReadOnly Property GetPlusKey() As String Implements IPlusKeyPortable.GetPlusKey
    Get
      GetPlusKey = _PlusKey_FromRegID_ExpiresDate
    End Get
  End Property

End Class
