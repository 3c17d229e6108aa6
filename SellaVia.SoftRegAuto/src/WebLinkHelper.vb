Public Class WebLinkHelper

End Class

''' <summary>
''' Only _Version takes part in formatter serialization. The link list and the event source are both
''' marked NonSerialized.
''' </summary>
<Serializable()> _
Public Class WebLinkList

  <NonSerialized()> _
  Private WithEvents _HandelDSGVO As HandleDSGVO = HandleDSGVO.GetInstance

  Private _Version As String = Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()

  <NonSerialized()> _
  Private _ListWebLinks As New List(Of WebLink)

  ''' <summary>
  ''' Creates a new Instance of this class with default values
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Public Sub New()
    MyBase.New()
  End Sub


  ''' <summary>
  ''' Read the WebLink data from file
  ''' </summary>
  ''' <returns>
  ''' The Version of the file
  ''' </returns>
  ''' <remarks>
  ''' </remarks>
  Public Function ReadFromFile() As String

    ' This replaces this instance's list with the stored one. ShowPrivacyHelper parses the
    ' returned string with New Version, so it must stay in "major.minor[.build[.revision]]" form.
    Dim WebLinkDaten = HandleDSGVO.Read_WebLink_Data

    _ListWebLinks = WebLinkDaten.ListWebLinks

    Return WebLinkDaten.Version

  End Function


  Public Sub Build()

    WroteWebLinkListToFile()

  End Sub

  ''' <summary>
  ''' Writes changed UserData to data store
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Private Sub WroteWebLinkListToFile()
    ' A fresh instance builds the list, so whatever this instance held before is discarded.
    ' WebLinkData defaults Version to the running assembly version, so the file records the
    ' version that wrote it.
    Dim A_LinkList = New WebLinkList
    A_LinkList.BuildLinkList()
    _ListWebLinks = A_LinkList.ListWebLinks

    ' Write data to file
    Dim WebLinkdata As New WebLinkData() With {.ListWebLinks = _ListWebLinks}
    HandleDSGVO.Write_WebLink_Data(WebLinkdata)

  End Sub

  Public ReadOnly Property ListWebLinks As List(Of WebLink)
    Get
      Return _ListWebLinks
    End Get
  End Property

  Public Sub BuildLinkList()

    ' Clearing first keeps repeated calls from duplicating entries.
    _ListWebLinks.Clear()


    With _ListWebLinks
      ' Regional names must match CurrentUICulture.Name exactly. Only "es", "ru" and "zh" are
      ' neutral names, and those are matched by prefix. The first entry with a matching name wins.
      .Add(New WebLink() With
             {.CultureName = "de-DE",
           .y = "http://www.company.example/de/5176/unternehmen/datenschutzrichtlinie/"
           })
      .Add(New WebLink() With
             {.CultureName = "de-AT",
           .y = "http://www.company.example/at/5176/unternehmen/datenschutzrichtlinie/"
           })
      .Add(New WebLink() With
             {.CultureName = "de-CH",
           .y = "http://www.company.example/ch/5176/unternehmen/datenschutzrichtlinie/"
           })
      .Add(New WebLink() With
             {.CultureName = "en-GB",
           .y = "http://www.company.example/uk/5176/company/privacy-policy/"
           })
      .Add(New WebLink() With
             {.CultureName = "en-US",
           .y = "http://www.company.example/us/5187/company/privacy-policy/"
           })
      .Add(New WebLink() With
             {.CultureName = "nb-NO",
           .y = "http://www.company.example/no/5177/selskapet/personvernregler/"
           })
      .Add(New WebLink() With
             {.CultureName = "it-IT",
           .y = "http://www.company.example/it/5176/azienda/informativa-sulla-privacy/"
           })
      .Add(New WebLink() With
             {.CultureName = "cs-CZ",
           .y = "http://www.company.example/cz/5185/o-nas/kodex-ochrany-osobnich-udaju/"
           })
      .Add(New WebLink() With
             {.CultureName = "pl-PL",
           .y = "http://www.company.example/pl/5185/o-firmie/polityka-prywatnosci/"
           })
      .Add(New WebLink() With
             {.CultureName = "nl-NL",
           .y = "http://www.company.example/nl/5176/onderneming/privacybeleid/"
           })
      .Add(New WebLink() With
             {.CultureName = "nl-BE",
           .y = "http://www.company.example/be-nl/5176/onderneming/privacybeleid/"
           })
      .Add(New WebLink() With
             {.CultureName = "fr-FR",
           .y = "http://www.company.example/fr/5176/le-groupe-dalnono/politique-de-confidentialite/"
           })
      .Add(New WebLink() With
             {.CultureName = "es",
           .y = "http://www.company.example/es/5184/empresa/privacy-policy/" 'Spain
           })
      .Add(New WebLink() With
             {.CultureName = "ru",
           .y = "http://www.company.example/ru/5186/privacy-policy/" 'Russia
           })
      .Add(New WebLink() With
             {.CultureName = "zh",
           .y = "http://www.company.example/cn/5178/" 'Chinese
           })

    End With

  End Sub


End Class

Public Class WebLink
  Public Property CultureName As String
  ''' <summary>
  ''' y holds the address passed to Process.Start when CultureName matches.
  ''' </summary>
  Public Property y As String

End Class

<Serializable()>
Public Class WebLinkData

  ''' <summary>
  ''' This defaults to the executing assembly version. ReadFromFile returns whatever value was
  ''' stored.
  ''' </summary>
  Private _Version As String = Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()
  Public Property Version As String
    Set(value As String)
      _Version = value
    End Set
    Get
      Return _Version
    End Get
  End Property

  <NonSerialized()>
  Private _ListWebLinks As New List(Of WebLink)
  Public Property ListWebLinks As List(Of WebLink)
    Set(value As List(Of WebLink))
      _ListWebLinks = value
    End Set
    Get
      Return _ListWebLinks
    End Get
  End Property

End Class
