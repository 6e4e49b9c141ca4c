Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection

''' <summary>
''' Holds the station's preferences, read from SystemPreferences.spf next to the UI component
''' assembly.
''' </summary>
Public Class SystemPreferences

    Private _systemPrefsDS As SystemPreferencesDS


    Private _uiRef As Object
    Private agentOrgSite As String

    Public Sub New(ByRef uiReference As Object, ByVal agentOrgSite As String)
        'Make sure to set the internal uiReference first as it is used in the LoadSystemPreferences function
        _uiRef = uiReference
        Me.agentOrgSite = agentOrgSite
        Me.LoadSystemPreferences(agentOrgSite)
    End Sub

    ''' <summary>
    ''' On failure the error is only logged and _systemPrefsDS keeps its previous value. If it is
    ''' still Nothing, the SystemPrefsDS getter tries the load again.
    ''' </summary>
    Public Sub LoadSystemPreferences(ByVal agentOrgSite As String)
        Try
            Debug.WriteLine("Loading System Preferences...")
            'if we are in standalone or the file doesn't exist we want to load the application defaults since that is the same as the per user settings for system prefs for this application.
            _systemPrefsDS = GetSystemPreferences(agentOrgSite)
            Debug.Write("Loaded.")
        Catch ex As Exception
            Debug.DisplayError(ex)
        End Try
    End Sub

    Public Function GetSystemPreferences(ByVal org_site As String) As SystemPreferencesDS
        Dim sysPrefs As New SystemPreferencesDS
        ' _uiRef is typed Object, so this call is resolved at run time.
        Dim prefsFilePath As String = Path.Combine(_uiRef.getComponentAssemblyLocation("UI"), "SystemPreferences.spf")

        If (File.Exists(prefsFilePath)) Then
            Try
                ' Only XmlException is caught here. Other read errors propagate to
                ' LoadSystemPreferences. After a parse error, FillInMissingSysData fills any
                ' tables left empty with defaults.
                sysPrefs.ReadXml(prefsFilePath)
            Catch ex As System.Xml.XmlException
                Debug.DisplayError(ex)
                InformUser.ProgramError(MultiLang.Translate("Due to an operating system conflict or security changes, the system preferences have been reset to their default settings."),
                                        MultiLang.Translate("Error"))
            End Try
        Else
            'If the file doesn't exist, then create the file with the default preferences.
            sysPrefs = New SystemPreferencesDS
            ' Nothing is written to disk here; the file appears only when SaveSystemPreferences
            ' runs. InitializeData must come before the migration, which writes into
            ' StationTester.Rows(0).
            sysPrefs.InitializeData()
            sysPrefs.AcceptChanges()
            '
            ' -- Begin logic to handle the migration from the old file for system settings to the new file for system settings
            '
            ' Convert user level preferences to system level preferences from the previous version if they exist.
            CheckForAndLoadPreviousSystemSettings(sysPrefs)

        End If

        ' OrgSite is set after the fill, so the default fill cannot replace it.
        sysPrefs = FillInMissingSysData(sysPrefs)
        ' This was added to aid in product kit functionality and should be set on every getSystem preferences call to get the current org site being used.
        sysPrefs.OrgSite = org_site

        ' Also updates the cached copy when this function is called directly.
        _systemPrefsDS = sysPrefs

        Return sysPrefs
    End Function

    ''' <summary>
    ''' Errors are logged and the dataset is returned as far as it was filled. AcceptChanges keeps
    ''' the filled defaults from showing as pending changes.
    ''' </summary>
    Private Function FillInMissingSysData(ByVal systemPrefs As SystemPreferencesDS) As SystemPreferencesDS
        Try
            Dim prefsDefaultsDS As New SystemPreferencesDS
            prefsDefaultsDS.InitializeData()

            'Fill in missing settings with defaults.
            DatasetDataPopulateHelper.IterateAndFill(prefsDefaultsDS, systemPrefs)
            systemPrefs.AcceptChanges()
        Catch ex As Exception
            Debug.DisplayError(ex, "Error when attempting to fill in missing data for the preferences: FillInMissingData")
        End Try
        Return systemPrefs
    End Function

    ''' <summary>
    ''' Values are written into settings as they are read, so a failure part-way through keeps the
    ''' ones already migrated.
    ''' </summary>
    Private Sub CheckForAndLoadPreviousSystemSettings(ByRef settings As SystemPreferencesDS)
        Try
            'Firstly load the path to any existing user.cfg file. 
            Dim userCfgFilePath As String = Path.Combine(_uiRef.getComponentAssemblyLocation("UI"), "usercfg.xml")
            If (File.Exists(userCfgFilePath)) Then
                'Now lookup and handle migrating each piece of data to the new system settings file.

                'We need to reload the usercfg data into a temp dataset here and pass it into the migration logic to migrate the data as we are migrating settings 1 by 1.
                Dim usercfg As DataSet = New DataSet
                usercfg.ReadXml(userCfgFilePath)

                '
                ' Begin migration logic
                '

                ' -- station_tester_table migration
                If (usercfg.Tables.Contains("station_tester_search_prefs")) Then
                    'if the table doesn't exist then skip this next section.
                    Dim rows() As DataRow = usercfg.Tables("station_tester_search_prefs").Select
                    'If a value exists then that value will mean that this data is from the usercfg.xml file and we should handle migration.
                    If (rows.Length > 0) Then
                        ' Only the first row of the old file is migrated.
                        Dim row As DataRow = rows(0)
                        Dim sysPREFS As SystemPreferencesDS.StationTesterRow = settings.StationTester.Rows(0)
                        ' A property passed ByRef is copied back after the call, so each row value
                        ' that is present overwrites the default.
                        DatasetDataPopulateHelper.SetValueIfExisting(row, "id_partial_search", sysPREFS.IdPartialSearch)
                        DatasetDataPopulateHelper.SetValueIfExisting(row, "name_partial_search", sysPREFS.NamePartialSearch)
                        DatasetDataPopulateHelper.SetValueIfExisting(row, "allow_partial_search", sysPREFS.AllowPartialSearch)
                        DatasetDataPopulateHelper.SetValueIfExisting(row, "site_code", sysPREFS.DefaultSiteCode)
                        DatasetDataPopulateHelper.SetValueIfExisting(row, "onscreen_keyboard", sysPREFS.DisplayOnScreenKeyboard)

                        settings.AcceptChanges()


                    End If
                End If

            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "--- Error in CheckForAndLoadPreviousSystemSettings ---")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the preferences (by default saves the preferences of the standalone app to the location where they are loaded)
    ''' </summary>
    Public Sub SaveSystemPreferences()
        Try
            If _uiRef.activeSelection.appMode = AppMode.StandAlone Then
                Dim prefsFilePath As String = Path.Combine(_uiRef.getComponentAssemblyLocation("UI"), "SystemPreferences.spf")
                _systemPrefsDS.WriteXml(prefsFilePath)
            Else
                Dim prefsFilePath As String = Path.Combine(_uiRef.getComponentAssemblyLocation("UI"), "SystemPreferences.spf")
                _systemPrefsDS.WriteXml(prefsFilePath)
            End If
        Catch ex As Exception
            Debug.DisplayError(ex)
            ' The original exception is only logged and is not attached to this one.
            Throw New Exception(MultiLang.Translate("Unable to save the system preferences."))
        End Try
    End Sub

    Public ReadOnly Property SystemPrefsDS As SystemPreferencesDS
        Get
            ' Lazily reloads if construction or an earlier load left the cache empty.
            If (_systemPrefsDS Is Nothing) Then
                LoadSystemPreferences(agentOrgSite)
            End If
            Return _systemPrefsDS
        End Get
    End Property

End Class
