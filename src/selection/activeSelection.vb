' Holds the session-wide UI selection: the current agent, site, segment, asset, test and historian
' choices, along with version, subscription and selection-mode settings. ActiveSelection creates
' one instance of each aggregated holder when it is constructed, so those fields start non-null,
' and the other classes here are plain field holders filled by callers. IsInternal and
' IsValidation read the first row of the "app_use" table in AppSecurity, so that DataSet must be
' loaded before either property is read. Asset and Segment offer shallow copies through
' MemberwiseClone.
Namespace selection

Public Class ActiveSelection
    ''' <summary>
    ''' UISelectionMode is never initialized, so it starts at 0, which is SingleSelect.
    ''' </summary>
    Enum UISelectionType
        SingleSelect = 0
        MultiSelect = 1
    End Enum
    ''' <summary>
    ''' _DBVersion starts with a built-in value that DBVersion can overwrite, while the other
    ''' version strings start empty until a caller sets them.
    ''' </summary>
    Private _DBVersion As String = "1040.036.029"
    Private _MinimumSupportedDBVersion As String = ""
    Private _MinimumSupportedMCEGoldVersion As String = ""
    Private _requiredServerVersion As String = ""

    Public CurrentDBVersion As String
    ''' <summary>
    ''' AppSecurity starts empty, so IsInternal and IsValidation throw until a table named "app_use"
    ''' with at least one row has been added.
    ''' </summary>
    Public AppSecurity As New DataSet
    Public EnterpriseID As Integer
    Public BasePath As String
    Public calPath As String
    Public initialLogFileName As String = ""
    Public actualLogFileTime As String = ""
    Public spVersion As String = ""
    Public srVersion As String = ""
    Public UISelectionMode As UISelectionType
    Public UIMultiSelectionDataSet As New DataSet
    Public selectedNode As TreeNode
    Public appMode As AppMode
    Public appModeText As String
    Public belmemexLogonSiteList As DataSet
    ''' <summary>
    ''' Each aggregated holder is created once per ActiveSelection, so callers can write their
    ''' fields without null checks; agentrights is separate from agent.rights, which starts as
    ''' Nothing.
    ''' </summary>
    Public agent As New Agent
    Public agentrights As New belmemex.util.authorization.AgentRights
    Public site As New Site
    Public segment As New Segment
    Public eac As New EAC
    Public asset As New Asset
    Public testHistory As New TestHistoryData
    Public test As New Test

    Public ReportItems_DragDrop As New ReportItems_DragDrop
    Public historian As New historian
    Public hardWare As New Hardware

    Public TechComponent As New DataSet
    Private _nodeType As String = ""
    Private _isPractice As Byte
    Private _isEACEnabled As Boolean
    Private _eacOnPremEndDate As Date
    Public MCEGoldPasswordReq As passwordRequirements
    Public assetsList As DataSet
    Public dsServerProbes As DataSet
    Public LOGIN_AUTHENTICATION_MODE As Integer = 0
    Public sessionID As String
    Public Const pdoDSCallSize As Integer = 30
    Public IsCompressed As Boolean = True

    Public WSHTTPAddress As String = "http://service.example:10025/MCEGoldService.asmx"
    Public Property RequiredServerVersion() As String
        Get
            Return _requiredServerVersion
        End Get
        Set(ByVal value As String)
            _requiredServerVersion = value
        End Set
    End Property
    Public Property MinimumSupportedMCEGoldVersion() As String
        Get
            Return _MinimumSupportedMCEGoldVersion
        End Get
        Set(ByVal value As String)
            _MinimumSupportedMCEGoldVersion = value
        End Set
    End Property
    Public Property MinimumSupportedDBVersion() As String
        Get
            Return _MinimumSupportedDBVersion
        End Get
        Set(ByVal value As String)
            _MinimumSupportedDBVersion = value
        End Set
    End Property
    Public Property DBVersion() As String
        Get
            Return _DBVersion
        End Get
        Set(ByVal value As String)
            _DBVersion = value
        End Set
    End Property
    Public ReadOnly Property IsInternal() As Boolean
        Get
            ' Item returns Object, so the comparison is late-bound, and any nonzero value, not
            ' just 1, counts as True.
            If AppSecurity.Tables("app_use").Rows(0).Item("internal") = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property IsValidation() As Boolean
        Get
            If AppSecurity.Tables("app_use").Rows(0).Item("validation") = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public Property isEACEnabled() As Boolean
        Get
            Return _isEACEnabled
        End Get
        Set(ByVal value As Boolean)
            _isEACEnabled = value
        End Set
    End Property
    Public Property eacOnPremEndDate() As Date
        Get
            Return _eacOnPremEndDate
        End Get
        Set(ByVal value As Date)
            _eacOnPremEndDate = value
        End Set
    End Property
    
    ''' <summary>
    ''' Counts whole days, truncated toward zero: an end date 10 days 20 hours away gives 10, the
    ''' final day gives 0, and a past date gives a negative number. Date subtraction ignores Kind,
    ''' so _eacOnPremEndDate must hold a UTC time to match UtcNow.
    ''' </summary>
    Public ReadOnly Property OnPremSubscriptionDaysLeft() As Integer
        Get
            Dim current_date As Date = Date.UtcNow
            Dim diff_date = _eacOnPremEndDate - current_date
            Return diff_date.Days
        End Get
    End Property
    ''' <summary>
    ''' Splits the same remaining span into components, so 2 days 5 hours 30 minutes left gives 2, 5
    ''' and 30, and all three turn negative once the end date has passed. UtcNow is read separately
    ''' from OnPremSubscriptionDaysLeft, so the two results can straddle a boundary.
    ''' </summary>
    Sub getOnPremSubscriptionDaysLeft(ByRef return_days_left As Integer, ByRef return_hours_left As Integer, ByRef return_minutes_left As Integer)
        Dim current_date As Date = Date.UtcNow
        Dim diff_date = _eacOnPremEndDate - current_date
        return_days_left = diff_date.Days
        return_hours_left = diff_date.Hours
        return_minutes_left = diff_date.Minutes
    End Sub
    ''' <summary>
    ''' Typed Byte rather than Boolean, so callers compare it to numbers.
    ''' </summary>
    Public Property isPractice() As Byte
        Get
            Return _isPractice
        End Get
        Set(ByVal value As Byte)
            _isPractice = value
        End Set
    End Property
    Public Property NodeType() As String
        Get
            Return _nodeType
        End Get
        Set(ByVal value As String)
            _nodeType = value
        End Set
    End Property
    ''' <summary>
    ''' Both setters and both is* properties work on the one UISelectionMode field, so the two
    ''' checks are complementary only while that public field holds one of the two enum values.
    ''' </summary>
    Public Sub setMultiSelectMode()
        UISelectionMode = UISelectionType.MultiSelect
    End Sub
    Public Sub setSingleSelectMode()
        UISelectionMode = UISelectionType.SingleSelect
    End Sub
    Public ReadOnly Property isMultiSelectMode() As Boolean
        Get
            If UISelectionMode = UISelectionType.MultiSelect Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property isSingleSelectMode() As Boolean
        Get
            If UISelectionMode = UISelectionType.SingleSelect Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class

Public Class Asset
    Public name As String
    Public asset_org_site As String
    Public asset_UUID As String
    Public lc_color_code As String
    Private _belmemex_health_name As String
    Property belmemex_health_name() As String
        Get
            Return _belmemex_health_name
        End Get
        Set(ByVal value As String)
            _belmemex_health_name = value
        End Set
    End Property
    Public lc_health_level_id As String
    Public model As New model
    Public lc_aa_tmp_id As String
    Public lc_aa_local_as As String
    Public as_db_site As String
    Public as_db_id As String
    Public as_type_code As String
    Public asset_location As String
    Public belmemex_as_type_id As String
    Public circuit As String
    Public lc_user_as_tag As String
    Public lc_model_created As String
    Public belmemex_as_type_name As String
    Public asset_segmentsite As String
    Public asset_segmentid As String
    Public asset_segment_uuid As String
    Public drive_on_asset As Integer
    Public excite_type As Integer
    Public drive_optional As Boolean


    Public assetSummaryPanel As Object


    ''' <summary>
    ''' The copy is shallow: the copy and the original share model and assetSummaryPanel, while
    ''' string fields behave independently because strings are immutable.
    ''' </summary>
    Public Function Copy() As Asset
        Return Me.MemberwiseClone
    End Function
End Class
Public Class Site


    Private _site_code As String
    Property site_code() As String
        Get
            Return _site_code
        End Get
        Set(ByVal value As String)
            _site_code = value
        End Set
    End Property
    Public site_uuid As String

    Public site_name As String
    Public site_name_for_search_form As String

    Public virtual_segment_uuid As String
    Public targetSegmentSite As String
    Public targetSegmentUUID As String
    ''' <summary>
    ''' has_eac is not derived from eac_list, so whoever fills the list must keep this flag in step
    ''' with it.
    ''' </summary>
    Public has_eac As Boolean = False
    Public eac_list As New List(Of EAC)
    Public formSiteNav As Object
End Class
Public Class Historian
    Public AssetSelected As Boolean = False
    Public SegmentSelected As Boolean = False
    Public AssetUUID As String = ""
    Public SegmentUUID As String = ""
    Public AssetName As String = ""
    Public SegmentName As String = ""
    Public FromSiteCondition As Boolean = False
    Public HistorianTestTypeID As Integer = 13
End Class
Public Class EAM
    Public name As String
    Public eam_id As String
    Public connection As String
    Public UUID As String
    Public eac_id As String
    Public asset_uuid_on_eam As String

End Class
''' <summary>
''' Each EAC owns its own eam_list, and each EAM points back through eac_id by value rather than by
''' reference.
''' </summary>
Public Class EAC

    Public name As String
    Public eac_id As String
    Public connection As String
    Public UUID As String
    Public eam_list As New List(Of EAM)

End Class

Public Class Segment
    Public name As String
    Public segment_id As String
    Public segment_uuid As String
    Public segment_site As String
    Public trendPlot_segment_uuid As String
    Public trendPlot_segment_site As String
    Public channelUUID As String

    Public sg_db_site As String
    Public sg_db_id As String
    Public sg_type_code As String
    ''' <summary>
    ''' Unlike eam_list in EAC, these task lists stay Nothing until a caller assigns them.
    ''' </summary>
    Public taskList As List(Of System.Guid)
    Public taskListOnDemand As List(Of System.Guid)
    Public hasEAMAttached As Boolean
    Public isDriveSegment As Boolean = False
    Public eamUUID As System.Guid
    Public currentOnDemandTestTaskUUID As System.Guid
    Public receivedCurrentTask As Boolean
    Public currentTaskUUID As System.Guid
    ''' <summary>
    ''' isFolder and isSegment do exact, case-sensitive matches of sg_db_site against fixed strings,
    ''' so any other value, including Nothing, makes both return False.
    ''' </summary>
    Function isFolder() As Boolean
        If sg_db_site = "000003F0066FD34F" Then
            Return True
        Else
            Return False
        End If
    End Function
    Function isSegment() As Boolean
        If sg_db_site = "0000000000000000" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The copy is shallow, so taskList and taskListOnDemand are shared with the original and a
    ''' task added through one shows in both; the Guid fields are copied by value.
    ''' </summary>
    Public Function Copy() As Segment
        Return Me.MemberwiseClone
    End Function
