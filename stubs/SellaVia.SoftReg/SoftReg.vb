' Stand-in for the maker's licence engine SellaVia.SoftReg (not available): only the members that
' GARSARIX and SellaVia.SoftRegAuto call. It keeps the licence check in force: it holds no maker's
' key, so no answer key verifies, IsOk stays False, no general key exists and no term remains.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>The licence of one program on this machine.</summary>
Public Interface IHDSoftReg
    ReadOnly Property ProgramID As String
    ''' <summary>Machine part and program id with a check character: HHHH-HHHH-PPPC.</summary>
    ReadOnly Property Requestkey As String
    Property Answerkey As String
    ReadOnly Property GeneralKey As String
    ReadOnly Property IsOk As Boolean
    ReadOnly Property IsDemoVersion As Boolean
    ReadOnly Property RemainingTerm As Integer
    ReadOnly Property ExpirationDate As Date
    Function Check() As Boolean
    Function CheckFromSettings() As Boolean
    Function CheckFromSettings(GraceDays As Integer) As Boolean
    Sub Save()
    Sub Save(FileName As String)
End Interface

''' <summary>The licence of a third-party program registered through the same dialog.</summary>
Public Interface IHDSoftReg3rdParty
    Inherits IHDSoftReg
End Interface

''' <summary>Creates the licence engine of a program.</summary>
Public Class SRFactory
    Public Shared Function SoftReg(ProgramID As String, ProductKey As String) As IHDSoftReg
        Return New HDSoftReg(ProgramID)
    End Function
End Class

''' <summary>Shared licence data.</summary>
Public Class CommonData
    ''' <summary>There is no general key: always Nothing.</summary>
    Public Shared ReadOnly Property RegGeneralKey As String
        Get
            Return Nothing
        End Get
    End Property
End Class

''' <summary>Checks answer keys against request keys.</summary>
Public Class SoftwareRegistration
    Public Enum RegKeyVerifikation
        OK
        FehlerCheckSum
    End Enum

    ''' <summary>An answer key is issued with the maker's secret, which this stand-in does not
    ''' hold, so no answer key verifies.</summary>
    Public Function VerifyRegKey(RequestKey As String, AnswerKey As String) As RegKeyVerifikation
        Return RegKeyVerifikation.FehlerCheckSum
    End Function

    ''' <summary>Days from today to the expiry date that an answer key (CCCD-DDDK) carries in hex as
    ''' days since 1970-01-01 less one; -1 for a key of another layout.</summary>
    Public Function TageRestlaufzeit(AnswerKey As String) As Int32
        Dim days As Integer
        If AnswerKey Is Nothing OrElse AnswerKey.Length <> 9 OrElse AnswerKey(4) <> "-"c OrElse
           Not Integer.TryParse(AnswerKey.Substring(3, 1) & AnswerKey.Substring(5, 3), Globalization.NumberStyles.HexNumber, Nothing, days) Then Return -1
        Return (New Date(1970, 1, 1).AddDays(days + 1) - Date.Today).Days
    End Function
End Class

