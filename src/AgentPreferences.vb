' Seeds a fresh preferences dataset with starting rows: one timezone row copied from the machine's
' local zone, one system row holding a default save folder under the user's Documents directory,
' three energy-profile rows tagged default, existing and replacement, and one blank row each for
' search options and test selection. InitializeData expects empty tables, since it reaches new
' rows by position, and ends by accepting changes so the seeded rows count as the baseline rather
' than as pending edits.
Option Strict On
Option Explicit On

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Partial Public Class AgentPreferences

    ''' <summary>
    ''' AgentUUID starts as an empty string while AgentOrgSite starts as Nothing, so callers must
    ''' test the two differently to tell whether a value is unset.
    ''' </summary>
    Public Property AgentUUID As String = ""
    Public Property AgentOrgSite As String

    ''--------------------------------------------------------------------------------------
    ''' <summary>Initializes the user preferences with default values.</summary>
    ''--------------------------------------------------------------------------------------
    Public Sub InitializeData()
        ' Any failure is passed to Debug.DisplayError and not rethrown, so rows added before the
        ' failure stay in their tables and AcceptChanges is never reached.
        Try
            '--------------------------------------------------------------------------------------
            ' add a record for Timezones
            '--------------------------------------------------------------------------------------
            Dim timezoneRow As TimezoneSelectionRow = Me.TimezoneSelection.NewTimezoneSelectionRow
            Dim localTimezone As TimeZoneInfo = TimeZoneInfo.Local
            With timezoneRow
                .BaseUtcOffset = localTimezone.BaseUtcOffset
                .DaylightName = localTimezone.DaylightName
                .DisplayName = localTimezone.DisplayName
                .Id = localTimezone.Id
                .StandardName = localTimezone.StandardName
                ' CStr turns the Boolean into the text "True" or "False", because this column
                ' holds a string.
                .SupportsDaylightSavingTime = CStr(localTimezone.SupportsDaylightSavingTime)
            End With
            Me.TimezoneSelection.Rows.Add(timezoneRow)

            '--------------------------------------------------------------------------------------
            ' add a default Data Save location
            '--------------------------------------------------------------------------------------
            Me.System.Rows.Add(Me.System.NewSystemRow)
            ' Rows(0) is the row just added only if the System table was empty; Global is needed
            ' because Me.System, the table, hides the System namespace here.
            Me.System.Rows(0).Item("DefaultSaveLocation") = Global.System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "BelmeMex Corporation")

            '--------------------------------------------------------------------------------------
            ' add additional rows for Energy Preference
            '--------------------------------------------------------------------------------------
            Me.EnergyProfile.Rows.Add(Me.EnergyProfile.NewEnergyProfileRow)
            Me.EnergyProfile.Rows.Add(Me.EnergyProfile.NewEnergyProfileRow)
            Me.EnergyProfile.Rows.Add(Me.EnergyProfile.NewEnergyProfileRow)
            ' Positions 0 to 2 match the three rows just added only when EnergyProfile started
            ' empty.
            Me.EnergyProfile.Item(0).AssetTypeStatus = "default"
            Me.EnergyProfile.Item(1).AssetTypeStatus = "existing"
            Me.EnergyProfile.Item(2).AssetTypeStatus = "replacement"

            '--------------------------------------------------------------------------------------
            ' add a record for search options
            '--------------------------------------------------------------------------------------
            Me.SearchOptions.Rows.Add(Me.SearchOptions.NewRow())

            '--------------------------------------------------------------------------------------
            ' add a record for test selection
            '--------------------------------------------------------------------------------------
            Me.TestSelection.Rows.Add(Me.TestSelection.NewRow())

            '--------------------------------------------------------------------------------------
            ' Accept all of the changes to the data.
            '--------------------------------------------------------------------------------------
            AcceptChanges()

        Catch ex As Exception
            Debug.DisplayError(ex, "Error initializing the data for UserPreferences")
        End Try

    End Sub    'InitializeData

End Class
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
