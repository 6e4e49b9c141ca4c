' The calling program's own objects that the library's forms and controls call late-bound: its UI
' object (active selection, open forms, display formats) and its pdo (one asset and its last tests).
Public Class CallerUI
    Public activeSelection As New selection.ActiveSelection
    Public RunningInSimplified As Boolean = False
    Public TimeZone As New selection.TimeZone With {.tzName = "UTC", .UseLocal = "False"}
    Public DateTimeFormat As New CallerDateTimeFormat
    Public OpenForms As New List(Of Windows.Forms.Form)

    Public Sub New()
        activeSelection.asset.asset_UUID = "3f1c2a9e-0b7d-4e52-9a61-5d2f8c4b7e10"
        activeSelection.asset.asset_org_site = "SITE1"
        BelmemexTimeZoneInformation.Init(Me)
    End Sub

    Public ReadOnly Property openformdata() As CallerUI
        Get
            Return Me
        End Get
    End Property

    Public Sub addform(ByVal form As Windows.Forms.Form)
        OpenForms.Add(form)
    End Sub

    Public Sub CloseFormForGood(ByVal key As Integer)
        OpenForms.RemoveAll(Function(f) f.GetHashCode = key)
    End Sub

    ''' <summary>
    ''' Shows one of the library's asset controls on a BelmemexForm for the active asset, closes the
    ''' form and answers what the control displayed.
    ''' </summary>
    Public Shared Function ShowOnForm(ByVal refs As ReferenceObjects, ByVal control As Object) As String
        Using form As New BelmemexForm(refs, False)
            form.Text = "Asset status"
            form.Controls.Add(control)
            control.Initialize(refs, Nothing)
            form.Show()
            Windows.Forms.Application.DoEvents()
            Dim shown As String = control.Controls(0).Text.Replace(Environment.NewLine, "")
            form.Close()
            Return shown
        End Using
    End Function
End Class

Public Class CallerDateTimeFormat
    Public UseLocal As Boolean = False
    Public DatePattern() As String = {"yyyy-MM-dd"}
    Public TimePattern() As String = {"HH:mm"}
End Class

Public Class CallerPdo
    Public Function getAssetsList(ByVal site As String, ByVal asset_uuid As String) As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("asset").Columns.Add("asset_UUID")
        ds.Tables("asset").Rows.Add(asset_uuid)
        Return ds
    End Function

    Public Function getAssetLastTestDateByHealthLevel(ByVal latest As Boolean, Optional ByVal site As Object = Nothing, Optional ByVal asset_ds As DataSet = Nothing) As DataSet
        Dim ds As New DataSet
        Dim table As DataTable = ds.Tables.Add("q_belmemex_last_test_date_by_asset_health")
        table.Columns.Add("asset_UUID") : table.Columns.Add("belmemex_tech_class_id") : table.Columns.Add("Latest_Test_Date")
        table.Rows.Add(asset_ds.Tables(0).Rows(0)("asset_UUID"), "2", "2024-03-05 10:20:30.000")
        Return ds
    End Function
End Class
