Imports System.Globalization
Imports System.Windows.Forms
Namespace Language
Public Class CultureSelections
  Private _selectedCulture As CultureInfo
  Private _availableCultures As Dictionary(Of CultureInfo, Single)
  Private _selectedVersion As Single = 1.0
  Private _ds As DataSet

  ''' <summary>
  ''' Usable before any file is loaded: en-US at version 1.0, with a default dataset so
  ''' SetSelectedCulture can look up versions.
  ''' </summary>
  Public Sub New()
    _selectedCulture = New CultureInfo("en-US")
    _availableCultures = New Dictionary(Of CultureInfo, Single)
    _availableCultures.Add(_selectedCulture, 1.0)
    Dim langfile = New LanguageFile
    _ds = langfile.CreateLanguageDataset
  End Sub

  ''' <summary>
  ''' The file must hold a selectedLanguage table with at least one row, and only the first row is
  ''' used. The selected culture need not appear among the available ones.
  ''' </summary>
  Public Sub LoadLanguageFile(ByVal langFileDS As DataSet)
    'Set the CultureDataset
    _ds = langFileDS

    'Get the selected language row
    Dim selectedLanguageRow As DataRow = langFileDS.Tables("selectedLanguage").Select()(0)

    'get the selected language from the selected language row
    _selectedCulture = New CultureInfo(selectedLanguageRow("code").ToString)
    _selectedVersion = MultiLang.ParseNumberToInvariantCulture(selectedLanguageRow("version"))

    'Clear out the old dictionary of letters
    _availableCultures.Clear()

    'Get the list of the available languages
    Dim allLanguages() As DataRow = langFileDS.Tables("availableLanguages").Select()
    For Each theLanguage As DataRow In allLanguages
      Try
        ' A row with an unknown code, a version that cannot be converted, or a code already added
        ' is skipped after a message box; the remaining rows are still read.
        _availableCultures.Add(New CultureInfo(theLanguage("code").ToString), MultiLang.ParseNumberToInvariantCulture(theLanguage("version")))
      Catch ex As Exception
        MessageBox.Show("availlang version is null")
      End Try
    Next

  End Sub

  Public Function SaveLanguageFile(ByVal rootLocation As String) As Boolean
    'Create the dataset
    Dim ds As DataSet = PopulateLanguageDataset()

    'Give the dataset to the File Manager, returning T/F
    Dim langFile As belmemex.util.Language.LanguageFile = New LanguageFile
    Return langFile.SaveLanguageFile(ds, rootLocation)
  End Function

  ''' <summary>
  ''' Built from the in-memory state, not from the loaded dataset. Versions are written with the
  ''' invariant culture, e.g. 1.5 as "1.5" and never "1,5".
  ''' </summary>
  Private Function PopulateLanguageDataset() As DataSet
    Dim langFile As belmemex.util.Language.LanguageFile = New LanguageFile
    Dim ds = langFile.CreateLanguageDataset


    ds.Tables("selectedLanguage").Select()(0)("code") = _selectedCulture.ToString
    ds.Tables("selectedLanguage").Select()(0)("version") = _selectedVersion.ToString(System.Globalization.CultureInfo.InvariantCulture)

    'Save available languages
    ds.Tables("availableLanguages").Rows.Clear()
    For Each culture As CultureInfo In _availableCultures.Keys
      Dim datRow As DataRow = ds.Tables("availableLanguages").NewRow
      datRow("code") = culture.ToString
      datRow("version") = _availableCultures(culture).ToString(System.Globalization.CultureInfo.InvariantCulture)
      ds.Tables("availableLanguages").Rows.Add(datRow)
    Next

    'Make the changes permanent
    ds.AcceptChanges()

    'Return the dataset
    Return ds
  End Function

  ''' <summary>
  ''' Returns 0 for a culture not in the list.
  ''' </summary>
  Public Function GetCultureVersion(ByVal cultureInfo As CultureInfo) As Single
    If _availableCultures.ContainsKey(cultureInfo) Then
      Return _availableCultures(cultureInfo)
    Else
      Return 0
    End If
  End Function

#Region "Setters"
  ''' <summary>
  ''' The version comes from the dataset last loaded, not from the dictionary. A language added
  ''' through AddAvailableLanguages therefore gets version 0 until it has been saved and loaded
  ''' again, as does any unlisted culture.
  ''' </summary>
  Public Sub SetSelectedCulture(ByVal culture As CultureInfo)
    'Set the field
    _selectedCulture = culture

    'Get the corresponding version
    Dim selArray = _ds.Tables("availableLanguages").Select("code ='" & _selectedCulture.ToString & "'")
    If selArray.Length > 0 Then
      _selectedVersion = MultiLang.ParseNumberToInvariantCulture(selArray(0)("version"))
    Else
      _selectedVersion = 0
    End If
  End Sub

  ''' <summary>
  ''' Versions only rise. A higher number replaces the stored one, an equal one returns True
  ''' unchanged, and a lower one or an unknown culture returns False. A NaN version fails every
  ''' comparison and also returns False.
  ''' </summary>
  Public Function UpdateCulturesVersion(ByVal culture As CultureInfo, ByVal versionNumber As Single) As Boolean
    'confirm that the culture is available
    If _availableCultures.ContainsKey(culture) Then
      'Get the key value
      Dim oldVersionNumber = _availableCultures(culture)
      If oldVersionNumber < versionNumber Then

        'if neg then update value and return true
        _availableCultures(culture) = versionNumber
        Return True
      ElseIf oldVersionNumber = versionNumber Then

        'if 0 then return true
        Return True
      ElseIf oldVersionNumber > versionNumber Then

        'if pos then return false
        Return False
      Else
        Return False
      End If
    Else
      Return False
    End If
  End Function

  Public Function AddAvailableLanguages(ByVal cultureInfo As CultureInfo, ByVal version As Single) As Boolean
    'Make sure that either we add it, or we update it
    If Not _availableCultures.ContainsKey(cultureInfo) Then
      _availableCultures.Add(cultureInfo, version)
      Return True
    Else
      Return UpdateCulturesVersion(cultureInfo, version)
    End If
  End Function
#End Region

#Region "getters"

  Public ReadOnly Property SelectedCulture As CultureInfo
    Get
      Return _selectedCulture
    End Get
  End Property
  ''' <summary>
  ''' Returns the internal dictionary itself, not a copy.
  ''' </summary>
  Public ReadOnly Property AvailableCultures As Dictionary(Of CultureInfo, Single)
    Get
      Return _availableCultures
    End Get
  End Property
  Public Property SelectedCultureVersion As Single
    Get
      Return _selectedVersion
    End Get
    Set(value As Single)
      _selectedVersion = value
    End Set
  End Property
#End Region
End Class
End Namespace
