' Adds to the dataset an OrgSite value and a routine that seeds one new row in each of the
' StationTester and SystemPrefs tables.
Imports System.Xml.Serialization

Partial Public Class SystemPreferencesDS

    Private _orgSite As String

    Public Property OrgSite() As String
        Get
            Return _orgSite
        End Get
        Set(ByVal value As String)
            _orgSite = value
        End Set
    End Property

    Public Sub InitializeData()
        Try
            StationTester.Rows.Add(StationTester.NewStationTesterRow())
            SystemPrefs.Rows.Add(SystemPrefs.NewSystemPrefsRow())

            ' Marks the seeded rows as unchanged, so they don't count as pending additions.
            AcceptChanges()
        Catch ex As Exception
            ' Failures are reported here and not rethrown, so the caller carries on.
            Call Debug.DisplayError(ex, "Error initializing the data for System Settings")
        End Try

    End Sub

End Class
