' The agent preferences dataset and the time-zone selection stored in it.
' Shares the time-zone settings' shared state, so runs apart from the other class that does.
<Collection("Shared time zone")>
Public Class PreferencesTests

    Public Class CallerUI
        ''' <summary>
        ''' The time-zone code receives this object and takes the preferences from this property.
        ''' </summary>
        Public Property AgentPreferences As AgentPreferences
    End Class

    <Fact>
    Public Sub InitializeDataGivesDefaultRowsAllAccepted()
        Dim prefs As New AgentPreferences
        ' Fills each table with one row, except the energy profile, which gets three rows; the
        ' changes are then accepted, so HasChanges is False.
        prefs.InitializeData()

        Assert.Equal(1, prefs.TimezoneSelection.Count)
        Assert.Equal(TimeZoneInfo.Local.Id, prefs.TimezoneSelection(0).Id)
        Assert.Equal(1, prefs.System.Count)
        Assert.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), prefs.System(0).DefaultSaveLocation)
        Assert.Equal(New String() {"default", "existing", "replacement"}, prefs.EnergyProfile.Select(Function(r) r.AssetTypeStatus).ToArray())
        Assert.Equal(1, prefs.SearchOptions.Count)
        Assert.Equal(1, prefs.TestSelection.Count)
        Assert.False(prefs.HasChanges())
    End Sub

    <Fact>
    Public Sub WrittenPreferencesReadBackIntoNewDataset()
        Dim prefs As New AgentPreferences
        prefs.InitializeData()
        Dim sw As New StringWriter
        ' The schema is written too, so the fresh dataset reads each column back with its type,
        ' such as the UTC offset.
        prefs.WriteXml(sw, XmlWriteMode.WriteSchema)

        Dim back As New AgentPreferences
        back.ReadXml(New StringReader(sw.ToString()))
        Assert.Equal(prefs.TimezoneSelection(0).BaseUtcOffset, back.TimezoneSelection(0).BaseUtcOffset)
        Assert.Equal(prefs.System(0).DefaultSaveLocation, back.System(0).DefaultSaveLocation)
        Assert.Equal("replacement", back.EnergyProfile(2).AssetTypeStatus)
    End Sub

    <Fact>
    Public Sub SaveTimeZoneInformationStoresChosenZoneInRowZero()
        Dim ui As New CallerUI With {.AgentPreferences = New AgentPreferences}
        ui.AgentPreferences.InitializeData()
        ' This sets shared state, which is why the class runs in the "Shared time zone"
        ' collection.
        BelmemexTimeZoneInformation.SelectedTimeZone = TimeZoneInfo.FindSystemTimeZoneById("America/New_York")

        ' The chosen zone replaces the local zone in the single existing row, so the count stays
        ' at one.
        BelmemexTimeZoneInformation.SaveTimeZoneInformation(ui)

        Assert.Equal(1, ui.AgentPreferences.TimezoneSelection.Count)
        Assert.Equal("America/New_York", ui.AgentPreferences.TimezoneSelection(0).Id)
        Assert.Equal("America/New_York", TimeZoneHelper.GetSelectedTimeZone(ui).Id)

        ' With no zone chosen yet, a conversion to the local setting uses the saved zone.
        BelmemexTimeZoneInformation.Init(ui)
        ' The shared choice is cleared after Init, so the conversion must fall back to the zone
        ' saved in the preferences.
        BelmemexTimeZoneInformation.SelectedTimeZone = Nothing
        ' Noon UTC on 15 January is 7:00 in New York, which is UTC-5 in winter.
        Assert.Equal(#1/15/2024 7:00:00 AM#, BelmemexTimeZoneInformation.convertDateTime(True, Nothing, #1/15/2024 12:00:00 PM#))
    End Sub

End Class
