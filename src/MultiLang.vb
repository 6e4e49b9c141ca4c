Imports System.Globalization
Imports System.Threading
Imports System.Resources
Imports System.Reflection
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports FarPoint.Win.Spread

Public Class MultiLang

  ''' <summary>
  ''' Shared copy of the invariant culture that the number parsing below compares against the thread
  ''' culture.
  ''' </summary>
  Public Shared InvariantCulture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
  ''' <summary>
  ''' Starts as en-US at version 1.0 until LoadLanguageFile or the CultureSelections setter replaces
  ''' it; every shared member reads this one instance.
  ''' </summary>
  Private Shared _cultureSelections As belmemex.util.Language.CultureSelections = New belmemex.util.Language.CultureSelections
  Private Shared _resourceManager As belmemex.util.Language.LangugageSatelliteResourceFileManager = New belmemex.util.Language.LangugageSatelliteResourceFileManager
  ''' <summary>
  ''' Row 0 holds the TryParse results for the thread culture, row 1 for the invariant culture;
  ''' columns 0, 1 and 2 are the Any, Float and Number styles. Every call to
  ''' ParseNumberToInvariantCulture overwrites it.
  ''' </summary>
  Private Shared _parsePassFail(,) As Boolean = New Boolean(1, 2) {}
  ''' <summary>
  ''' Loaded once on first use and kept for the life of the process, so edits to columnWhiteList.txt
  ''' take effect only after a restart.
  ''' </summary>
  Private Shared columnWhiteList As List(Of String)

#Region "Public Methods"
  ''' <summary>
  ''' The Text of every cell in every sheet is looked up as a resource key, and cells with no match
  ''' keep their text. Resources come from the assembly that called this method. The same grid is
  ''' returned.
  ''' </summary>
  Public Shared Function TranslateSpreadSheet(ByRef grid As FpSpread) As FpSpread

    For Each sheet As FarPoint.Win.Spread.SheetView In grid.Sheets
      TranslateSheet(sheet, System.Reflection.Assembly.GetCallingAssembly)
    Next
    Return grid
  End Function

  Private Shared Sub TranslateSheet(ByRef sheet As FarPoint.Win.Spread.SheetView, ByRef CallingAssembly As Reflection.Assembly)


    For row As Integer = 0 To sheet.RowCount - 1
      For col As Integer = 0 To sheet.ColumnCount - 1
        sheet.Cells(row, col).Text = MultiLang.TranslateFromAssembly(sheet.Cells(row, col).Text, CallingAssembly)
      Next
    Next

  End Sub

  '''<summary>
  '''Translate stringToTranslate to the current language, then stringTotranslate becomes the format string for: string.Format(language,arg0)
  '''</summary>
  '''<returns>string</returns>
  '''<remarks>Properly formats a string based on a translated format string.</remarks>
  Public Shared Function TranslateFormat(ByVal stringTotranslate As String, ByVal arg0 As Object) As String
    ' The translated text must keep the placeholders of the key: a {1} in a one-argument
    ' translation makes String.Format throw FormatException.
    Return String.Format(TranslateFromAssembly(stringTotranslate, System.Reflection.Assembly.GetCallingAssembly()), arg0)
  End Function

  '''<summary>
  '''Translate stringToTranslate to the current language, then stringTotranslate becomes the format string for: string.Format(language,arg0,arg1)
  '''</summary>
  '''<returns>string</returns>
  '''<remarks>Properly formats a string based on a translated format string.</remarks>
  Public Shared Function TranslateFormat(ByVal stringToTranslate As String, ByVal arg0 As Object, ByVal arg1 As Object) As String
    Return String.Format(TranslateFromAssembly(stringToTranslate, System.Reflection.Assembly.GetCallingAssembly()), arg0, arg1)
  End Function

  '''<summary>
  '''Translate stringToTranslate to the current language, then stringTotranslate becomes the format string for: string.Format(language,arg0,arg1,arg2)
  '''</summary>
  '''<returns>string</returns>
  '''<remarks>Properly formats a string based on a translated format string.</remarks>
  Public Shared Function TranslateFormat(ByVal stringToTranslate As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) As String
    Return String.Format(TranslateFromAssembly(stringToTranslate, System.Reflection.Assembly.GetCallingAssembly()), arg0, arg1, arg2)
  End Function

  '''<summary>
  '''Translate stringToTranslate to the current language
  '''</summary>
  '''<returns>string</returns>
  '''<remarks>This is the translation function.</remarks>
  Public Shared Function Translate(ByVal stringToTranslate As String) As String
    ' GetCallingAssembly is read in the public entry point so that the lookup uses the caller's
    ' resources rather than this library's.
    Return TranslateFromAssembly(stringToTranslate, System.Reflection.Assembly.GetCallingAssembly())
  End Function

  '''<summary>
  '''This method is nearly identical to the VB6 TVal function.
  '''</summary>
  '''<returns>string</returns>
  '''<remarks>This function is deprecated.  Avoid using this function.  Use ParseNumberToInvariantCulture instead!</remarks>
  Public Shared Function TVal(ByVal strToTest As String) As Double
    ' Returns 0 for anything IsNumeric rejects and for any failure while parsing, so a bad value
    ' cannot be told apart from a real zero.
    Dim val As Double
    Try
      If IsNumeric(strToTest) Then
        val = ParseNumberToInvariantCulture(strToTest)
      Else
        val = 0
      End If
    Catch ex As Exception
      val = 0
    End Try
    Return val
  End Function

  '''<summary>
  '''Set the thread culture to the selected language and the same for the default culture
  '''</summary>
  '''<remarks>Only do this at application start.</remarks>
  Public Shared Sub SetThreadsCulture(ByRef t As Thread)
    'Set thread culture and default thread culture to the SelectedLanguage
    t.CurrentCulture = SelectedCulture
    t.CurrentUICulture = SelectedCulture

    ' These defaults apply to threads in the app domain whose culture has not been set explicitly,
    ' including threads created later. Unlike initApplicationLanguage, this keeps the selected
    ' culture's own number and date formats.
    System.Globalization.CultureInfo.DefaultThreadCurrentCulture = SelectedCulture
    System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = SelectedCulture
  End Sub

#End Region
#Region "Private Methods"
  ''' <summary>
  ''' First determine if the Code in English is actually the language, this is the case when the OS is setup in English
  ''' then we will not attempt at translating a word.
  ''' Find the CallingAssembly resource file and then check if it contains stringToTranslate.
  ''' </summary>
  ''' <param name="stringToTranslate"></param>
  ''' <param name="CallingAssembly"></param>
  ''' <returns>The stringToTranslate or the translated string</returns>
  Public Shared Function TranslateFromAssembly(ByVal stringToTranslate As String, ByRef CallingAssembly As Reflection.Assembly) As String

    ' Never throws: any failure, including a Nothing key, returns the input unchanged.
    Try
      If DoWeSkipTranslations() Then
        Return stringToTranslate
      End If

      ' The skip test above reads the selected culture, but the resource set is chosen by the
      ' thread's CurrentCulture. The two must agree, which initApplicationLanguage or
      ' SetThreadsCulture arranges.
      Dim resourceSet As System.Resources.ResourceSet = _resourceManager.GetResourceSet(CallingAssembly)

      If resourceSet IsNot Nothing Then
        ' The English text itself is the resource key, matched ignoring case.
        Dim translation = resourceSet.GetString(stringToTranslate, True)

        If translation IsNot Nothing Then
          Return translation
        Else
          Return stringToTranslate
        End If
      Else
        Return stringToTranslate
      End If
    Catch ex As Exception
      Return stringToTranslate
    End Try
  End Function
#End Region

  ''' <summary>
  ''' This is the live dictionary inside CultureSelections, and changes made through it are written
  ''' out by the next save.
  ''' </summary>
  Public Shared ReadOnly Property AvailableCultures As Dictionary(Of CultureInfo, Single)
    Get
      Return _cultureSelections.AvailableCultures
    End Get
  End Property
  Public Shared Property SelectedCulture As CultureInfo
    Get
      Return _cultureSelections.SelectedCulture
    End Get
    Set(value As CultureInfo)
      _cultureSelections.SetSelectedCulture(value)
    End Set
  End Property

  Public Shared Sub DisplayThreadLanguage()
    MessageBox.Show("Current Culture: " & Threading.Thread.CurrentThread.CurrentCulture.ToString & Environment.NewLine &
                    "Current UICulture: " & Threading.Thread.CurrentThread.CurrentUICulture.ToString,
                    "Thread Info",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
  End Sub
  ''' <summary>
  ''' Skips translation for specific English cultures, because en-US and en-GB have the parent "en".
  ''' The neutral "en" has the invariant culture as its parent, whose name is empty, so "en" is not
  ''' skipped.
  ''' </summary>
  Public Shared Function DoWeSkipTranslations() As Boolean
    'Are we using English?
    If _cultureSelections.SelectedCulture.Parent.ToString().Equals("en") Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Looks for a culture subfolder beside the file. For example, C:\App\Forms\main.xml with de-DE
  ''' selected gives C:\App\Forms\de-DE\main.xml. Only the exact culture name is tried, not the
  ''' parent. The original path is returned when that file is missing or English is selected.
  ''' </summary>
  Public Shared Function GetInterfaceLocation(ByVal interfaceLocation As String) As String
    'Are we using English?
    If DoWeSkipTranslations() Then
      Return interfaceLocation
    End If

    Dim filename As String = Path.GetFileName(interfaceLocation)
    Dim directory As String = Path.GetDirectoryName(interfaceLocation)
    Dim center As String = _cultureSelections.SelectedCulture.ToString
    Dim relative As String = Path.Combine(center, filename)
    Dim full As String = Path.Combine(directory, relative)

    If File.Exists(full) Then
      Return full
    Else
      Return interfaceLocation
    End If
  End Function

  Public Shared Function TranslateDataset(ByRef ds As DataSet) As DataSet
    Return InternalTranslateDataset(ds, System.Reflection.Assembly.GetCallingAssembly)
  End Function

  Public Shared Function TranslateDataset(ByRef ds As DataSet, ByRef assembly As System.Reflection.Assembly) As DataSet
    Return InternalTranslateDataset(ds, assembly)
  End Function

  ''' <summary>
  ''' Whitelisting is by column name alone, so a listed name is translated in every table that has
  ''' it.
  ''' </summary>
  Private Shared Function InternalTranslateDataset(ByRef ds As DataSet, ByRef assembly As System.Reflection.Assembly) As DataSet
    ' - If the col is in the whitelist, then translate it in every table.
    ' - If the col is not in the whitelist, then don't translate col for any table.
    If PassedCheck(ds) = False Then
      Return ds
    End If

    For Each table As DataTable In ds.Tables
      For Each col As DataColumn In table.Columns
        If IsColumnWhiteListed(col.ColumnName) Then
          TranslateSpecifiedColumnInTable(table, col.ColumnName, assembly)
        End If
      Next
    Next

    Return ds
  End Function

  '''<summary>
  '''We can't use the above version because we are explicitly checking each table.column.
  '''</summary>
  '''<returns>datSet</returns>
  Public Shared Function TranslateDataset(ByRef ds As DataSet, ByVal columnsToTranslate As List(Of TranslateDatasetOptOut)) As DataSet
    If PassedCheck(ds) = False Then
      Return ds
    End If

    Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly
    ' Tables and columns named in the list but absent from the dataset are passed over silently.
    ' columnsToTranslate must not be Nothing once the check above passes.
    For Each tr In columnsToTranslate
      If ds.Tables.Contains(tr.tableName) Then
        For Each col In tr.columns
          If ds.Tables(tr.tableName).Columns.Contains(col) Then
            TranslateSpecifiedColumnInTable(ds.Tables(tr.tableName), col, assembly)
          End If
        Next
      End If
    Next
    Return ds
  End Function

  ''' <summary>
  ''' False for a Nothing dataset or when English is selected; the caller then returns the dataset
  ''' untouched.
  ''' </summary>
  Private Shared Function PassedCheck(ByRef ds As DataSet) As Boolean
    If ds Is Nothing Then
      Return False
    End If
    If DoWeSkipTranslations() Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Check if the column is white list.
  ''' </summary>
  ''' <param name="columnName"></param>
  ''' <returns>True/False</returns>
  Public Shared Function IsColumnWhiteListed(ByVal columnName As String) As Boolean

    If columnWhiteList Is Nothing Then
      columnWhiteList = GetColumnWhiteList()
    End If

    ' Exact, case-sensitive match against the file's lines, trailing spaces included.
    If columnWhiteList.Contains(columnName) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Read from the file columnWhiteList.txt, which contains all the columns should be translated in the datatables.
  ''' </summary>
  ''' <returns>List of columns</returns>
  Private Shared Function GetColumnWhiteList() As List(Of String)
    Dim columnList As New List(Of String)
    ' A missing file yields an empty list, so no column is translated, and because the list is
    ' cached none will be until restart. Lines starting with "#" are skipped, while blank lines
    ' are kept as entries.
    Dim filename As String = Path.Combine(Application.StartupPath, "Req", "columnWhiteList.txt")

    If File.Exists(filename) Then
      Dim reader As StreamReader = File.OpenText(filename)
      Do While reader.Peek <> -1
        Dim line As String = reader.ReadLine
        If line.StartsWith("#") = False Then
          columnList.Add(line)
        End If
      Loop
      reader.Close()
    End If
    Return columnList
  End Function


  ''' <summary>
  ''' translate the data in the specified column of the DataTable.
  ''' </summary>
  ''' <param name="datatable"></param>
  ''' <param name="columnname"></param>
  ''' <param name="callingAssembly"></param>
  Private Shared Sub TranslateSpecifiedColumnInTable(ByRef datatable As DataTable, ByVal columnname As String, ByRef callingAssembly As System.Reflection.Assembly)
    Dim datarow As DataRow
    For Each datarow In datatable.Rows
      ' DBNull cells are left as they are. The value is converted to text for the lookup and the
      ' result is written back, so the column must accept the translated text.
      If datarow(columnname).Equals(DBNull.Value) = False Then
        datarow(columnname) = MultiLang.TranslateFromAssembly(datarow(columnname), callingAssembly)
      End If
    Next
  End Sub

  '''<summary>
  '''Properly Convert a double or float to a string, else just calls ToString.
  '''</summary>
  '''<returns>String</returns>
  Public Shared Function ParseNumberToString(ByVal obj As Object) As String
    ' "R" gives a round-trip string with "." as the decimal mark whatever the thread culture, e.g.
    ' 1234.5 becomes "1234.5" and never "1234,5". Other types, Decimal included, use the thread
    ' culture, and Nothing throws.
    If TypeOf obj Is Single Then
      Return CType(obj, Single).ToString("R", System.Globalization.CultureInfo.InvariantCulture)
    ElseIf TypeOf obj Is Double Then
      Return CType(obj, Double).ToString("R", System.Globalization.CultureInfo.InvariantCulture)
    Else
      Return obj.ToString
    End If
  End Function

  ''' <summary>
  ''' Integer, Single, Double and any other non-string value (Decimal, Long, DBNull) come back
  ''' unchanged. A string comes back as a Double when it parses in the thread or the invariant
  ''' culture, otherwise as the original string, so callers must check the type.
  ''' </summary>
  Public Shared Function ParseNumberToInvariantCulture(ByVal NumberToTest As Object) As Object


    'Are we already a number, if so then there is nothing to parse..
    If TypeOf NumberToTest Is Integer Or
       TypeOf NumberToTest Is Single Or
       TypeOf NumberToTest Is Double Then
      Return NumberToTest
    End If

    Dim current_ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

    '***************************************************
    ' Can we parse the Number with Invariant Culture?  this means that the numberToTest does not use the current
    ' culture's NumberFormatInfo
    '***************************************************
    Dim current_num_fi As System.Globalization.NumberFormatInfo = current_ci.NumberFormat
    Dim invariant_num_fi As System.Globalization.NumberFormatInfo = InvariantCulture.NumberFormat
    Dim asString As String

    'Be sure we are handling a string 
    If TypeOf NumberToTest Is String Then
      asString = NumberToTest
    Else
      Return NumberToTest
    End If

    'Strip off the symbols
    If asString.Contains(current_num_fi.PercentSymbol) Then
      asString = asString.Replace(current_num_fi.PercentSymbol, "").Trim
    End If

    If asString.Contains(current_num_fi.CurrencySymbol) Then
      asString = asString.Replace(current_num_fi.CurrencySymbol, "").Trim
    End If

    If asString.Contains(invariant_num_fi.PercentSymbol) Then
      asString = asString.Replace(invariant_num_fi.PercentSymbol, "").Trim
    End If

    ' "$" is always removed, whatever the thread culture's currency symbol.
    If asString.Contains("$") Then
      asString = asString.Replace("$", "").Trim
    End If
    Dim returnToCurrent_Any As Double
    ' Each string is tried in three styles under both cultures, and the culture with more
    ' successes wins.
    _parsePassFail(0, 0) = System.Double.TryParse(asString,
                                                  NumberStyles.Any,
                                                  current_ci,
                                                  returnToCurrent_Any)

    Dim returnToCurrent_Float As Double
    _parsePassFail(0, 1) = System.Double.TryParse(asString,
                                                  NumberStyles.Float,
                                                  current_ci,
                                                  returnToCurrent_Float)

    Dim returnToCurrent_Number As Double
    _parsePassFail(0, 2) = System.Double.TryParse(asString,
                                                  NumberStyles.Number,
                                                  current_ci,
                                                  returnToCurrent_Number)
    Dim returnToInvariant_Any As Double
    _parsePassFail(1, 0) = System.Double.TryParse(asString,
                                                  NumberStyles.Any,
                                                  InvariantCulture,
                                                  returnToInvariant_Any)

    Dim returnToInvariant_Float As Double
    _parsePassFail(1, 1) = System.Double.TryParse(asString,
                                                  NumberStyles.Float,
                                                  InvariantCulture,
                                                  returnToInvariant_Float)

    Dim returnToInvariant_Number As Double
    _parsePassFail(1, 2) = System.Double.TryParse(asString,
                                                  NumberStyles.Number,
                                                  InvariantCulture,
                                                  returnToInvariant_Number)

    'Figure out the answer
    Dim currentculture_passed As Integer = 0
    Dim invariant_passed As Integer = 0
    For i As Integer = 0 To 2
      If _parsePassFail(0, i) Then
        currentculture_passed += 1
      End If

    Next

    For i As Integer = 0 To 2
      If _parsePassFail(1, i) Then
        invariant_passed += 1
      End If
    Next

    ' A tie with at least one success goes to the thread culture, and the winner's Any-style
    ' result is returned. With de-DE number formats, "1,5" passes all three styles there (1.5) but
    ' only Any and Number invariantly (15), giving 1.5. "1.5" passes three times invariantly and
    ' twice under de-DE, also giving 1.5.
    If currentculture_passed > invariant_passed Then
      Return returnToCurrent_Any
    ElseIf (currentculture_passed < invariant_passed) Then
      Return returnToInvariant_Any
    ElseIf currentculture_passed > 0 Then
      Return returnToCurrent_Any
    Else
      ' When nothing parsed in either culture, the string as given is returned, not the stripped
      ' copy.
      Return NumberToTest
    End If

  End Function

#Region "Multi Language Management"

  ''' <summary>
  ''' Never throws. Failures setting the culture or the keyboard are rethrown with a translated
  ''' message and shown in a message box by the outer handler. A culture failure skips both saving
  ''' the selection and changing the keyboard. Messages come from this library's own resources,
  ''' since it is the calling assembly of Translate here.
  ''' </summary>
  Public Shared Sub initApplicationLanguage(ByVal culture As CultureInfo)

    'I wrote this function to support adding the belmemex.util  
    'to the program. The global code must reference this.
    'There should not be any code in this function
    'that is not global.

    Try
      Debug.WriteLine("About to set language...")

      'set culture
      Try
        If Not culture.Equals(CultureInfo.InvariantCulture) Or
         Not culture.IsNeutralCulture Then

          Debug.WriteLine(String.Format("Setting culture to: {0}", culture.ToString))

          'Create a specific culture, so that we can decide
          'to use a different decimal symbol than the default
          'for the selected .NET language resource.

          '*********************************************************
          'ParseNumberToInvariantCulture requires the CultureInfo
          'year values to match, therefore we will use en-US for
          'the year-month-day of all cultures.
          '*********************************************************
          Dim specific_culture As System.Globalization.CultureInfo =
          System.Globalization.CultureInfo.CreateSpecificCulture(culture.Name)
          ' CreateSpecificCulture turns a neutral name such as "de" into a specific culture such
          ' as "de-DE". useUserOverride False keeps Control Panel changes to en-US out of these
          ' formats. The thread therefore shows texts in the selected language but formats numbers
          ' and dates as en-US, e.g. 1.5 prints as "1.5" even under de-DE.
          Dim mock_calendar As CultureInfo = New CultureInfo("en-US", False)
          specific_culture.DateTimeFormat = mock_calendar.DateTimeFormat
          specific_culture.NumberFormat = mock_calendar.NumberFormat

          'Set the used CultureInfo.
          Threading.Thread.CurrentThread.CurrentUICulture =
            specific_culture

          Threading.Thread.CurrentThread.CurrentCulture =
            specific_culture

          ' Other threads get the new culture, not specific_culture, so they keep that
          ' culture's own number and date formats.
          System.Globalization.CultureInfo.DefaultThreadCurrentCulture =
            culture

          System.Globalization.CultureInfo.DefaultThreadCurrentUICulture =
            culture

        Else
          Debug.WriteLine("Skipped setting the culture because it is equal to neutral culture")
        End If

        Debug.WriteLine(String.Format("Current Thread's Culture: {0}", Threading.Thread.CurrentThread.CurrentUICulture.ToString))
        Debug.WriteLine(String.Format("Current Thread's UICulture: {0}", Threading.Thread.CurrentThread.CurrentUICulture.ToString))
        Debug.WriteLine(String.Format("Current Applications's Culture: {0}", System.Windows.Forms.Application.CurrentCulture.ToString))
      Catch ex As Exception
        Debug.DisplayError(ex, "")
        Throw New Exception(MultiLang.Translate("Could not set the Culture of the application: ") & ex.Message)
      End Try

      ' Recorded only after the thread culture was set, and its version is looked up from the
      ' loaded language file.
      _cultureSelections.SetSelectedCulture(culture)

      'Save the user's culture information
      Try
        ' Writes StartupPath\Req\AvailableLanguages.xml. A failed save is reported but does not
        ' stop the keyboard change below.
        If Not _cultureSelections.SaveLanguageFile(Application.StartupPath) Then
          MessageBox.Show(MultiLang.Translate("An error occurred while attempting to save the available languages file!"))
        End If
      Catch ex As Exception
        Debug.WriteLine("Encountered an error while writing the AvailableLanguages.xml:" & Application.StartupPath)
        Debug.DisplayError(ex, "")
        InformUser.ProgramError(MultiLang.Translate("An error occurred while attempting to save your language preference."), MultiLang.Translate("Error"))
      End Try

      'Change the current InputLanguage, this will effect the keyboard
      'layout.  The default is english and thus if the user is Russian
      'they get annoyed at having to change language settings when
      'using the system.
      Try
        SetInputLanguage(culture)
      Catch ex As Exception
        Debug.DisplayError(ex, "")
        Throw New Exception(MultiLang.Translate("Could not change the keyboard layout: ") & ex.Message)
      End Try

    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
  End Sub

  Public Shared Function GetCurrentApplicationLanguage() As CultureInfo
    Return Application.CurrentCulture
  End Function

  Public Shared Function GetCurrentThreadUICulture() As CultureInfo
    ' Reads the default for new threads, not this thread's culture; it is Nothing until
    ' SetThreadsCulture or initApplicationLanguage sets it.
    Return CultureInfo.DefaultThreadCurrentUICulture
  End Function

  Public Shared Function GetCurrentThreadCulture() As CultureInfo
    Return CultureInfo.DefaultThreadCurrentCulture
  End Function

  ''' <summary>
  ''' The last installed layout whose culture, or whose parent, equals the given culture is chosen,
  ''' e.g. the neutral "ru" selects an installed ru-RU layout. With no match the layout stays
  ''' unchanged.
  ''' </summary>
  Public Shared Sub SetInputLanguage(ByVal culture As CultureInfo)
    'Change the current InputLanguage, this will effect the keyboard
    'layout.
    For Each inlang As InputLanguage In InputLanguage.InstalledInputLanguages
      If culture.Equals(inlang.Culture) Or
        culture.Equals(inlang.Culture.Parent) Then
        InputLanguage.CurrentInputLanguage = inlang
      End If
    Next

  End Sub


  ''' <summary>
  ''' Reads rootLocation\Req\AvailableLanguages.xml, or uses an en-US default when the file is
  ''' missing. The thread culture is not changed.
  ''' </summary>
  Public Shared Sub LoadLanguageFile(ByVal rootLocation As String)
    Dim file = New belmemex.util.Language.LanguageFile
    Dim ds As DataSet = file.GetLanguageDataset(rootLocation)
    _cultureSelections.LoadLanguageFile(ds)
  End Sub


  ''' <summary>
  ''' Both numbers are cut, not rounded, to decimal_points digits before comparing, e.g. with 2
  ''' digits "1.239" and "1.231" both become 1.23 and compare equal. Flooring goes toward negative
  ''' infinity, so -1.231 becomes -1.24. A decimal_points of 0 or less compares whole numbers, and
  ''' above 9 the power of ten overflows the Integer base.
  ''' </summary>
  Public Shared Function CompareNumberString(ByVal number_one As String, ByVal number_two As String, ByVal decimal_points As Integer) As Integer
    '************************************************************
    ' Returns 0 if number_one is equal to number_two at the specified decimal point.
    ' Returns 1 if number_one is greater than number_two at the specified decimal point.
    ' Returns -1 if number_one is less than number_two at the specified decimal point.
    '************************************************************

    '************************************************************
    ' Format the mask string based on the number of decimal points.
    ' Set the number base.
    '************************************************************

    Dim decMask As String = "0"
    Dim dblNumberBase As Integer = 1
    If (decimal_points > 0) Then
      decMask = "0."
      For i As Integer = 0 To decimal_points - 1
        decMask &= "#"
      Next i
      dblNumberBase = Math.Pow(10, decimal_points)
    End If

    '***********************************************************
    ' Parse the Strings to Numbers
    '************************************************************
    Dim number_one_double As Double = ParseNumberToInvariantCulture(number_one)
    ' A string that parses in neither culture comes back unchanged, and its conversion to Double
    ' here can throw.
    Dim number_two_double As Double = ParseNumberToInvariantCulture(number_two)

    '************************************************************
    ' Converts the specified value to the next smaller decimal place.
    '************************************************************
    number_one_double = Math.Floor(number_one_double * dblNumberBase) / dblNumberBase
    number_two_double = Math.Floor(number_two_double * dblNumberBase) / dblNumberBase

    '************************************************************
    ' Format using the mask and compare using invariant culture
    ' means using the period as the decimal mark, not the coma.
    '************************************************************
    Dim number_one_string As String = number_one_double.ToString(decMask)
    Dim number_two_string As String = number_two_double.ToString(decMask)

    '************************************************************
    ' Compare the string results as numbers.
    '************************************************************
    Return Double.Parse(number_one_string).CompareTo(Double.Parse(number_two_string))

  End Function