End Class

Public Class TestHistoryData
    Public eacTestHistory As Object
    Public gmt_date_time As String
    Public belmemex_as_sect_id As String
    Public belmemex_class_name As String
    Public belmemex_as_sect_name As String
    Public test_type_id As String
    Public test_name As String
    Public asset_UUID As String
    Public asset_org_site As String
    Public tech_type_id As String
    Public asset_location As String
    Public as_db_site As String
    Public as_db_id As String
    Public as_type_code As String
    Public asset_name As String
    Public lc_color_code As String
    Public belmemex_health_name As String
    Public lc_health_level_id As String
    Public lc_aa_tmp_id As String
    Public belmemex_as_type_id As String
    Public assetSummaryPanel As Object
    ''' <summary>
    ''' This dictionary stays Nothing until a caller assigns one.
    ''' </summary>
    Public testEventUUIDs As Dictionary(Of String,String)
    Public test_event_uuid As String



    Public eamTest As Boolean

    Public PLTestHistory As Object

    Public PLDateList As List(Of String)

    Public EAMLastTestEvent As Boolean

    Public SCMConfigChanged As Boolean
    Public eam_config_uuid As String

End Class
Public Class Test
    Public gmt_date As String
    Public gmt_time As String
    Private _belmemex_as_sect_id As String
    Property belmemex_as_sect_id() As String
        Get
            Return _belmemex_as_sect_id
        End Get
        Set(ByVal value As String)
            _belmemex_as_sect_id = value
        End Set
    End Property
    Public belmemex_class_name As String
    Public belmemex_as_sect_name As String
    Public testSelectionMethodCall As String
    Public test_type_id As String
    Public test_name As String
    Public asset_UUID As String
    Public asset_org_site As String
    Public tech_type_id As String
    Public test_setup As DataSet
    Public test_sections_mapping As DataSet
    Public AssetSummary As DataSet
    Public eacProgressDismissed As Boolean

    Public isToolbarAutoTest As Boolean = False
End Class
Public Class Agent
    Public agent_org_site As String
    Public agent_id As String
    Public agent_uuid As String
    Public agent_name As String
    Public agent_role_type_code As String
    Public agent_role_db_id As String
    ''' <summary>
    ''' rights stays Nothing until a caller assigns it and is a different object from
    ''' ActiveSelection.agentrights.
    ''' </summary>
    Public rights As belmemex.util.authorization.AgentRights

End Class
Public Class TimeZone
    Public tzName As String
    Public UseLocal As String
End Class
Public Class ReportItems_DragDrop
    Public DragItemID As String
    Public DragItemsList As Object
    Public Chart As Object
    Public Spread As Object
    Public ChartInfo As DataSet
    Public SpreadInfo As DataSet
End Class
Public Class WatchList
    Public WatchList_id As String
End Class

Public Class model
    Public model_id As String
    Public model_db_id As String
    Public model_db_site As String
    Public as_db_site As String
    Public as_db_id As String
    Public as_type_code As String
    Public user_tag_ident As String
End Class
Public Class HardWare
    Public ZNumber As String = "00000"
    Public TesterFound As Boolean = False
    Public TesterMatch As Boolean = False
    Public SerialID As String = ""
End Class
End Namespace
