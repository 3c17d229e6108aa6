' Keeps a per-customer XML list of registration entries on disk, each RegInfo element holding an
' ID, a key, an expiry date and a program name and version under a RegInfos root. One constructor
' loads an existing file, and the other two build a fresh document and save it at once, replacing
' any file at that path. Insert, delete and lookup all work on the in-memory document held in
' _myXDocument. Insert and delete write the whole document back to the same path after each
' change, so the file mirrors the last edit.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Linq

Public Class DalnonoRegInfo

    Private _FileNameXMLFile As String
    Private UnattendedRegInfoFile As XElement
    Private _myXDocument As XDocument = Nothing
    Private _DalnonoRegInfo As XElement = Nothing

    ''' <summary>
    ''' Loads the file at once; a missing or malformed file makes XDocument.Load throw here, so no
    ''' instance is created.
    ''' </summary>
    Sub New(ByVal FileNameXMLFile As String)
        _FileNameXMLFile = FileNameXMLFile

        _myXDocument = XDocument.Load(_FileNameXMLFile)
    End Sub

    ''' <summary>
    ''' Create new XML file
    ''' </summary>
    Sub New(ByVal FileNameXMLFile As String, ByVal Customer As String)
        ' Header comments record the creation time, the customer name and the shared contact
        ' address from GlobalEnvironment; the RegInfos root starts with no entries.
        _FileNameXMLFile = FileNameXMLFile
        _myXDocument = New XDocument(
                                     New XDeclaration("1.0", "UTF-8", "yes"),
                                     New XComment("DALNONO registry file for software deployment by an administrator"),
                                     New XComment(String.Format("File created: {0} {1}", DateTime.Now.ToShortDateString, DateTime.Now.ToShortTimeString)),
                                     New XComment(String.Format("Customer: {0}", Customer)),
                                     New XComment(String.Format("For more information wrote us an e-mail to: {0}", GlobalEnvironment.emailDalnonoSoftwareRegistration)),
                                     New XComment("Or give us a call: +49(0) 0000 000 000"),
                                     New XElement("RegInfos"))
        ' Save replaces any existing file at this path, so its previous entries are lost.
        _myXDocument.Save(_FileNameXMLFile)


    End Sub

    ''' <summary>
    ''' Create new XML file
    ''' </summary>
    Sub New(ByVal FileNameXMLFile As String, ByVal Test As Boolean)
        ' The Boolean only selects this overload and its value is never read; the file gets one
        ' fixed sample RegInfo entry.
        _FileNameXMLFile = FileNameXMLFile
        _myXDocument = New XDocument(
                                     New XDeclaration("1.0", "UTF-8", "yes"),
                                     New XComment("DALNONO Registration file for unattended registration info deployed by admin"),
                                     New XComment("For more information wrote us an e-mail to " & GlobalEnvironment.emailDalnonoSoftwareRegistration),
                                     New XElement("RegInfos",
                                                  New XElement("RegInfo",
                                                               New XElement("RegID", "0A1"),
                                                               New XElement("PlusKey", "F5EB+D8CU"),
                                                               New XElement("ExpiresDate", "2016-07-30"),
                                                               New XElement("Program",
                                                                            New XElement("Name", "RTC"),
                                                                            New XElement("Version", "1.00")
                                                               )
                                                  )
                                     )
        )

        _myXDocument.Save(_FileNameXMLFile)

    End Sub

    ''' <summary>
    ''' Builds the same RegInfo shape the test constructor writes and appends it under the root,
    ''' whatever the root is named; nothing stops a second entry with a RegID that already exists.
    ''' </summary>
    Public Sub InsertNewProgram(ByVal RegID As String, ByVal PlusKey As String, ByVal ExpiresDate As String, ByVal Program As String, ByVal Version As String)
        Dim NewElementToInsert = New XElement("RegInfo",
                                   New XElement("RegID", RegID),
                                   New XElement("PlusKey", PlusKey),
                                   New XElement("ExpiresDate", ExpiresDate),
                                   New XElement("Program",
                                                New XElement("Name", Program),
                                                New XElement("Version", Version)
                                   )
       )
        If _myXDocument IsNot Nothing Then
            _myXDocument.Root.Add(NewElementToInsert)
            _myXDocument.Save(_FileNameXMLFile)

        Else
            ' Without a document nothing is added or saved; the break only pauses a debugging
            ' session, and a normal run goes on silently.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End If

    End Sub
    Public Sub DeleteEntry(ByVal RegID As String)
        ' Elements on the document matches only the root itself, so entries are found only when
        ' the root is named RegInfos, as both creating constructors write it. FirstOrDefault means
        ' just the first entry with that RegID is removed, and later duplicates stay.
        Dim EntryToDelete = (From xmlRegInfo In _myXDocument.Elements("RegInfos").Elements("RegInfo") Where xmlRegInfo.<RegID>.Value = RegID).FirstOrDefault
        If EntryToDelete IsNot Nothing Then EntryToDelete.Remove()
        ' Saves even when nothing matched, rewriting the file unchanged.
        _myXDocument.Save(_FileNameXMLFile)
    End Sub
    Public Function GetPlusKeyFromFile(ByVal RegID As String) As String
        ' Uses the same root-name rule and first-match lookup as DeleteEntry.
        Dim EntryToSearch = (From xmlRegInfo In _myXDocument.Elements("RegInfos").Elements("RegInfo") Where xmlRegInfo.<RegID>.Value = RegID).FirstOrDefault
        If EntryToSearch IsNot Nothing Then
            ' Value on the element sequence gives the text of the first PlusKey child.
            Return EntryToSearch.Elements("PlusKey").Value.ToString
        Else
            ' String.Empty is the result when no entry has that RegID.
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Exposes the live document; changes made through it reach the file only when a later insert
    ''' or delete saves.
    ''' </summary>
    ReadOnly Property MyXDocument As XDocument
        Get
            Return _myXDocument
        End Get
    End Property
End Class