#End Region

  ''' <summary>
  ''' Replacing it swaps the selection and the available languages for every shared member at once.
  ''' </summary>
  Public Shared Property CultureSelections As Language.CultureSelections
    Get
      Return MultiLang._cultureSelections
    End Get
    Set(value As Language.CultureSelections)
      MultiLang._cultureSelections = value
    End Set
  End Property
End Class

'***************************************************************
'How to use TranslateDataset with opt-out param:
'==> First, create a list of (tableName, columns to be translated).
'==> Then call the following:
'     Dim ts As List(Of belmemex.util.TranslateDatasetOptOut) = New List(Of belmemex.util.TranslateDatasetOptOut)
'    Dim tran As belmemex.util.TranslateDatasetOptOut = New belmemex.util.TranslateDatasetOptOut
'    tran.tableName = "MulType"
'    tran.columns.Add("Name")ts.Add(tran)
'    Dim tran As belmemex.util.TranslateDatasetOptOut = New belmemex.util.TranslateDatasetOptOut  
'    tran.tableName = "OPP_AVAIL"
'    tran.columns.Add("RULE_GRP_DISP")
'    tran.columns.Add("OPP_OFRD_PROD")
'    tran.columns.Add("OPP_OFRD_ACTV")
'    ts.Add(tran)
'    belmemex.util.MultiLang.TranslateDataset(Me.m_DsSpreads, ts
'***************************************************************
Public Class TranslateDatasetOptOut
  ''' <summary>
  ''' Name of a DataTable in the dataset. Entries whose table or column is missing are ignored.
  ''' </summary>
  Public tableName As String
  Public columns As List(Of String) = New List(Of String)
End Class