''' <summary>The licence engine of one program; its licence file is XML in the common application
''' data folder.</summary>
Public Class HDSoftReg
    Implements IHDSoftReg3rdParty

    Private ReadOnly _ProgramID As String
    Private ReadOnly _Requestkey As String
    Private _IsOk As Boolean

    Public Sub New(ProgramID As String)
        _ProgramID = ProgramID.ToUpperInvariant()
        Dim machine = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName))
        Dim hex = BitConverter.ToString(machine, 0, 4).Replace("-", "")
        Dim code = hex & _ProgramID
        _Requestkey = $"{hex.Substring(0, 4)}-{hex.Substring(4, 4)}-{_ProgramID}{CheckCharacter(code)}"
    End Sub

    ''' <summary>Sum of the hex values weighted by primes, modulo 36, as 0-9 or A-Z.</summary>
    Private Shared Function CheckCharacter(Code As String) As Char
        Dim primes = {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}
        Dim sum As Integer
        For i = 0 To Code.Length - 1
            sum += primes(i) * Convert.ToInt32(Code(i).ToString(), 16)
        Next
        Return "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"(sum Mod 36)
    End Function

    Public ReadOnly Property ProgramID As String Implements IHDSoftReg.ProgramID
        Get
            Return _ProgramID
        End Get
    End Property

    Public ReadOnly Property Requestkey As String Implements IHDSoftReg.Requestkey
        Get
            Return _Requestkey
        End Get
    End Property

    Public Property Answerkey As String = String.Empty Implements IHDSoftReg.Answerkey

    Public ReadOnly Property GeneralKey As String Implements IHDSoftReg.GeneralKey
        Get
            Return CommonData.RegGeneralKey
        End Get
    End Property

    Public ReadOnly Property IsOk As Boolean Implements IHDSoftReg.IsOk
        Get
            Return _IsOk
        End Get
    End Property

    Public ReadOnly Property IsDemoVersion As Boolean Implements IHDSoftReg.IsDemoVersion
        Get
            Return False
        End Get
    End Property

    ''' <summary>Days left on a verified answer key, else 0.</summary>
    Public ReadOnly Property RemainingTerm As Integer Implements IHDSoftReg.RemainingTerm
        Get
            Return If(_IsOk, Math.Max(0, New SoftwareRegistration().TageRestlaufzeit(Answerkey)), 0)
        End Get
    End Property

    Public ReadOnly Property ExpirationDate As Date Implements IHDSoftReg.ExpirationDate
        Get
            Return Date.Today.AddDays(RemainingTerm)
        End Get
    End Property

    ''' <summary>Verifies the answer key in memory against the request key.</summary>
    Public Function Check() As Boolean Implements IHDSoftReg.Check
        _IsOk = New SoftwareRegistration().VerifyRegKey(_Requestkey, Answerkey) = SoftwareRegistration.RegKeyVerifikation.OK
        Return _IsOk
    End Function

    Public Function CheckFromSettings() As Boolean Implements IHDSoftReg.CheckFromSettings
        Return CheckFromSettings(0)
    End Function

    ''' <summary>Reads the answer key from the licence file and verifies it. A grace period only
    ''' lengthens the term of a verified key, so it cannot stand in for one.</summary>
    Public Function CheckFromSettings(GraceDays As Integer) As Boolean Implements IHDSoftReg.CheckFromSettings
        If File.Exists(DefaultFileName) Then
            Dim doc As New XmlDocument()
            doc.Load(DefaultFileName)
            Answerkey = If(doc.SelectSingleNode("/DOCUMENT/Registration/Answerkey")?.InnerText, String.Empty)
        End If
        Return Check()
    End Function

    ''' <summary>The licence file: Dalnono\&lt;entry program&gt;.dat in the common application data
    ''' folder.</summary>
    Private ReadOnly Property DefaultFileName As String
        Get
            Dim entry = Reflection.Assembly.GetEntryAssembly()
            Dim name = If(entry Is Nothing, "Test", Path.GetFileNameWithoutExtension(entry.Location))
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dalnono", name & ".dat")
        End Get
    End Property

    Public Sub Save() Implements IHDSoftReg.Save
        Save(DefaultFileName)
    End Sub

    Public Sub Save(FileName As String) Implements IHDSoftReg.Save
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Dim doc As New XmlDocument()
        doc.LoadXml("<DOCUMENT><Registration><ProgramID/><Requestkey/><Answerkey/></Registration></DOCUMENT>")
        doc.SelectSingleNode("//ProgramID").InnerText = _ProgramID
        doc.SelectSingleNode("//Requestkey").InnerText = _Requestkey
        doc.SelectSingleNode("//Answerkey").InnerText = Answerkey
        doc.Save(FileName)
    End Sub
End Class
