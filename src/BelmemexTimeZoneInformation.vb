' Converts dates between UTC and a chosen time zone, formats them for display and stores the
' chosen zone in the agent preferences. A shared UI object, set through Init or SetUiRef, supplies
' the format settings, the zone options and the preferences, so it must be set before any member
' that reads it is called. The zone is held in one shared field: CurrentTimeZone fills it on first
' read through TimeZoneHelper.GetSelectedTimeZone, and SaveTimeZoneInformation copies it into the
' first preferences row. The instance methods keep no state of their own and convert through
' CurrentTimeZone, so every instance sees the same zone.
Imports System.Collections.ObjectModel

Public Class BelmemexTimeZoneInformation
    ''' <summary>
    ''' Typed as Object, so calls such as ui.TimeZone.UseLocal and ui.DateTimeFormat are late-bound,
    ''' resolved at run time, and need Option Strict Off.
    ''' </summary>
    Private Shared ui As Object
    Private Shared _selectedTimeZone As TimeZoneInfo
    Private _id As String

    ''' <summary>
    ''' Throws when uiRef is Nothing; otherwise the new reference replaces the old one for every
    ''' later shared call.
    ''' </summary>
    Public Shared Sub Init(ByRef uiRef As Object, Optional loadPath As String = Nothing)
        If uiRef Is Nothing Then
            Throw New ArgumentNullException("UI Cannot be null when assigning it to TimeZoneInformation")
        End If
        ui = uiRef
    End Sub

    ''' <summary>
    ''' Setting Nothing makes the next read of CurrentTimeZone load the zone from the preferences
    ''' again.
    ''' </summary>
    Public Shared Property SelectedTimeZone As TimeZoneInfo
        Get
            Return _selectedTimeZone
        End Get
        Set(ByVal value As TimeZoneInfo)
            _selectedTimeZone = value
        End Set
    End Property


    Public Shared ReadOnly Property CurrentTimeZone As TimeZoneInfo
        Get
            ' Lazy load: the first read after startup, or after SelectedTimeZone is set to
            ' Nothing, takes the zone from the preferences row, or else the machine's local zone.
            ' Later reads return the cached value.
            If _selectedTimeZone Is Nothing Then
                _selectedTimeZone = TimeZoneHelper.GetSelectedTimeZone(ui)
            End If
            Return _selectedTimeZone
        End Get
    End Property

    Public Shared Function GetTimeZoneByName(ByVal name As String) As TimeZoneInfo
        ' The name is passed on as a system zone id, so a display name such as the one shown to
        ' users will not be found.
        Return FindSystemTimeZoneById(name)
    End Function

    Public Shared Function FindSystemTimeZoneById(ByVal id As String) As TimeZoneInfo
        Return TimeZoneInfo.FindSystemTimeZoneById(id)
    End Function

    Private Shared Function GetTimeZones() As ReadOnlyCollection(Of TimeZoneInfo)
        Return TimeZoneInfo.GetSystemTimeZones()
    End Function

    Public Shared Sub SetUiRef(ByRef uiRef As Object)
        Init(uiRef, Nothing)
    End Sub

    Public Function FromUniversalTime(ByVal utc As Date) As Date
        Return FromUtc(utc)
    End Function

    Public Function ToUniversalTime(ByVal localtime As Date) As Date
        Return ToUtc(localtime)
    End Function

    ''' <summary>
    ''' If sourceTime.Kind is Local, sourceTZ must be the local zone; otherwise
    ''' TimeZoneInfo.ConvertTime throws ArgumentException.
    ''' </summary>
    Public Shared Function convertDateTime(sourceTime As DateTime, ByRef sourceTZ As TimeZoneInfo, ByRef destTZ As TimeZoneInfo) As DateTime
        Dim retVal As DateTime
        retVal = TimeZoneInfo.ConvertTime(sourceTime, sourceTZ, destTZ)
        Return retVal
    End Function

    Public Shared Function ConvertDateTimeToUtc(ByVal sourceDT As DateTime, ByVal sourcetz As TimeZoneInfo) As DateTime
        Dim dateTimenotAware As DateTime
        ' Resetting Kind to Unspecified stops ConvertTimeToUtc from throwing on a value marked
        ' Local. The ticks are then read as sourcetz time and shifted into UTC.
        dateTimenotAware = New DateTime(sourceDT.Ticks, DateTimeKind.Unspecified)
        ' Example: 10:00 with sourcetz at UTC+2 and no daylight saving in effect comes back as
        ' 08:00 UTC.
        Return TimeZoneInfo.ConvertTimeToUtc(dateTimenotAware, sourcetz)
    End Function

    ''' <summary>
    ''' Ignores the selected zone: DateTime.ToUniversalTime reads an Unspecified value as
    ''' machine-local time and returns a Utc value unchanged.
    ''' </summary>
    Public Shared Function ConvertDateTimeToUtc(ByVal sourceDT As DateTime) As DateTime
        Return sourceDT.ToUniversalTime()
    End Function

    Public Shared Function FormatDisplayDateTime(ByVal SourceDT As DateTime, clsDTFormat As Object) As String
        ' clsDTFormat is late-bound. Only the first entry of DatePattern and of TimePattern is
        ' used. The date follows the current culture, while the time here uses the invariant
        ' culture.
        If clsDTFormat.UseLocal = False Then
            Return SourceDT.ToString(clsDTFormat.DatePattern(0)) + " " + SourceDT.ToString(clsDTFormat.TimePattern(0), System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return SourceDT.ToShortDateString + " " + SourceDT.ToLongTimeString
        End If
    End Function

    Public Shared Function FormatDisplayDateTimeSplit(ByVal SourceDT As DateTime, clsDTFormat As Object) As String()
        ' A two-element array, with the date at index 0 and the time at index 1.
        Dim s(1) As String
        If clsDTFormat.UseLocal = False Then
            s(0) = SourceDT.ToString(clsDTFormat.DatePattern(0))
            s(1) = SourceDT.ToString(clsDTFormat.TimePattern(0))
        Else
            s(0) = SourceDT.ToShortDateString
            s(1) = SourceDT.ToLongTimeString
        End If

        Return s
    End Function

    Public Shared Function ConvertAndFormatDisplayDateTime(ByVal GMT_DT As DateTime) As String
        Dim rDateTime As DateTime
        ' Because UseLocal and tzName come late-bound from ui.TimeZone, the overload is chosen at
        ' run time, and the three-argument (Boolean, Object, DateTime) form matches.
        rDateTime = convertDateTime(ui.TimeZone.UseLocal, ui.TimeZone.tzName, GMT_DT)
        Return FormatDisplayDateTime(rDateTime, ui.DateTimeFormat)
    End Function

    ''' <summary>
    ''' Formats the value exactly as given. No zone conversion is done, despite the parameter name.
    ''' </summary>
    Public Shared Function FormatDisplayDateTime(ByVal gmtDate As DateTime) As String
        Return FormatDisplayDateTime(gmtDate, ui.DateTimeFormat)
    End Function

    Public Shared Function convertDateTime(ByVal GMT_DT As DateTime) As DateTime
        ' Member lookup through late binding ignores case, so timezone and uselocal reach the same
        ' members as TimeZone and UseLocal.
        Return convertDateTime(ui.timezone.uselocal, ui.timezone.tzname, GMT_DT)
    End Function

    ''' <summary>
    ''' When UseLocal is True, tzName is ignored and CurrentTimeZone is used instead, which loads
    ''' the saved zone from the preferences if none has been set or loaded yet.
    ''' </summary>
    Public Shared Function convertDateTime(ByVal UseLocal As Boolean, tzName As Object, ByVal GMT_DT As DateTime) As DateTime
        If UseLocal = True Then
            ' The value passes through General.convertTestDateTime and DateTime.Parse before
            ' conversion. ConvertTimeFromUtc accepts Utc or Unspecified kinds and reads the ticks
            ' as UTC. For example, 12:00 into a UTC+1 zone gives 13:00.
            Return TimeZoneInfo.ConvertTimeFromUtc(DateTime.Parse(General.convertTestDateTime(GMT_DT, 0)), CurrentTimeZone)
        End If
        ' tzName must be a system zone id; an unknown id makes FindSystemTimeZoneById throw
        ' TimeZoneNotFoundException.
        Return TimeZoneInfo.ConvertTimeFromUtc(DateTime.Parse(General.convertTestDateTime(GMT_DT, 0)), TimeZoneInfo.FindSystemTimeZoneById(tzName))
    End Function

    ''' <summary>
    ''' The ui parameter hides the shared field. Despite the selected-zone machinery, the conversion
    ''' here uses the machine's TimeZoneInfo.Local. Any exception returns the input string
    ''' unchanged, so callers cannot tell a failure from success.
    ''' </summary>
    Public Shared Function get_DisplayDTForGMT_Event_UseLocal(ByVal ui As Object, ByVal gmtEvent As String) As String
        Dim returnDTString As String
        Try
            Dim tempDTevent As Date
            tempDTevent = General.convertTestDateTime(gmtEvent, 0)
            returnDTString = BelmemexTimeZoneInformation.FormatDisplayDateTime(TimeZoneInfo.ConvertTimeFromUtc(General.convertTestDateTime(tempDTevent, 0), TimeZoneInfo.Local), ui.DateTimeFormat)
            Return returnDTString
        Catch ex As Exception
            Return gmtEvent
        End Try
    End Function

    Public Shared Sub SaveTimeZoneInformation(ByRef uiRef As Object)
        '/
        '///Save the selected timezone into the AgentPreferences (InMemoryDS).
        '/

        Dim ba As AgentPreferences = CType(uiRef.AgentPreferences, AgentPreferences)
        ' Only one selection row is kept. It is created when the table is empty and otherwise
        ' overwritten in place.
        If ba.TimezoneSelection.Rows.Count = 0 Then
            Dim tz As AgentPreferences.TimezoneSelectionRow = ba.TimezoneSelection.NewTimezoneSelectionRow
            With tz
                ' Reads the field directly, not CurrentTimeZone, so a zone must already have been
                ' set or loaded; a Nothing field throws here.
                .Id = _selectedTimeZone.Id
                .DaylightName = _selectedTimeZone.DaylightName
                .DisplayName = _selectedTimeZone.DisplayName
                .BaseUtcOffset = _selectedTimeZone.BaseUtcOffset
                .StandardName = _selectedTimeZone.StandardName
                .SupportsDaylightSavingTime = _selectedTimeZone.SupportsDaylightSavingTime
            End With
            ba.TimezoneSelection.Rows.Add(tz)
        Else
            Dim tz As AgentPreferences.TimezoneSelectionRow = ba.TimezoneSelection(0)
            With tz
                .Id = _selectedTimeZone.Id
                .DaylightName = _selectedTimeZone.DaylightName
                .DisplayName = _selectedTimeZone.DisplayName
                .BaseUtcOffset = _selectedTimeZone.BaseUtcOffset
                .StandardName = _selectedTimeZone.StandardName
                .SupportsDaylightSavingTime = _selectedTimeZone.SupportsDaylightSavingTime
            End With
        End If

        ' Marks the preferences rows as unchanged in memory; nothing is written to disk by this
        ' method.
        ba.AcceptChanges()
    End Sub

    Public Function ToUtc(ByVal dateTime As Date) As Date
        ' Throws ArgumentException if dateTime.Kind is Utc or Local and does not match
        ' CurrentTimeZone.
        Return TimeZoneInfo.ConvertTimeToUtc(dateTime, CurrentTimeZone)
    End Function

    Public Function FromUtc(ByVal dateTime As Date) As Date
        ' Throws ArgumentException when dateTime.Kind is Local and CurrentTimeZone is not the
        ' local zone; Utc and Unspecified values are read as UTC.
        Return TimeZoneInfo.ConvertTimeFromUtc(dateTime, CurrentTimeZone)
    End Function

    ''' <summary>
    ''' Public entry to the private wrapper, returning the zones registered on this machine.
    ''' </summary>
    Public Shared Function GetSystemTimeZones() As ReadOnlyCollection(Of TimeZoneInfo)
        Return GetTimeZones()
    End Function
End Class
