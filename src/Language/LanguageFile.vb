Imports System.IO
Namespace Language
Public Class LanguageFile
  Private fileName As String = "AvailableLanguages.xml"
  ''' <summary>
  ''' The table structure comes from the XML. A missing file gives the one-row en-US default, which
  ''' is not written to disk.
  ''' </summary>
  Public Function GetLanguageDataset(ByVal rootLocation As String) As System.Data.DataSet
    Dim fileLocation As String = Path.Combine(rootLocation, "Req", fileName)
    Dim langDataset As DataSet

    'Make sure the file exists
    If File.Exists(fileLocation) Then
      'Create Dataset
      langDataset = New DataSet

      'Read the xml file
      Debug.WriteLine("About to READ the AvailableLanguages.xml File from: " & fileLocation)
      langDataset.ReadXml(fileLocation)
    Else
      'Create a safe dataset
      langDataset = CreateLanguageDataset()
    End If

    'return the dataset
    Return langDataset
  End Function

  ''' <summary>
  ''' The data is written to a temporary file that then replaces the old one, so if WriteXml fails the
  ''' old file remains and the exception reaches the caller. True only means that a file exists afterwards.
  ''' </summary>
  Public Function SaveLanguageFile(ByVal ds As DataSet, ByVal rootLocation As String) As Boolean
    Dim fileLocation As String = Path.Combine(rootLocation, "Req", fileName)

    'Write the xml file to a temporary file first
    Dim tempLocation As String = fileLocation & ".tmp"
    Debug.WriteLine("About to WRITE the AvailableLanguages.xml File to: " & fileLocation)
    ds.WriteXml(tempLocation)

    'Replace the file if it exists
    If File.Exists(fileLocation) Then
      Debug.WriteLine("About to REPLACE the AvailableLanguages.xml File at: " & fileLocation)
      File.Replace(tempLocation, fileLocation, Nothing)
    Else
      File.Move(tempLocation, fileLocation)
    End If

    If File.Exists(fileLocation) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Columns are untyped strings. selectedLanguage always has exactly one row, which
  ''' CultureSelections reads and overwrites as row 0.
  ''' </summary>
  Public Function CreateLanguageDataset() As System.Data.DataSet
    Dim ds As DataSet = New DataSet
    Dim selectedLang As DataTable = New DataTable("selectedLanguage")
    selectedLang.Columns.Add(New DataColumn("code"))
    selectedLang.Columns.Add(New DataColumn("version"))
    ds.Tables.Add(selectedLang)

    Dim availableLang As DataTable = New DataTable("availableLanguages")
    availableLang.Columns.Add(New DataColumn("code"))
    availableLang.Columns.Add(New DataColumn("version"))
    ds.Tables.Add(availableLang)

    'Populate one english record as the default both in the selected and the available
    Dim english As DataRow = selectedLang.NewRow()
    english("code") = "en-US"
    english("version") = 1.0
    selectedLang.Rows.Add(english)

    Dim english_available As DataRow = availableLang.NewRow
    english_available("code") = "en-US"
    english_available("version") = 1.0
    availableLang.Rows.Add(english_available)

    ' Rows are marked unchanged.
    ds.AcceptChanges()
    Return ds
  End Function
End Class
End Namespace
